' Specialises IfcFaceBound with no new members. Only its model constructor differs, choosing its
' own table after the parent's Boolean constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

Public Class IfcFaceOuterBound
    Inherits IfcFaceBound

    Public Sub New(row As Row)
        MyBase.New(row)
    End Sub
    Sub New(model As Model)
        MyBase.New(True)
        Dim tbl As Table
        tbl = model.Tables(__CTE15)
        SetTable(tbl, False)
    End Sub

End Class

End Namespace
