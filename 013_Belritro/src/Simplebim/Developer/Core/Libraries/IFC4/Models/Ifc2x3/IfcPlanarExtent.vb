' Wraps a row as a planar extent and adds no members of its own. It can adopt an existing row or
' be created empty in the model, and its protected Boolean constructor is the one IfcPlanarBox
' calls.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPlanarExtent
        Inherits IfcGeometricRepresentationItem

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Protected Sub New(ByVal dummy As Boolean)
            MyBase.New(dummy)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPlanarExtent </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            ' The table is looked up by IfcPlanarExtent's own DefaultTableName, so an instance
            ' made here goes into that table rather than into a subclass's table.
            Dim table As Table = model.Tables(IfcPlanarExtent.DefaultTableName)
            SetTable(table, False)
        End Sub

    End Class
End Namespace
