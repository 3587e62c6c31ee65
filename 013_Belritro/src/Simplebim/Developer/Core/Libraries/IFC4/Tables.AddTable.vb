Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4

Partial Public Class Tables

    ''' <summary>
    ''' Adds the table of one IFC4 entity to the model, under the entity's identity (AddDefinedTables
    ''' calls it per entry of the table-type dictionary), with a column per attribute the entity
    ''' declares (AttributeKeys), under the attribute's identity: a reference list where the inverse
    ''' dictionary names the attribute as the forward end of an inverse, text otherwise. The entity's
    ''' own inverse attributes are left to AddInverseAttributesToTables. Without a model nothing is added.
    ''' </summary>
    Private Shared Function AddTable(entityName As String, model As Model, tableType As TableType) As Table
        If model Is Nothing Then Return Nothing
        Dim table As Table = model.Tables.Add(EntityIdentities.GetIdentity(entityName, model.Cube), tableType)
        If _attributes Is Nothing Then ReadAttributes()
        For Each attributeName As String In _attributes(entityName)
            Dim key As String = Identities.GetAttributeIdentityKey(entityName, attributeName)
            Dim attribute As SemanticIdentity = model.Cube.Identities.Add(key, attributeName, $"{attributeName} of {entityName}", DC.Identities.GetBsiIdentificationSource(model.Cube))
            If _forwardAttributes.Contains(key) Then
                table.Columns.Add(attribute, DataModel.Columns.ColumnType.Reference, AggregationType.List)
            Else
                table.Columns.Add(attribute, DataModel.Columns.ColumnType.String)
            End If
        Next
        Return table
    End Function

    Private Shared _attributes As ILookup(Of String, String)
    Private Shared _forwardAttributes As HashSet(Of String)

    ''' <summary>
    ''' Splits each AttributeKeys value ("IFC4:Entity.Attribute") into entity and attribute.
    ''' </summary>
    Private Shared Sub ReadAttributes()
        Dim inverses As Dictionary(Of String, Dictionary(Of String, InverseItem)) = GetIfc2x3InverseDictionary()
        _forwardAttributes = New HashSet(Of String)(From item In inverses.Values.SelectMany(Function(d) d.Values)
                                                    Select Identities.GetAttributeIdentityKey(item.InverseEntity, item.AttributeOnInverseEntity))
        _attributes = (From field As FieldInfo In GetType(AttributeKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
                       Where field.IsLiteral
                       Let names = CStr(field.GetRawConstantValue()).Split(":"c)(1).Split("."c)
                       Where Not (inverses.ContainsKey(names(0)) AndAlso inverses(names(0)).ContainsKey(names(1)))
                       Select names).ToLookup(Function(names) names(0), Function(names) names(1))
    End Sub

    ' The object-distributions table AddTables adds to every model and its columns, by name.
    Private Const TABLE_NAME__OBJECT_DISTRIBUTIONS As String = "Object Distributions"
    Private Const TABLE_COLUMN_NAME___GUID_OBJECT__TABLE As String = "GUID Object"
    Private Const TABLE_COLUMN_NAME___GUID_OBJECT_DISTRIBUTION__TABLE As String = "GUID Object Distribution"
    Private Const TABLE_COLUMN_NAME___GUID_DISTRIBUTION__TABLE As String = "GUID Distribution"
    Private Const TABLE_COLUMN_NAME___FROM_REFERENCE_POINT_UNIT__TABLE As String = "From Reference Point Unit"
    Private Const TABLE_COLUMN_NAME___DISTRIBUTION_NAME__TABLE As String = "Distribution Name"
    Private Const TABLE_COLUMN_NAME___GEOMETRY_ID__TABLE As String = "Geometry ID"
    Private Const TABLE_COLUMN_NAME___VOLUME_UNIT__TABLE As String = "Volume Unit"
    Private Const TABLE_COLUMN_NAME___VOXEL_VOLUME_UNIT__TABLE As String = "Voxel Volume Unit"
    Private Const TABLE_COLUMN_NAME___VOXEL_VOLUME__TABLE As String = "Voxel Volume"
    Private Const TABLE_COLUMN_NAME___LENGTH_UNIT__TABLE As String = "Length Unit"
    Private Const TABLE_COLUMN_NAME___ANGLE_UNIT__TABLE As String = "Angle Unit"
    Private Const TABLE_COLUMN_NAME___AREA_UNIT__TABLE As String = "Area Unit"
    Private Const TABLE_COLUMN_NAME___IS_COORDINATION_VOLUME__TABLE As String = "Is Coordination Volume"
    Private Const TABLE_COLUMN_NAME___MIN_MAX_SUMMARY_STATISTIC__TABLE As String = "Min Max Summary Statistic"

End Class

Partial Public Class Ifc2x3Merge

    ''' <summary>
    ''' The IFC2x3 entity names the IFC4 schema no longer holds: the members of the IFC2x3
    ''' EntityKeys with no IFC4 EntityKeys member of the same name.
    ''' </summary>
    Private Shared Function GetDeletedIfc2x3EntityNames() As List(Of String)
        Dim ifc4Names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each field As FieldInfo In GetType(EntityKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If field.IsLiteral Then ifc4Names.Add(field.Name)
        Next
        Dim result As New List(Of String)
        For Each field As FieldInfo In GetType(IFC2x3.EntityKeys).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If field.IsLiteral AndAlso Not ifc4Names.Contains(field.Name) Then result.Add(field.Name)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds the deleted IFC2x3 entity names to a table-type dictionary (Tables.GetTableTypeDictionary);
    ''' a name the dictionary already holds keeps its type.
    ''' </summary>
    Public Shared Sub AddDeletedTables(tableTypes As Dictionary(Of String, TableType), defaultTableType As TableType)
        For Each name In GetDeletedIfc2x3EntityNames()
            If Not tableTypes.ContainsKey(name) Then tableTypes.Add(name, defaultTableType)
        Next
    End Sub

    ''' <summary>
    ''' Gives the model the IFC2x3 tables of the deleted entity names the dictionary holds, under
    ''' their IFC2x3 identities (a table the model already holds is kept), and returns them by their
    ''' IFC2x3 entity keys, which no IFC4 name in Tables.AddTables' result shares.
    ''' </summary>
    Public Shared Function MergeIfc2x3Tables(model As Model, tableTypes As Dictionary(Of String, TableType)) As Dictionary(Of String, Table)
        Dim result As New Dictionary(Of String, Table)
        For Each name In GetDeletedIfc2x3EntityNames()
            If Not tableTypes.ContainsKey(name) Then Continue For
            Dim key As String = IFC2x3.Identities.GetEntityIdentityKey(name)
            Dim table As Table = model.Tables(key)
            If table Is Nothing Then table = model.Tables.Add(IFC2x3.Identities.GetEntityIdentity(name, String.Empty, "IFC2X3", model), tableTypes(name))
            result.Add(key, table)
        Next
        Return result
    End Function

End Class

End Namespace
