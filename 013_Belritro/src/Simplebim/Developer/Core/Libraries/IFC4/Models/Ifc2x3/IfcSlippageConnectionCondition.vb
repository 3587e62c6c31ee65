' Concrete wrapper for IfcSlippageConnectionCondition rows with no members of its own; it adds
' only the row and model constructors.
Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Public Class IfcSlippageConnectionCondition
        Inherits IfcStructuralConnectionCondition

        Public Sub New(row As DataCube.DataModel.Row)
            MyBase.New(row)
        End Sub

        Public Sub New(model As DataCube.DataModel.Model)
            MyBase.New(True)
            Dim table = model.Tables("IfcSlippageConnectionCondition")
            SetTable(table, False)
        End Sub


    End Class

End Namespace
