Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Units

Namespace PropertyImport
    ''' <summary>
    ''' Module to convert IFC4 data to DataCubes.
    ''' </summary>
    Partial Friend Class CellHelpers

        ''' <summary>
        ''' Global object for classifications.
        ''' </summary>
        Private Shared DefaultClassification As ClassificationBase

        ''' <summary>
        ''' Set of processed keys.
        ''' </summary>
        Private Shared _processedKeys As HashSet(Of String)

        ''' <summary>
        ''' Initiate the classification of the target model and the set of processed keys.
        ''' </summary>
        ''' <param name="targetModel">Datacube as target model.</param>
        Friend Shared Sub Initialize(targetModel As Model)
            ' Initiate classifications to a collection.
            DefaultClassification = Classifications.GetClassification("Classification", targetModel.Cube)
            ' Initiate the set of processed keys.
            _processedKeys = New HashSet(Of String)()
        End Sub

        ''' <summary>
        ''' Set classifications to nothing.
        ''' </summary>
        Friend Shared Sub Reset()
            ' Nullify classifications.
            DefaultClassification = Nothing
            ' Nullify the set of processed keys.
            _processedKeys = Nothing
        End Sub

        ''' <summary>
        ''' Execute finishing actions to converted data.
        ''' </summary>
        ''' <param name="targetModel">Datacube as model.</param>
        Friend Shared Sub FinalizeTables(targetModel As Model)
            ' Add inverse attributes to the tables.
            If targetModel.Tables.Contains(StringTable.GetString(8362)) Then
                ' This runs only when the model contains that table, and it runs before the merge
                ' so the merge works on tables that already have the inverse attributes.
                Belritro.Simplebim.Developer.Core.Libraries.IFC4.Tables.AddInverseAttributesToTables(targetModel)
                ' Kept after the previous call, since the merge depends on the tables that call
                ' has already extended.
                MergeInverseColumns(targetModel)
            End If
        End Sub

        ''' <summary>
        ''' Process data.
        ''' </summary>
        ''' <param name="entity">Object IFC4 node</param>
        ''' <param name="currentRow">DataCube Row.</param>
        ''' <param name="targetModel">Current DataCube model.</param>
        ''' <param name="inherited">Control parameter for the scope of the conversion.</param>
        ''' <param name="settings">Data conversion settings.</param>
        ''' <param name="version">IFC schema version.</param>
        ''' <param name="rowKeys">Dictionary to check duplicate rows in a table.</param>
        ''' <param name="kind">Classification kind.</param>
        Friend Shared Sub ImportRowGroup(ByVal entity As Long, ByVal currentRow As Row, ByVal targetModel As Model, ByVal inherited As Boolean, ByVal settings As ImportSettings, ByVal version As IfcVersion, ByVal rowKeys As Dictionary(Of String, Integer), ByVal kind As ClassificationKind)

            Dim definitions As Long = 0
            Dim identities As HashSet(Of Integer)
            ' related is passed by reference into every ImportEntity call for this row. Once one
            ' type object has been imported, any further type-object relation for the row only
            ' produces a warning.
            Dim related As Boolean = False
            ' One identity set is shared by every entity of this row, both definitions and type
            ' relations. A property whose identity key was already added is skipped with a
            ' duplicate report, so the first value read is kept.
            identities = New HashSet(Of Integer)()
            ' Definitions are handled before type relations, so their properties are the first to
            ' claim identity keys and the related flag.
            If ListAccessor.GetAttribute(entity, StringTable.GetString(8396), 2, definitions) <> 0 Then
                ' With a count of zero the loop does not run and nothing is imported.
                For i As Long = 0 To ListAccessor.GetCount(definitions) - 1
                    Dim item As Long = 0
                    ListAccessor.GetItem(definitions, i, 6, item)
                    If item <> 0 Then
                        ImportEntity(item, currentRow, targetModel, inherited, settings, version, identities, rowKeys, kind, related)
                    End If
                Next
            End If

            Dim typeRelations As Long = 0

            If ListAccessor.GetAttribute(entity, StringTable.GetString(8422), 2, typeRelations) <> 0 Then
                ' isFirst, not a zero firstItem, marks whether a relation was found. Zero handles
                ' are skipped and never become the first item.
                Dim isFirst As Boolean = True
                Dim firstItem As Long = 0
                For i As Long = 0 To ListAccessor.GetCount(typeRelations) - 1
                    Dim item As Long = 0
                    ListAccessor.GetItem(typeRelations, i, 6, item)
                    If item <> 0 Then
                        If isFirst Then
                            isFirst = False
                            firstItem = item
                            ' Only the first non-zero type relation is imported for the row.
                            ImportEntity(item, currentRow, targetModel, inherited, settings, version, identities, rowKeys, kind, related)
                        ElseIf item <> firstItem Then
                            Belritro.Simplebim.Developer.Core.Application.ReportWarning(String.Format(StringTable.GetString(8444), currentRow.Table.Name, ListAccessor.GetEntityLabel(firstItem), ListAccessor.GetEntityLabel(item)))
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Send object node to data processing.
        ''' </summary>
        ''' <param name="entity">Object node.</param>
        ''' <param name="currentRow">Row.</param>
        ''' <param name="targetModel">Model.</param>
        ''' <param name="inherited">Control parameter to check processing scope.</param>
        ''' <param name="settings">Data conversion settings.</param>
        ''' <param name="version">Ifc version.</param>
        ''' <param name="identities">Set to hold distinct identities in a table.</param>
        ''' <param name="rowKeys">Dictionary to check duplicate rows in a table.</param>
        ''' <param name="kind">Classification kind.</param>
        ''' <param name="related">True, if a type object has already been related.</param>
        Private Shared Sub ImportEntity(ByVal entity As Long, ByVal currentRow As Row, ByVal targetModel As Model, ByVal inherited As Boolean, ByVal settings As ImportSettings, ByVal version As IfcVersion, ByVal identities As HashSet(Of Integer), ByVal rowKeys As Dictionary(Of String, Integer), ByVal kind As ClassificationKind, ByRef related As Boolean)

            Dim entityName As String = String.Empty

            ' Get proper type for object.
            entityName = ArrayMarshal.GetEntityName(entity)

            If entityName.Equals(StringTable.GetString(8558), StringComparison.OrdinalIgnoreCase) Then
                Dim definition As Long = 0
                If ListAccessor.GetAttribute(entity, StringTable.GetString(8612), 6, definition) <> 0 Then
                    ' The attribute was reported as present but its handle is zero. The method
                    ' warns and imports nothing rather than pass a zero handle on.
                    If definition = 0 Then
                        Belritro.Simplebim.Developer.Core.Application.ReportWarning(String.Format(StringTable.GetString(8668), entityName, StringTable.GetString(8612)))
                    Else
                        ImportAttribute(definition, currentRow, inherited, settings, version, identities, rowKeys, kind)
                    End If
                End If
            ElseIf entityName.Equals(StringTable.GetString(8728), StringComparison.OrdinalIgnoreCase) Then
                Dim typeObject As Long = 0
                If ListAccessor.GetAttribute(entity, StringTable.GetString(8770), 6, typeObject) <> 0 Then
                    ' This flag is shared across all calls for the same row. A second type object
                    ' is reported, and its properties and property sets are not read.
                    If related Then
                        Belritro.Simplebim.Developer.Core.Application.ReportWarning(String.Format(StringTable.GetString(8798), currentRow.Table.Name))
                    Else
                        related = True
                        ' entityName now holds the type object's name, and ImportRowProperties
                        ' receives that name rather than the relation's.
                        entityName = ArrayMarshal.GetEntityName(typeObject)
                        ImportRowProperties(currentRow, typeObject, entityName, targetModel, settings, kind)

                        Dim propertySets As Long = 0
                        ' Process the property sets of the type object.
                        If ListAccessor.GetAttribute(typeObject, StringTable.GetString(8886), 2, propertySets) <> 0 Then
                            For i As Long = 0 To ListAccessor.GetCount(propertySets) - 1
                                Dim item As Long = 0
                                ListAccessor.GetItem(propertySets, i, 6, item)
                                If item <> 0 Then
                                    ' Type-object property sets are always imported with inherited
                                    ' set to True, whatever the caller passed in.
                                    ImportAttribute(item, currentRow, True, settings, version, identities, rowKeys, kind)
                                End If
                            Next
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Process the relationship for the data cube.
        ''' </summary>
        ''' <param name="entity">Object node.</param>
        ''' <param name="currentRow">Row that receives the data.</param>
        ''' <param name="settings">Data conversion settings.</param>
        ''' <param name="version">IFC Version of the entity.</param>
        ''' <param name="identities">Hash set of identities that prevents duplicate processing.</param>
        ''' <param name="rowKeys">Dictionary to check duplicate rows in a table.</param>
        ''' <param name="kind">Classification kind.</param>
        Friend Shared Sub ImportRelations(entity As Long, currentRow As Row, settings As ImportSettings, version As IfcVersion, identities As HashSet(Of Integer), rowKeys As Dictionary(Of String, Integer), kind As ClassificationKind)

            Dim propertySets As Long = 0
            If ListAccessor.GetAttribute(entity, StringTable.GetString(8886), 2, propertySets) <> 0 Then
                For i As Long = 0 To ListAccessor.GetCount(propertySets) - 1
                    Dim item As Long = 0
                    ListAccessor.GetItem(propertySets, i, 6, item)
                    If item <> 0 Then
                        ' Property sets reached this way are imported with inherited set to False,
                        ' unlike the type-object path.
                        ImportAttribute(item, currentRow, False, settings, version, identities, rowKeys, kind)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Process data from an element for a row.
        ''' </summary>
        ''' <param name="entity">Object node.</param>
        ''' <param name="currentRow">Row.</param>
        ''' <param name="inherited">Indication that the entity is part of a related entity.</param>
        ''' <param name="settings">Data conversion settings.</param>
        ''' <param name="version">IFC version.</param>
        ''' <param name="identities">Hash set collection to mark previously processed elements so to avoid duplicate elements.</param>
        ''' <param name="rowKeys">Dictionary to mark processed element.</param>
        ''' <param name="kind">Classification kind.</param>
        Private Shared Sub ImportAttribute(entity As Long, currentRow As Row, inherited As Boolean, settings As ImportSettings,
                                     version As IfcVersion, identities As HashSet(Of Integer), rowKeys As Dictionary(Of String, Integer), kind As ClassificationKind)

            Dim setName As String = String.Empty
            Dim typeName As String = String.Empty
            Dim targetModel As Model = currentRow.Model

            setName = ArrayMarshal.GetStringAttribute(entity, StringTable.GetString(8920), settings.GetFlag())
            ' A null or empty name is replaced by a fixed table string, so later identity and
            ' column lookups get a set name.
            If String.IsNullOrEmpty(setName) Then
                setName = StringTable.GetString(8932)
            End If

            typeName = ArrayMarshal.GetTypeName(ListAccessor.GetEntityType(entity))

            If typeName.Equals(StringTable.GetString(8954), StringComparison.OrdinalIgnoreCase) Then
                Dim properties As Long = 0
                If ListAccessor.GetAttribute(entity, StringTable.GetString(8986), 2, properties) <> 0 Then
                    For i As Long = 0 To ListAccessor.GetCount(properties) - 1
                        Dim item As Long = 0
                        ListAccessor.GetItem(properties, i, 6, item)
                        If item <> 0 Then
                            ' typeName now holds the item's type. The outer branch was already
                            ' chosen, so this does not change which branch runs.
                            typeName = ArrayMarshal.GetTypeName(ListAccessor.GetEntityType(item))

                            If typeName.Equals(StringTable.GetString(9016), StringComparison.OrdinalIgnoreCase) Then
                                ImportPropertyValue(item, currentRow, setName, inherited, settings, version, identities, rowKeys, kind)
                            ElseIf typeName.Equals(StringTable.GetString(9064), StringComparison.OrdinalIgnoreCase) Then
                                ProcessEntityRecords(item, currentRow, setName, inherited, settings, version, identities, rowKeys, kind)
                            ElseIf typeName.Equals(StringTable.GetString(9104), StringComparison.OrdinalIgnoreCase) Then
                                ' Both quantity kinds pass their own type name, so ImportQuantity
                                ' receives which of the two it handles.
                                ImportQuantity(typeName, item, currentRow, setName, inherited, settings, version, identities, rowKeys, kind)
                            ElseIf typeName.Equals(StringTable.GetString(9148), StringComparison.OrdinalIgnoreCase) Then
                                ImportQuantity(typeName, item, currentRow, setName, inherited, settings, version, identities, rowKeys, kind)
                            End If
                        End If
                    Next
                End If
            ElseIf typeName.Equals(StringTable.GetString(9354), StringComparison.OrdinalIgnoreCase) Then
                Dim quantities As Long = 0
                If ListAccessor.GetAttribute(entity, StringTable.GetString(9394), 2, quantities) <> 0 Then
                    For i As Long = 0 To ListAccessor.GetCount(quantities) - 1
                        Dim item As Long = 0
                        ListAccessor.GetItem(quantities, i, 6, item)
                        If item <> 0 Then
                            ' A quantity is written only when its real value is read. Items of any
                            ' other type are skipped without a warning.
                            Dim value As Double = 0
                            typeName = ArrayMarshal.GetTypeName(ListAccessor.GetEntityType(item))

                            If typeName.Equals(StringTable.GetString(9418), StringComparison.OrdinalIgnoreCase) Then
                                If ListAccessor.GetRealAttribute(item, StringTable.GetString(9454), 9, value) <> 0 Then
                                    ' The branches differ only in the attribute read and the unit
                                    ' type passed to SetMeasureValue.
                                    SetMeasureValue(item, value, currentRow.Table, currentRow, setName, UnitType.Length, inherited, targetModel.Cube, settings, identities, kind)
                                End If
                            ElseIf typeName.Equals(StringTable.GetString(9478), StringComparison.OrdinalIgnoreCase) Then
                                If ListAccessor.GetRealAttribute(item, StringTable.GetString(9516), 9, value) <> 0 Then
                                    SetMeasureValue(item, value, currentRow.Table, currentRow, setName, UnitType.Area, inherited, targetModel.Cube, settings, identities, kind)
                                End If
                            ElseIf typeName.Equals(StringTable.GetString(9542), StringComparison.OrdinalIgnoreCase) Then
                                If ListAccessor.GetRealAttribute(item, StringTable.GetString(9576), 9, value) <> 0 Then
                                    SetMeasureValue(item, value, currentRow.Table, currentRow, setName, UnitType.Volume, inherited, targetModel.Cube, settings, identities, kind)
                                End If
                            ElseIf typeName.Equals(StringTable.GetString(9598), StringComparison.OrdinalIgnoreCase) Then
                                If ListAccessor.GetRealAttribute(item, StringTable.GetString(9636), 9, value) <> 0 Then
                                    SetMeasureValue(item, value, currentRow.Table, currentRow, setName, UnitType.Mass, inherited, targetModel.Cube, settings, identities, kind)
                                End If
                            ElseIf typeName.Equals(StringTable.GetString(9662), StringComparison.OrdinalIgnoreCase) Then
                                If ListAccessor.GetRealAttribute(item, StringTable.GetString(9700), 9, value) <> 0 Then
                                    SetMeasureValue(item, value, currentRow.Table, currentRow, setName, UnitType.Time, inherited, targetModel.Cube, settings, identities, kind)
                                End If
                            ElseIf typeName.Equals(StringTable.GetString(9726), StringComparison.OrdinalIgnoreCase) Then
                                If ListAccessor.GetRealAttribute(item, StringTable.GetString(9760), 9, value) <> 0 Then
                                    SetMeasureValue(item, value, currentRow.Table, currentRow, setName, UnitType.Force, inherited, targetModel.Cube, settings, identities, kind)
                                End If
                            End If
                        End If
                    Next
                End If
            ElseIf typeName.Equals(StringTable.GetString(9782), StringComparison.OrdinalIgnoreCase) Then
                ' Each of these quantity and property entities is passed whole to its own helper,
                ' together with the row's table and model.
                ImportBaseQuantities(currentRow.Table, currentRow, entity, inherited, settings, targetModel)
            ElseIf typeName.Equals(StringTable.GetString(9830), StringComparison.OrdinalIgnoreCase) Then
                ImportDimensionQuantities(currentRow.Table, currentRow, entity, inherited, settings, targetModel)
            ElseIf typeName.Equals(StringTable.GetString(9880), StringComparison.OrdinalIgnoreCase) Then
                ImportSurfaceQuantities(currentRow.Table, currentRow, entity, inherited, settings, targetModel)
            ElseIf typeName.Equals(StringTable.GetString(9932), StringComparison.OrdinalIgnoreCase) Then
                AddPropertyColumns(currentRow.Table, currentRow, entity, inherited, settings, targetModel)
            End If

        End Sub

        ''' <summary>
        ''' Load a property value into the row.
        ''' </summary>
        ''' <param name="entity">Object node.</param>
        ''' <param name="currentRow">Row of DataCube.</param>
        ''' <param name="setName">Name of the property set.</param>
        ''' <param name="inherited">Control parameter.</param>
        ''' <param name="settings">Data conversion settings.</param>
        ''' <param name="version">Version such as IFC4 or IFC2x.</param>
        ''' <param name="identities">Set for identity marks.</param>
        ''' <param name="rowKeys">Dictionary for duplicate detection.</param>
        ''' <param name="kind">Classification kind.</param>
        Private Shared Sub ImportPropertyValue(ByVal entity As Long, ByVal currentRow As Row, ByVal setName As String, ByVal inherited As Boolean, ByVal settings As ImportSettings, ByVal version As IfcVersion, ByVal identities As HashSet(Of Integer), ByVal rowKeys As Dictionary(Of String, Integer), ByVal kind As ClassificationKind)

            Dim columnKind As ColumnType
            Dim aggregation As AggregationType
            Dim column As ColumnBase
            Dim unit As UnitType
            Dim propertyName As String = String.Empty
            Dim value As Object = Nothing
            Dim valueTypeName As String = String.Empty
            Dim columnName As String = String.Empty
            Dim format As String = String.Empty
            Dim identity As IdentityBase = Nothing

            ' Get the name of the property.
            propertyName = ArrayMarshal.GetStringAttribute(entity, StringTable.GetString(8920), settings.GetFlag())

            ' Get the nominal value of the property.
            Dim nominalValue As Long = 0
            ' Both the lookup result and the handle must be non-zero. Otherwise the property gets
            ' no column and no value.
            If ListAccessor.GetAttribute(entity, StringTable.GetString(9986), 1, nominalValue) <> 0 AndAlso nominalValue <> 0 Then
                ConvertRawValue(nominalValue, settings.GetFlag(), value)

                ' Check whether a value was found.
                If value IsNot Nothing Then
                    ' These are starting values for the column kind, format and aggregation. The
                    ' same variables then go to InferColumnType and on to column creation.
                    columnKind = ColumnType.Reference
                    format = StringTable.GetString(10014)
                    aggregation = AggregationType.Unique
                    valueTypeName = ArrayMarshal.GetTypeName(ListAccessor.GetValueType(nominalValue, 0))

                    ' Create a column name for the property.
                    Dim isFlag As Boolean = False
                    ' When InferColumnType returns False, the property is dropped without a column
                    ' or warning.
                    If InferColumnType(value, valueTypeName, version, settings, columnKind, format, aggregation, unit, isFlag, columnName) Then
                        identity = GetPropertyIdentity(entity, currentRow.Table, setName, inherited, False, propertyName, columnName, format, kind)

                        ' Check whether the property is distinct.
                        If identities.Contains(identity.KeyValue) Then
                            ReportDuplicate(String.Format(StringTable.GetString(10032), currentRow.Table.Name, setName, propertyName))
                            ' Return ends only this property. The callers' loops continue with the
                            ' next item.
                            Return
                        End If

                        ' The key is added before the column is fetched. If GetOrAddColumn returns
                        ' Nothing, the property still counts as seen, and a later one with the
                        ' same key is reported as a duplicate.
                        identities.Add(identity.KeyValue)

                        ' Create a column for the property.
                        column = GetOrAddColumn(currentRow.Table, columnKind, aggregation, unit, inherited, identity, kind)

                        ' A value is written only when a column was obtained.
                        If column IsNot Nothing Then
                            WriteCellValue(currentRow, setName, rowKeys, columnKind, aggregation, column, propertyName, value)
                        End If
                    End If
                End If
            End If

        End Sub

    End Class
End Namespace
