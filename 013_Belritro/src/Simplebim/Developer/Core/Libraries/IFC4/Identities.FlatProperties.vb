' Builds the flat property columns of IFC4 tables in the data cube and marks list-of-list columns.
' Each wrapper routine calls the core AddFlatPropertyToTable once per column it needs, passing a
' fixed column name, namespace and data type. The core resolves a semantic identity for those
' arguments, stamps metadata on it, gets or creates a typed column keyed by that identity, and
' attaches the caller's identity to the column. Column creation is get-or-create, so repeating a
' call for the same table and identity reuses the existing column. GetListOfListColumns separately
' probes fixed table and column names through GetColumn and tags each column it finds.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ''' <summary>
    ''' Adds the full set of six flat columns for one property set. Value, name and unit symbol are
    ''' text columns, formatting and dimension are numeral columns, and the identifier is a
    ''' unit-typed column. Every column is resolved under the table's own name, so the table
    ''' argument decides both where the columns go and which identities are looked up.
    ''' </summary>
    Private Shared Sub AddFlatPropertyToTable(ByVal model As Model, ByVal table As Table, ByVal setName As String, ByVal valueIdentity As IdentityBase, ByVal nameIdentity As IdentityBase, ByVal unitIdentity As IdentityBase, ByVal formattingIdentity As IdentityBase, ByVal dimensionIdentity As IdentityBase, ByVal identifierIdentity As IdentityBase)

        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.SetValueName, IfcPropertyName, Libraries.DC.DataTypes.TextType, UnitType.None, valueIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.HasName, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, nameIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.UnitSymbol, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, unitIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "Formatting", Libraries.DC.KnownNamespaces.Simplebim, Libraries.DC.DataTypes.NumeralType, UnitType.None, formattingIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "PropertyValue Dimension", Libraries.DC.KnownNamespaces.Simplebim, Libraries.DC.DataTypes.NumeralType, UnitType.None, dimensionIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "hasIdentifier", "http://ifcschema/Class/Altumit/", Libraries.DC.DataTypes.UnitType, UnitType.Identifier, identifierIdentity)

    End Sub
    ''' <summary>
    ''' Works like the full variant but creates no dimension column, giving five columns: value,
    ''' name, unit symbol, formatting and identifier.
    ''' </summary>
    Private Shared Sub AddFlatPropertyToTableForUnknowableUnitType(ByVal model As Model, ByVal table As Table, ByVal setName As String, ByVal valueIdentity As IdentityBase, ByVal nameIdentity As IdentityBase, ByVal unitIdentity As IdentityBase, ByVal formattingIdentity As IdentityBase, ByVal dimensionIdentity As IdentityBase, ByVal identifierIdentity As IdentityBase)

        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.SetValueName, IfcPropertyName, Libraries.DC.DataTypes.TextType, UnitType.None, valueIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.HasName, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, nameIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.UnitSymbol, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, unitIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "Formatting", Libraries.DC.KnownNamespaces.Simplebim, Libraries.DC.DataTypes.NumeralType, UnitType.None, formattingIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "hasIdentifier", "http://ifcschema/Class/Altumit/", Libraries.DC.DataTypes.UnitType, UnitType.Identifier, identifierIdentity)

    End Sub
    ''' <summary>
    ''' Adds four columns for a property set: value, name, formatting and identifier. No unit symbol
    ''' or dimension column is created.
    ''' </summary>
    Private Shared Sub AddPropertySetToTable(ByVal model As Model, ByVal table As Table, ByVal setName As String, ByVal valueIdentity As IdentityBase, ByVal nameIdentity As IdentityBase, ByVal unitIdentity As IdentityBase, ByVal formattingIdentity As IdentityBase, ByVal dimensionIdentity As IdentityBase, ByVal identifierIdentity As IdentityBase)

        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.SetValueName, IfcPropertyName, Libraries.DC.DataTypes.TextType, UnitType.None, valueIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.HasName, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, nameIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "Formatting", Libraries.DC.KnownNamespaces.Simplebim, Libraries.DC.DataTypes.NumeralType, UnitType.None, formattingIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "hasIdentifier", "http://ifcschema/Class/Altumit/", Libraries.DC.DataTypes.UnitType, UnitType.Identifier, identifierIdentity)

    End Sub
    ''' <summary>
    ''' Adds four columns for a classification: value, name, unit symbol and formatting. No
    ''' dimension or identifier column is created.
    ''' </summary>
    Private Shared Sub AddClassificationToTable(ByVal model As Model, ByVal table As Table, ByVal setName As String, ByVal valueIdentity As IdentityBase, ByVal nameIdentity As IdentityBase, ByVal unitIdentity As IdentityBase, ByVal formattingIdentity As IdentityBase, ByVal dimensionIdentity As IdentityBase, ByVal identifierIdentity As IdentityBase)

        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.SetValueName, IfcPropertyName, Libraries.DC.DataTypes.TextType, UnitType.None, valueIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.HasName, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, nameIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, FlatTableNaming.UnitSymbol, Libraries.DC.KnownNamespaces.Ifc, Libraries.DC.DataTypes.TextType, UnitType.None, unitIdentity)
        AddFlatPropertyToTable(model, table, table.Name, setName, "Formatting", Libraries.DC.KnownNamespaces.Simplebim, Libraries.DC.DataTypes.NumeralType, UnitType.None, formattingIdentity)

    End Sub
    ''' <summary>
    ''' This is the core step shared by every wrapper, and one call yields one column. The five
    ''' strings are passed together to resolve the semantic identity. The column is then looked up
    ''' by that identity's key, so calls that resolve to the same identity share one column in the
    ''' table.
    ''' </summary>
    Private Shared Sub AddFlatPropertyToTable(ByVal model As Model, ByVal table As Table, ByVal tableName As String, ByVal setName As String, ByVal columnName As String, ByVal namespaceName As String, ByVal dataType As String, ByVal unitType As UnitType, ByVal columnIdentity As IdentityBase)

        'Step 1: Get the corresponding attribute
        Dim identity As SemanticIdentity = Nothing
        identity = GetFlatPropertySingleValueIdentity(tableName, setName, columnName, namespaceName, dataType, model.Cube)

        'Metadata:
        AddMetadata(identity, setName, columnName, namespaceName, dataType)

        ' dataType must be one of the three types handled below. Every call in this file passes
        ' TextType, NumeralType or UnitType, and the branch taken decides the column's storage
        ' type.
        Dim column As ColumnBase = Nothing

        'Step 2: Manage the column
        If dataType = Libraries.DC.DataTypes.TextType Then
            column = AddMemoColumn(table, identity)
        ElseIf dataType = Libraries.DC.DataTypes.NumeralType Then
            column = AddNumFlatColumn(table, identity)
        ElseIf dataType = Libraries.DC.DataTypes.UnitType Then
            ' Only this branch uses unitType. Text and numeral columns ignore it, which matches
            ' the wrappers passing UnitType.None for them and UnitType.Identifier only for
            ' hasIdentifier.
            column = AddUnitFlatColumn(table, identity, unitType)
        End If

        'Step 3: Add the identity 
        column.Identities.Add(columnIdentity)

    End Sub

    ''' <summary>
    ''' Writes six metadata entries for the flat property, taking the data type, namespace, set name
    ''' and column name from the core routine. Each entry goes through the key-guarded overload, so
    ''' an identity that already carries a key keeps its earlier value. When the same identity is
    ''' reached again from a later set or table, its existing metadata is not rewritten.
    ''' </summary>
    Private Shared Sub AddMetadata(ByVal identity As SemanticIdentity, ByVal setName As String, ByVal columnName As String, ByVal namespaceName As String, ByVal dataType As String)

        AddMetadata(identity, IdentifierLiteralConstants.Source, String.Empty)

        AddMetadata(identity, IdentifierLiteralConstants.Purpose, TechnologyLiteralConstants.Identifier_Purpose)

        AddMetadata(identity, TechnologyLiteralConstants.FlatAttrLeafEntityName, dataType)
        AddMetadata(identity, TechnologyLiteralConstants.FlatAttrRelAttrName, namespaceName)
        AddMetadata(identity, TechnologyLiteralConstants.Identifier_Purpose, setName)

        AddMetadata(identity, TechnologyLiteralConstants.Schema, columnName)

    End Sub

    ''' <summary>
    ''' Sets a metadata entry only when the key is absent. The first value written for a key wins,
    ''' and repeated calls leave it unchanged.
    ''' </summary>
    Private Shared Sub AddMetadata(ByVal identity As SemanticIdentity, ByVal key As String, ByVal value As String)
        If Not identity.Metadata.Contains(key) Then
            identity.Metadata.SetItem(key, value)
        End If
    End Sub

    ''' <summary>
    ''' Get-or-create keyed by identity.Key. The first call for an identity adds a String column
    ''' with List aggregation, and later calls return the existing column unchanged, so the column's
    ''' type is fixed by whichever call created it.
    ''' </summary>
    Private Shared Function AddMemoColumn(ByVal table As Table, ByVal identity As IdentityBase) As ColumnBase
        Dim column As ColumnBase = Nothing
        If Not table.Columns.Contains(identity.Key) Then
            column = table.Columns.Add(identity, ColumnType.String, AggregationType.List)
        Else
            column = table.Columns(identity.Key)
        End If
        Return column
    End Function
    ''' <summary>
    ''' Uses the same get-or-create pattern as AddMemoColumn, but new columns store Double values.
    ''' </summary>
    Private Shared Function AddNumFlatColumn(ByVal table As Table, ByVal identity As IdentityBase) As ColumnBase
        Dim column As ColumnBase = Nothing
        If Not table.Columns.Contains(identity.Key) Then
            column = table.Columns.Add(identity, ColumnType.Double, AggregationType.List)
        Else
            column = table.Columns(identity.Key)
        End If
        Return column
    End Function
    ''' <summary>
    ''' Uses the same get-or-create pattern, except that a new column's type comes from the unitType
    ''' argument instead of a fixed ColumnType.
    ''' </summary>
    Private Shared Function AddUnitFlatColumn(ByVal table As Table, ByVal identity As IdentityBase, ByVal unitType As UnitType) As ColumnBase
        Dim column As ColumnBase = Nothing
        If Not table.Columns.Contains(identity.Key) Then
            column = table.Columns.Add(identity, unitType, AggregationType.List)
        Else
            column = table.Columns(identity.Key)
        End If
        Return column
    End Function

    ''' <summary>
    ''' Attaches the cube's Ssas_Path identity to the column named by IfcListOfListField. The column
    ''' is fetched by name, not created, so it must already exist in the table.
    ''' </summary>
    Private Shared Sub AddClassifyEntityAndListOfListFields(ByVal table As Table)
        Dim column As ColumnBase = Nothing
        column = table.Columns(IfcListOfListField)
        column.Identities.Add(Libraries.DC.Identities.GetIdentity(PropertyTypeNames.Ssas_Path, table.Cube))
    End Sub
    ''' <summary>
    ''' Works like the list-of-list routine, but for the column named IsPartOfAnIfcSpaceType, which
    ''' must already exist in the table.
    ''' </summary>
    Private Shared Sub AddClassifySpaceTypeField(ByVal table As Table)
        Dim column As ColumnBase = Nothing

        column = table.Columns("IsPartOfAnIfcSpaceType")
        column.Identities.Add(Libraries.DC.Identities.GetIdentity(PropertyTypeNames.Ssas_Path, table.Cube))
    End Sub

    ''' <summary>
    ''' Passes all four arguments unchanged to the IFC2x3 library's jump attribute lookup and
    ''' returns the identity it gives back.
    ''' </summary>
    Public Shared Function GetIfc2x3JumpAttributeIdentity(ByVal entityName As String, ByVal attributeName As String, ByVal relEntityName As String, ByVal cube As Cube) As SemanticIdentity
        Return Libraries.IFC2x3.Identities.GetJumpAttributeIdentity(entityName, attributeName, relEntityName, cube)
    End Function


    ''' <summary>
    ''' Collects the columns that hold lists of lists, then tags each one with the LIST_OF_LIST
    ''' classification and sets IsListOfList. Tables or columns missing from the model are skipped,
    ''' so the result can be empty, and only columns actually found are added.
    ''' </summary>
    Public Shared Function GetListOfListColumns(ByVal model As Model) As HashSet(Of ColumnBase)
        Dim columnIden As ClassificationBase
        ' ColumnResult is reused for every probe, and GetColumn assigns it only on success. A
        ' failed probe therefore leaves the previous column in it, and the flag check before each
        ' Add keeps that stale value out of the set.
        Dim ColumnResult As ColumnBase = Nothing
        ' A HashSet stores a column reached by more than one probe only once. For example,
        ' IfcApplicationVersion with Identifier is probed three times but contributes at most one
        ' entry, so that column is classified only once.
        Dim re As HashSet(Of ColumnBase) = New HashSet(Of ColumnBase)
        Dim _listOfList As Boolean

        ' The classification is resolved once from the cube and is shared by every column tagged
        ' in the loop below.
        columnIden = Libraries.DC.Classifications.GetClassification(ClassificationNames.LIST_OF_LIST, model.Cube)

        _listOfList = GetColumn(IfcExternalReferenceRelationshipToPropertySet, PropertyName, model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcApplicationIDENTIFIER, PropertyName, model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcClassificationReferenceClassificationNotationDES, PropertyName, model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcClassificationReferenceANY, PropertyName, model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)
        _listOfList = GetColumn(IfcClassificationLocation, PropertyName, model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcExternalReferenceRelationshipIdentification, "Identifier", model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcApplicationIDENTIFIER, "Identifier", model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcApplicationVersion, "Identifier", model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcPropertyTypeENUMERATION_ReferencesIfcSimplePropertyTemplate, PropertyName, model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcApplicationVersion, "Identifier", model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        _listOfList = GetColumn(IfcApplicationVersion, "Identifier", model, ColumnResult)
        If (_listOfList) Then re.Add(ColumnResult)

        ' Tagging runs only after all probes have finished, so each distinct column receives the
        ' classification once and has IsListOfList set.
        For Each item In re
            item.Classifications.Add(columnIden)
            item.IsListOfList = True
        Next
        Return re

    End Function
    ''' <summary>
    ''' Looks up a table by name, then a column in it by name. It returns True and sets ColumnResult
    ''' only when both exist; on False, ColumnResult keeps whatever value the caller had in it.
    ''' </summary>
    Private Shared Function GetColumn(ByVal strTable As String, ByVal strColumn As String, ByVal model As Model, ByRef ColumnResult As ColumnBase) As Boolean
        Dim tbl As Table = Nothing
        Dim col As ColumnBase = Nothing
        If (model.Tables.TryGetTable(strTable, tbl) = False) Then
            Return False
        End If
        If (tbl.TryGetColumn(strColumn, col) = False) Then
            Return False
        Else

            ColumnResult = col
            Return True
        End If
    End Function

End Class
End Namespace
