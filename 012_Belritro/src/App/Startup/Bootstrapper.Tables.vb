Imports System.Reflection
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3

Namespace Global.App.Startup

Partial Friend Class Bootstrapper

    ''' <summary>
    ''' Maps every IFC2x3 entity name to the given table type. The names are those of EntityKeys,
    ''' whose keys are "IFC2X3:" followed by the member's own name.
    ''' </summary>
    Friend Shared Function CreateNameMap(ByVal defaultTableType As TableType) As Dictionary(Of String, TableType)
        Dim result As New Dictionary(Of String, TableType)
        For Each field As FieldInfo In GetType(EntityKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If field.IsLiteral Then result.Add(field.Name, defaultTableType)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds the table of one IFC2x3 entity to the model, under the entity's identity, with a column
    ''' per attribute the entity declares (AttributeKeys), under the attribute's identity: a reference
    ''' list where the inverse dictionary names the attribute as the forward end of an inverse, text
    ''' otherwise. The entity's own inverse attributes are left to Inverse.AddInverseColumns.
    ''' </summary>
    Friend Shared Function CreateTable(ByVal entityName As String, ByVal model As Model, ByVal tableType As TableType) As Table
        If model Is Nothing Then Return Nothing
        Dim identity As SemanticIdentity = Identities.GetEntityIdentity(entityName, String.Empty, "IFC2X3", model)
        Dim table As Table = model.Tables.Add(identity, tableType)
        If _attributes Is Nothing Then ReadAttributes()
        For Each attributeName As String In _attributes(entityName)
            Dim attribute As SemanticIdentity = Identities.GetAttributeIdentity(entityName, attributeName, "IFC2X3", model)
            If _forwardAttributes.Contains(attribute.SourceKey) Then
                table.Columns.Add(attribute, Columns.ColumnType.Reference, AggregationType.List)
            Else
                table.Columns.Add(attribute, Columns.ColumnType.String)
            End If
        Next
        Return table
    End Function

    Private Shared _attributes As ILookup(Of String, String)
    Private Shared _forwardAttributes As HashSet(Of String)

    ''' <summary>
    ''' Splits each AttributeKeys value ("IFC2X3:Entity.Attribute") into entity and attribute.
    ''' </summary>
    Private Shared Sub ReadAttributes()
        Dim inverses As Dictionary(Of String, Dictionary(Of String, InverseItem)) = Tables.GetInverseDictionary()
        _forwardAttributes = New HashSet(Of String)(From item In inverses.Values.SelectMany(Function(d) d.Values)
                                                    Select Identities.GetAttributeIdentityKey(item.InverseEntity, item.AttributeOnInverseEntity))
        _attributes = (From field As FieldInfo In GetType(AttributeKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
                       Where field.IsLiteral
                       Let names = CStr(field.GetRawConstantValue()).Split(":"c)(1).Split("."c)
                       Where Not (inverses.ContainsKey(names(0)) AndAlso inverses(names(0)).ContainsKey(names(1)))
                       Select names).ToLookup(Function(names) names(0), Function(names) names(1))
    End Sub

End Class

End Namespace
