' Reads quantity and property values of an IFC entity, addressed by numeric entity ids through
' ListAccessor and ArrayMarshal, and writes them as typed cells into a row of a cube table.
' ImportQuantity walks a list-valued attribute. It converts each element with ConvertRawValue,
' lets InferColumnType pick a column type, and collects values into per-type lists. It then hands
' one list to WriteCellValue. SetMeasureValue writes a single double into a measure column,
' resolving identity and column through caches held by the ClassificationKind argument. Both share
' a caller-supplied HashSet of identity keys, so an identity already written is reported and
' skipped; HasClassification memoizes a per-entity table check, and the group methods issue fixed
' call sequences.
Imports System.Runtime.CompilerServices
Imports Belritro.Lorrevan.Developer.Core
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.Extensions.IO
Imports Belritro.Lorrevan.Developer.Core.DataCube.Mapping
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.Libraries.IFC4
Imports Belritro.Lorrevan.Developer.Core.Units
Imports Belritro.Lorrevan.Developer.Core.DataCube.Extensions
Imports ArrayInterop
Imports ImportCaches
Imports ImportContexts
Imports ImportKeys
Imports Interop
Imports ResourceStrings

Namespace Cubify
Partial Friend Class CellHelpers
#Region "Property Value Mapping Methods"

    ''' <summary>
    ''' Maps the values of a list property to a cell of the target row, in the column of the distinct identity of the property
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub ImportQuantity(ByVal entityTypeExpress As String, ByVal entityId As Long, _
    ByVal targetRow As Row, ByVal ifcPropertyName As String, ByVal targetInstances As Boolean, ByVal targetType As ImportSettings, _
    ByVal version As IfcVersion, ByVal targetRootEntities As HashSet(Of Integer), ByVal propertyNames As Dictionary(Of String, Integer), ByVal tags As ClassificationKind)

        ' These locals outlive the loop: targetColumnType, sourceUnitType, containsReference,
        ' unitName and sourceUnitName keep whatever InferColumnType set for the last processed
        ' element, and the identity and column built after the loop are derived from those values.
        Dim targetColumnType As ColumnType = Nothing
        Dim sourceUnitType As UnitType = Nothing
        Dim targetUtValueId As Long = 0
        Dim sourceValue As String = String.Empty
        Dim columnIdentifier As ColumnBase = Nothing
        Dim targetAggregationType As AggregationType
        Dim containsReference As Boolean = False
        Dim sourceUnitPath As String = String.Empty
        Dim sourceUnitName As String = String.Empty
        Dim unitName As String = String.Empty

        ' One list per column type; each element is added to the list matching its inferred type,
        ' and at most one list is written at the end.
        Dim targetBooleanValues As New CellValues.BooleanValueList
        Dim targetDoubleValues As New CellValues.DoubleValueList
        Dim targetIntegerValues As New CellValues.IntegerValueList
        Dim targetLogicalValues As New CellValues.LogicalValueList
        Dim targetMeasureValues As New CellValues.MeasureValueList
        Dim targetStringValues As New CellValues.StringValueList


        ' The value text takes part in the identity and in every warning below, and is read with
        ' the culture setting of the import.
        sourceValue = ArrayMarshal.getAggregationName(entityId, StringTable.GetString(8920), targetType.IsCultureSpecific())
        Dim targetUtRootEntityId As Long

        ' Only two entity types are recognised, each reading a different attribute as a list with
        ' targetUtValueId then used as its handle; any other type leaves the root id at zero and
        ' nothing is written.
        If entityTypeExpress.Equals(StringTable.GetString(9104)) Then
            targetUtRootEntityId = ListAccessor.GetGenericPropertyValueObject(entityId, StringTable.GetString(11026), 2, targetUtValueId)
        ElseIf entityTypeExpress.Equals(StringTable.GetString(9148)) Then
            targetUtRootEntityId = ListAccessor.GetGenericPropertyValueObject(entityId, StringTable.GetString(11050), 2, targetUtValueId)
        Else
            targetUtRootEntityId = 0
        End If

        ' A zero root id means no list was found, so the whole import is skipped.
        If Not targetUtRootEntityId = 0 Then

            Dim targetUtValuesSize As Long = 0
            Dim targetUtValuesIndex As Long = 0
            ' Elements are visited by index from 0 to size - 1.
            targetUtValuesSize = ListAccessor.GetCollectionSize(targetUtValueId)

            While targetUtValuesIndex < targetUtValuesSize
                Dim targetUtValueEntityId As Long = 0
                ' Column 1 of each list row holds the element entity id; a zero id is skipped
                ' without ending the loop.
                ListAccessor.GetRow(targetUtValueId, targetUtValuesIndex, 1, targetUtValueEntityId)

                If Not targetUtValueEntityId = 0 Then

                    Dim utMeasureValue As CellValues.MeasureValue = Nothing
                    Dim utValueObject As Object = Nothing
                    ' ConvertRawValue fills utValueObject; if it stays Nothing the method returns
                    ' at once, so values gathered from earlier elements are not written.
                    ConvertRawValue(targetUtValueEntityId, targetType.IsCultureSpecific(), utValueObject)

                    If utValueObject Is Nothing Then
                        Exit Sub
                    End If

                    ' Reset per element so InferColumnType starts from defaults rather than from
                    ' the previous element's outcome.
                    targetColumnType = Nothing
                    unitName = StringTable.GetString(10014)
                    targetAggregationType = Nothing
                    ' Cell 0 of the element entity supplies the unit path text that
                    ' InferColumnType uses to decide the column and unit.
                    sourceUnitPath = ArrayMarshal.GetStringValueByCulture(ListAccessor.GetCell(targetUtValueEntityId, 0))

                    ' A False result means no column type fits, and, as with a failed conversion,
                    ' the method returns without writing anything.
                    If Not InferColumnType(utValueObject, sourceUnitPath, version, targetType, targetColumnType, unitName, targetAggregationType, sourceUnitType, containsReference, sourceUnitName) Then
                        Exit Sub
                    End If

                    ' DirectCast needs the boxed value to be exactly the target type, so
                    ' InferColumnType's choice has to agree with the type ConvertRawValue
                    ' produced.
                    If targetColumnType = ColumnType.Boolean Then
                        targetBooleanValues.AddItem(DirectCast(utValueObject, Boolean))
                    ElseIf targetColumnType = ColumnType.Double Then
                        targetDoubleValues.AddItem(DirectCast(utValueObject, Double))
                    ElseIf targetColumnType = ColumnType.Integer Then
                        ' Integer columns hold Int32 values. Anything outside that range is reported and left
                        ' out, so 3000000000 is dropped because it exceeds 2147483647.
                        If CLng(utValueObject) <= Int32.MaxValue AndAlso CLng(utValueObject) >= Int32.MinValue Then
                            targetIntegerValues.AddItem(CInt(utValueObject))
                        Else
                            Application.ReportWarning(String.Format(StringTable.GetString(11088), utValueObject.ToString(), ifcPropertyName, sourceValue, targetRow.Table.Name))
                        End If
                    ElseIf targetColumnType = ColumnType.Logical Then
                        targetLogicalValues.AddItem(New CellValues.LogicalValue(DirectCast(utValueObject, LogicalType)))
                    ElseIf targetColumnType = ColumnType.MeasureValue Then
                        ' A measure accepts a boxed Double or Integer; e.g. a boxed Integer 5
                        ' yields MeasureValue(5) and 5.0 is added, while any other boxed type
                        ' leaves utMeasureValue Nothing and is reported instead.
                        If TypeOf utValueObject Is Double Then
                            utMeasureValue = New CellValues.MeasureValue(DirectCast(utValueObject, Double))
                        ElseIf TypeOf utValueObject Is Integer Then
                            utMeasureValue = New CellValues.MeasureValue(CInt(utValueObject))
                        End If

                        If utMeasureValue Is Nothing Then
                            Application.ReportWarning(String.Format(StringTable.GetString(10192), targetColumnType, ifcPropertyName, sourceValue, targetRow.Table.Name))
                        Else
                            ' The list receives the number converted with CDbl; utMeasureValue
                            ' only serves to decide between storing and warning.
                            targetMeasureValues.AddItem(CDbl(utValueObject))
                        End If
                    ElseIf targetColumnType = ColumnType.String Then
                        targetStringValues.AddItem(DirectCast(utValueObject, String))
                    End If

                End If

                ' The index advances on every path, including zero element ids.
                targetUtValuesIndex += 1
            End While

            ' The identity is built from state left by the last element, and the entity type is
            ' stored in its metadata.
            Dim flatpropertyIdentity As IdentityBase = GetPropertyIdentity(entityId, targetRow.Table, ifcPropertyName, targetInstances, containsReference, sourceValue, sourceUnitName, unitName, tags)
            flatpropertyIdentity.Metadata.SetItem(StringTable.GetString(11224), entityTypeExpress)

            ' Duplicate guard shared with SetMeasureValue: a key already in the set gives a
            ' warning and no write; otherwise the key is recorded so later calls with the same
            ' identity are rejected.
            If targetRootEntities.Contains(flatpropertyIdentity.KeyValue) Then
                Application.ReportWarning(StringTable.GetString(11248) + targetRow.Table.Name + StringTable.GetString(11382) + ifcPropertyName + StringTable.GetString(11392) + sourceValue)
                Exit Sub
            Else
                targetRootEntities.Add(flatpropertyIdentity.KeyValue)
            End If

            ' The column is requested with Average aggregation; targetAggregationType from
            ' inference is not passed here, and a Nothing result skips the write.
            columnIdentifier = GetOrAddColumn(targetRow.Table, targetColumnType, AggregationType.Average, sourceUnitType, targetInstances, flatpropertyIdentity, tags)

            If Not columnIdentifier Is Nothing Then

                Dim targetPropertyValue As Object = Nothing

                ' Only the first non-empty list in this fixed order is written: if elements
                ' produced two doubles and one string, only the doubles reach the cell.
                If targetBooleanValues.Count > 0 Then
                    targetPropertyValue = targetBooleanValues
                ElseIf targetDoubleValues.Count > 0 Then
                    targetPropertyValue = targetDoubleValues
                ElseIf targetIntegerValues.Count > 0 Then
                    targetPropertyValue = targetIntegerValues
                ElseIf targetLogicalValues.Count > 0 Then
                    targetPropertyValue = targetLogicalValues
                ElseIf targetMeasureValues.Count > 0 Then
                    targetPropertyValue = targetMeasureValues
                ElseIf targetStringValues.Count > 0 Then
                    targetPropertyValue = targetStringValues
                End If

                ' If every list is empty, for example because all elements had zero ids or
                ' out-of-range integers, no cell is written.
                If Not targetPropertyValue Is Nothing Then
                    WriteCellValue(targetRow, ifcPropertyName, propertyNames, targetColumnType, AggregationType.Average, columnIdentifier, sourceValue, targetPropertyValue)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes a quantity value as a measure into the column of the flat quantity identity of the property
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub SetMeasureValue( _
    ByVal entityId As Long, ByVal value As Double, _
    ByVal targetTable As Table, _
    ByVal targetRow As Row, _
    ByVal ifcPropertyName As String, _
    ByVal sourceUnitType As UnitType, _
    ByVal targetInstances As Boolean, _
    ByVal targetCube As Cube, _
    ByVal targetType As ImportSettings, ByVal targetRootEntities As HashSet(Of Integer), _
    ByVal tags As ClassificationKind)

        Dim targetIdentifier As IdentityBase = Nothing
        Dim targetColumnIdentifier As ColumnBase = Nothing
        Dim sourceValue As String = String.Empty

        'get value text
        sourceValue = ArrayMarshal.getAggregationName(entityId, StringTable.GetString(8920), targetType.IsCultureSpecific())
        ' An empty value text is replaced by a fixed string from the table, so the cache key and
        ' identity always carry non-empty text.
        If String.IsNullOrEmpty(sourceValue) Then
            sourceValue = StringTable.GetString(11398)
        End If

        ' The cache key is instance flag, property name and value text; the table is not part of
        ' it, so an identity resolved for one table is reused for later tables with the same
        ' triple.
        Dim key As New IdentityKey(targetInstances, ifcPropertyName, sourceValue)

        If Not tags.IdentityCache().TryGetValue(key, targetIdentifier) Then

            ' The identity is named from the table's source identity; DirectCast throws if
            ' Identities is not an ItemIdentityCollection.
            Dim identityCollectionName As String = DirectCast(targetTable.Identities, ItemIdentityCollection).SourceIdentity.Name

            ' True selects the type-level quantity identity, False the plain one; the unit type is
            ' passed as its enum name.
            If targetInstances Then
                targetIdentifier = Identities.GetFlatQuantityIdentityForType(identityCollectionName, ifcPropertyName, sourceValue, sourceUnitType.ToString(), targetCube)
            Else
                targetIdentifier = Identities.GetFlatQuantityIdentity(identityCollectionName, ifcPropertyName, sourceValue, sourceUnitType.ToString(), targetCube)
            End If

            ' Cached per ClassificationKind, so later calls with the same key skip identity
            ' resolution.
            tags.IdentityCache().Add(key, targetIdentifier)

        End If

        ' Same duplicate rule and same set as in ImportQuantity, so a key written by either method
        ' blocks the other.
        If targetRootEntities.Contains(targetIdentifier.KeyValue) Then
            Application.ReportWarning(StringTable.GetString(11248) + targetRow.Table.Name + StringTable.GetString(11382) + ifcPropertyName + StringTable.GetString(11392) + sourceValue)
            Exit Sub
        Else
            targetRootEntities.Add(targetIdentifier.KeyValue)
        End If

        Dim targetTableColColumnIdentifiers As Dictionary(Of Integer, ColumnBase) = Nothing

        ' Two-level column cache: table key to a dictionary of identity key to column, created
        ' lazily the first time a table is seen.
        If Not tags.ColumnCache().TryGetValue(targetTable.KeyValue, targetTableColColumnIdentifiers) Then
            targetTableColColumnIdentifiers = New Dictionary(Of Integer, ColumnBase)
            tags.ColumnCache().Add(targetTable.KeyValue, targetTableColColumnIdentifiers)
        End If

        targetColumnIdentifier = Nothing

        ' Lookup order is cache, then an existing column in the table, then a new column with the
        ' source unit type; the result is cached so later rows skip the table lookup.
        If Not targetTableColColumnIdentifiers.TryGetValue(targetIdentifier.KeyValue, targetColumnIdentifier) Then
            If Not targetTable.TryGetColumn(targetIdentifier.Key, targetColumnIdentifier) Then
                targetColumnIdentifier = targetTable.Columns.Add(targetIdentifier, sourceUnitType)
            End If
            targetTableColColumnIdentifiers.Add(targetIdentifier.KeyValue, targetColumnIdentifier)
        End If

        ' The value is always stored as a MeasureValue, whatever the column's unit.
        AddCell(targetRow, targetColumnIdentifier, New CellValues.MeasureValue(value))

    End Sub

    ''' <summary>
    ''' Returns whether the table of the entity exists in the model and belongs to the classification, caching the result per entity
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Function HasClassification(ByVal entityName As String, ByVal targetModel As Model, ByVal tags As ClassificationKind) As Boolean
        Dim isTargetTable As Boolean
        ' Both True and False results are cached, so each entity name is resolved at most once per
        ' ClassificationKind.
        If (tags.EntityClassificationCache().TryGetValue(entityName, isTargetTable)) Then
        Else
            isTargetTable = False
            Dim schemaId As String = Identities.GetEntityIdentityKey(entityName)
            ' The classification is resolved through its inheritance hierarchy key before the
            ' schema id is checked.
            Dim ifcClassification As ClassificationBase = targetModel.Cube.Classifications(Classifications.GetInheritanceHierarchyKey(CStr(LookupString(11412))))
            ' An empty schema id leaves the result False.
            If Not String.IsNullOrEmpty(schemaId) Then
                Dim targetEntityInstanceTable As Table = Nothing
                ' A missing table (Nothing) also leaves the result False.
                targetEntityInstanceTable = targetModel.Tables(schemaId)
                If Not targetEntityInstanceTable Is Nothing Then
                    ' True only when the table is listed under the classification's key.
                    If targetEntityInstanceTable.Classifications.Contains(ifcClassification.Key) Then
                        isTargetTable = True
                    End If
                End If

            End If

            tags.EntityClassificationCache().Add(entityName, isTargetTable)
        End If
        Return isTargetTable
    End Function

#End Region

#Region "Quantity Mapping Methods"

    ''' <summary>
    ''' Imports the base quantities of the entity into the target row
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub ImportBaseQuantities(ByVal targetTable As Table, ByVal targetRow As Row, ByVal rowkey As Long, ByVal targetInstances As Boolean, ByVal targetType As ImportSettings, ByVal targetModel As Model)

        ' Four values of the same group are imported in this order; the Boolean argument is True
        ' exactly for the two String columns.
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9782), StringTable.GetString(11444), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9782), StringTable.GetString(11468), ColumnType.String, UnitType.None, True, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9782), StringTable.GetString(11500), ColumnType.Double, UnitType.None, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9782), StringTable.GetString(11524), ColumnType.String, UnitType.None, True, targetInstances, targetType, targetModel)

    End Sub

    ''' <summary>
    ''' Imports the dimension quantities of the entity into the target row
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub ImportDimensionQuantities(ByVal targetTable As Table, ByVal targetRow As Row, ByVal rowkey As Long, ByVal targetInstances As Boolean, ByVal targetType As ImportSettings, ByVal targetModel As Model)

        ' The first two values go through WriteCell and the rest through ImportPropertyValue;
        ' every call here targets a measure column with measurement units and a False flag.
        WriteCell(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11554), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        WriteCell(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11580), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ' Some names come from LookupString converted with CStr rather than from
        ' StringTable.GetString; both routes supply the group and property names.
        ImportPropertyValue(targetTable, targetRow, rowkey, CStr(LookupString(9830)), StringTable.GetString(11614), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11646), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11686), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, CStr(LookupString(9830)), CStr(LookupString(11722)), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11752), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9830), CStr(LookupString(11780)), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11814), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9830), StringTable.GetString(11848), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)

    End Sub

    ''' <summary>
    ''' Imports the surface quantities of the entity into the target row
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub ImportSurfaceQuantities(ByVal targetTable As Table, ByVal targetRow As Row, ByVal rowkey As Long, ByVal targetInstances As Boolean, ByVal targetType As ImportSettings, ByVal targetModel As Model)

        ' Two String values with a True flag, then two measure values with measurement units.
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9880), StringTable.GetString(11874), ColumnType.String, UnitType.None, True, targetInstances, targetType, targetModel)
        ' This reuses the property name string of the base group's last call, but under this group
        ' and through WriteCell.
        WriteCell(targetTable, targetRow, rowkey, StringTable.GetString(9880), StringTable.GetString(11524), ColumnType.String, UnitType.None, True, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9880), StringTable.GetString(11904), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)
        ImportPropertyValue(targetTable, targetRow, rowkey, StringTable.GetString(9880), StringTable.GetString(11928), ColumnType.MeasureValue, UnitType.Measurement, False, targetInstances, targetType, targetModel)

    End Sub

#End Region

End Class
End Namespace
