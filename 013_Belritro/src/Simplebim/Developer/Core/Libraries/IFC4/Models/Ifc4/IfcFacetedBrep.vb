' Wraps a Row as a faceted B-rep that adds no members to IfcManifoldSolidBrep. Its protected
' Boolean constructor serves subclasses such as IfcFacetedBrepWithVoids.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFacetedBrep
    Inherits IfcManifoldSolidBrep

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Protected Sub New(dummy As Boolean)
        MyBase.New(dummy)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE35)
        SetTable(tbl, False)
    End Sub

End Class

End Namespace
