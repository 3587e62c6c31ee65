' Concrete wrapper for IfcShapeRepresentation rows with no members of its own; everything comes
' from IfcShapeModel and IfcRepresentation.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcShapeRepresentation
        Inherits IfcShapeModel

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcShapeRepresentation")
            SetTable(table, False)
        End Sub


    End Class

End Namespace
