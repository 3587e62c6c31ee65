' Wraps a cost value row. It adds no fields of its own, only constructors that either wrap an
' existing row or bind to the "IfcCostValue" table.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
    Public Class IfcCostValue

        Inherits IfcAppliedValue

#Region "constructors"

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        Public Sub New(ByVal model As Model)
            MyBase.New(True)
            Dim table As Table = model.Tables("IfcCostValue")
            SetTable(table, False)
        End Sub

#End Region

    End Class
End Namespace
