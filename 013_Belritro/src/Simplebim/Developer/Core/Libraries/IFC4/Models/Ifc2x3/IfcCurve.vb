' Abstract base for curve wrappers. Both constructors are Protected and only forward their
' argument, so instances come only from derived classes.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel


Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Public MustInherit Class IfcCurve
        Inherits IfcGeometricRepresentationItem

        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(dummy As Boolean)
            MyBase.New(dummy)
        End Sub

    End Class


End Namespace
