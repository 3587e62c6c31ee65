' Wraps a row of the IfcCostValue table. It adds CostType and Condition as string columns, read
' and written by name, to what the inherited IfcAppliedValue provides.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3
Public Class IfcCostValue
    Inherits IfcAppliedValue

    Public Sub New(ByVal row As Row)
        MyBase.New(row)

    End Sub

    Public Sub New(ByVal model As Model)
        MyBase.New(dummy:=True)

        ' The table is looked up by this literal name, so the string must match a key in
        ' model.Tables.
        Dim table As Table = model.Tables("IfcCostValue")
        SetTable(table, False)
    End Sub

    Public Property CostType As String
        Get
            Return GetStringValue("CostType")
        End Get
        Set(value As String)
            SetStringValueIfChanged("CostType", value)
        End Set
    End Property

    Public Property Condition As String
        Get
            Return GetStringValue("Condition")
        End Get
        Set(value As String)
            SetStringValueIfChanged("Condition", value)
        End Set
    End Property

End Class
End Namespace
