Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ''' <summary>
    ''' Exposes three nullable measure columns on table 470118, one per extent, and each property's
    ''' getter and setter share one column id.
    ''' </summary>
    Public Class IfcBlock
        Inherits IfcCsgPrimitive3D

#Region "Constructors"
        Public Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' VB requires MyBase.New to come first, so the table is attached only after the base has
        ''' been built through its Boolean constructor.
        ''' </summary>
        Public Sub New(ByVal model As DataCube.DataModel.Model)
            MyBase.New(True)
            ' Looks the table up by the numeric key 470118 in model.Tables, and the False flag is
            ' the same one every model constructor in these classes passes.
            Dim t As DataCube.DataModel.Table = model.Tables(470118)
            SetTable(t, False)
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Nullable, so Nothing may be read or written. This wrapper applies no sign or range
        ''' check.
        ''' </summary>
        Public Property XLength As Nullable(Of Double)
            Get
                Return GetMeasureValue(134294)
            End Get
            Set(value As Nullable(Of Double))
                ' Nothing goes through unchanged as well, so an extent can be cleared as well as
                ' set.
                SetMeasureValueIfChanged(134294, value)
            End Set
        End Property

        ''' <summary>
        ''' Each extent has its own column id: 134294, 134600 and 134822.
        ''' </summary>
        Public Property YLength As Nullable(Of Double)
            Get
                Return GetMeasureValue(134600)
            End Get
            Set(value As Nullable(Of Double))
                SetMeasureValueIfChanged(134600, value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the XLength pattern with column 134822, and the getter and setter must keep the
        ''' same id or a written value would not be read back.
        ''' </summary>
        Public Property ZLength As Nullable(Of Double)
            Get
                Return GetMeasureValue(134822)
            End Get
            Set(value As Nullable(Of Double))
                SetMeasureValueIfChanged(134822, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
