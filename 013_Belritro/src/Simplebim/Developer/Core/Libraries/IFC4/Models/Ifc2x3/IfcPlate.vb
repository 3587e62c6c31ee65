' Wraps a row as a plate and adds no members of its own. One constructor adopts an existing row;
' the other creates an empty instance in the table named by DefaultTableName.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Models.Ifc2x3

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
    Partial Public Class IfcPlate
        Inherits IfcBuildingElement

        Public Sub New(ByVal row As Row)
            MyBase.New(row)
        End Sub

        '''  <summary> Create a new empty instance of a IfcPlate </summary>
        Public Sub New(ByVal model As Model)
            ' The base is built without a row first and bound to the table afterwards, and these
            ' two steps must stay in this order.
            MyBase.New(True)
            Dim table As Table = model.Tables(IfcPlate.DefaultTableName)
            SetTable(table, False)
        End Sub

    End Class
End Namespace
