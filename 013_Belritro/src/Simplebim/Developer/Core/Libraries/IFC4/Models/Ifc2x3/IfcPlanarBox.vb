' Wraps a row as a planar box, adding a Placement reference to what IfcPlanarExtent provides. It
' is built either from an existing row or empty in this class's table in the model.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPlanarBox
        Inherits IfcPlanarExtent

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPlanarBox </summary>
        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPlanarBox.DefaultTableName)
            SetTable(table, False)
        End Sub

        Public Property Placement As Ifc2x3Base
            Get
                ' Unlike the typed references in the other classes, any wrapper is returned here
                ' with no type filter, so callers must test its type themselves.
                Return Factory.GetWrapper(GetReferencedRow(IfcPlanarBox.PropDefPlacement))
            End Get
            Set(value As Ifc2x3Base)
                ' The value must not be Nothing, because its Row is read directly.
                SetReferencedRow(IfcPlanarBox.PropDefPlacement, value.Row)
            End Set
        End Property

    End Class
End Namespace
