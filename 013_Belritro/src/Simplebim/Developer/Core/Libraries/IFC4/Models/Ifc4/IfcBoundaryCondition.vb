' Abstract base for boundary conditions that keeps a Name string on the wrapped row; it has no
' model constructor, so it binds no table itself.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public MustInherit Class IfcBoundaryCondition
        Inherits Ifc4Base

#Region "Constructors"
        Protected Sub New(ByVal row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        ''' <summary>
        ''' The flag is ignored, and the parameterless base constructor runs instead.
        ''' </summary>
        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New()
        End Sub
#End Region

#Region "Properties"
        Public Property Name As String
            Get
                Return GetStringValue(56474)
            End Get
            Set(value As String)
                SetStringValueIfChanged(56474, value)
            End Set
        End Property
#End Region

#Region "Functions"
#End Region

    End Class
End Namespace
