Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Row-wrapping class for table 475490 that exposes its column 92800 as the string property
    ''' RasterFormat.
    ''' </summary>
    Public Class IfcBlobTexture
        Inherits IfcSurfaceTexture

#Region "Constructors"
        ''' <summary>
        ''' Wraps a row that already exists and hands it unchanged to the IfcSurfaceTexture
        ''' constructor.
        ''' </summary>
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            ' Binds the new instance to table 475490 of model.Tables.
            Dim t As DataCube.DataModel.Table = model.Tables(475490)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Free text that is passed through unchanged, with no check against any list of formats.
        ''' </summary>
        Public Property RasterFormat As String
            Get
                Return GetStringValue(92800)
            End Get
            Set(value As String)
                ' Writes the same column 92800 that the getter reads, so a value set here is read
                ' back through RasterFormat.
                SetStringValueIfChanged(92800, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
