' Abstract layer between IfcSurface and the B-spline surface wrappers that adds no attributes and
' only forwards both protected constructors.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Public MustInherit Class IfcBoundedSurface
    Inherits IfcSurface


#Region " Constructors "
    Protected Sub New(ByVal row As DataCube.DataModel.Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(ByVal dummy As Boolean)
        MyBase.New(dummy)
    End Sub
#End Region

End Class
End Namespace
