Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ' The interface, unit-reference and trigger helpers that AddBelritroIdentitiesToIfcTables
    ' (Identities.BelritroIdentities.vb) calls, written from its calls and comments. An interface is a Belritro
    ' identity the table carries beside its own; the shared identities handed in (global id,
    ' revision, modification, ...) join the table's identities with it. A unit reference and a
    ' trigger are Belritro identities on the table, named after the attribute, property, unit
    ' and lookup names handed in, so each link stays readable from the table.

    Private Shared Sub AddReferenceInterfacesToTable(table As Table)
        AddInterface(table, "ReferenceInterface")
    End Sub

    Private Shared Sub AddPropertyInterfacesToTable(table As Table, ParamArray identities() As Object)
        AddInterface(table, "PropertyInterface", identities)
    End Sub

    Private Shared Sub AddElementInterfacesToTable(model As Model, table As Table)
        AddInterface(table, "ElementInterface")
    End Sub

    Private Shared Sub AddInputSelectorInterfacesToTable(model As Model, table As Table)
        AddInterface(table, "InputSelectorInterface")
    End Sub

    Private Shared Sub AddCodeClassInterfacesToEntityTables(model As Model, table As Table, textId As String, ParamArray identities() As Object)
        AddInterface(table, "CodeClassInterface", identities)
    End Sub

    Private Shared Sub AddEntityContainerInterfaceToTable(model As Model, table As Table, textId As String, ParamArray identities() As Object)
        AddInterface(table, "EntityContainerInterface", identities)
    End Sub

    Private Shared Sub AddUnitReferenceByAttributeAndProperty(model As Model, table As Table, tableName As String, attribute As Object, [property] As Object, unit As Object, prefixUnit As Object)
        AddLink(table, "UnitReference", tableName, attribute, [property], unit, prefixUnit)
    End Sub

    Private Shared Sub AddTriggerToAttributeAndProperty(model As Model, table As Table, tableName As String, attribute As Object, [property] As Object, textId As String, lookupTable As String, keyColumn As String, valueColumn As String)
        AddLink(table, "Trigger", tableName, attribute, [property], textId, lookupTable, keyColumn, valueColumn)
    End Sub

    Private Shared Sub AddTriggerToAttribute(model As Model, table As Table, tableName As String, attribute As Object, textId As String, lookupTable As String, keyColumn As String, valueColumn As String)
        AddLink(table, "Trigger", tableName, attribute, textId, lookupTable, keyColumn, valueColumn)
    End Sub

    Private Shared Sub AddInterface(table As Table, interfaceName As String, ParamArray identities() As Object)
        table.Identities.Add(Libraries.DC.Identities.GetIdentity(interfaceName, table.Model.Cube))
        For Each item In identities
            If TypeOf item Is IdentityBase Then table.Identities.Add(DirectCast(item, IdentityBase))
        Next
    End Sub

    Private Shared Sub AddLink(table As Table, linkName As String, ParamArray parts() As Object)
        Dim names As New List(Of String) From {linkName}
        For Each part In parts
            names.Add(If(TypeOf part Is IdentityBase, DirectCast(part, IdentityBase).Name, Convert.ToString(part)))
        Next
        table.Identities.Add(Libraries.DC.Identities.GetIdentity(String.Join(".", names), table.Model.Cube))
    End Sub

End Class
End Namespace
