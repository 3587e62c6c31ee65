' Reads attribute and property values of one entity through ListAccessor and ArrayMarshal and
' writes them as typed cells into a row of a data-cube table, adding and classifying columns on
' demand. ImportPropertyValue fetches a single property value according to a ColumnType, adds the
' column only after a value was found, and leaves a cell alone if it already holds a value.
' ImportRowProperties chooses which direct attributes to read from the entity's type name and
' routes each through the text, named, boolean or cell-value helpers. GetOrCreateAttributeColumn
' keeps identities per attribute name and columns per table in dictionaries reached through the
' ClassificationKind cache, so later rows of the same table reuse the same column objects.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports ImportContexts
Imports ImportCaches
Imports ImportKeys
Imports Interop
Imports ArrayInterop
Imports ResourceStrings

Namespace PropertyImport
    Partial Friend Class CellHelpers

        ''' <summary>
        ''' Imports a fixed list of values from one property set (string 9932) for one entity: four
        ''' as length measures and four as plain doubles, none as enumerations. Each call stands
        ''' alone, so a property the entity lacks only skips its own column.
        ''' </summary>
        Private Shared Sub AddPropertyColumns(ByVal targetTable As Table, ByVal targetRow As Row, ByVal entityId As Long, ByVal fromType As Boolean, ByVal settings As ImportSettings, ByVal model As Model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(11554), ColumnType.MeasureValue, UnitType.Length, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(11580), ColumnType.MeasureValue, UnitType.Length, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(11686), ColumnType.MeasureValue, UnitType.Length, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, CStr(LookupString(9932)), StringTable.GetString(11960), ColumnType.MeasureValue, UnitType.Length, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(11996), ColumnType.Double, UnitType.None, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(12036), ColumnType.Double, UnitType.None, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(12078), ColumnType.Double, UnitType.None, False, fromType, settings, model)
            ImportPropertyValue(targetTable, targetRow, entityId, StringTable.GetString(9932), StringTable.GetString(12036), ColumnType.Double, UnitType.None, False, fromType, settings, model)
        End Sub

        ''' <summary>
        ''' Reads one property, converts it according to valueType and stores it in targetRow under
        ''' a column keyed by set name, property name and an empty qualifier. When the read fails or
        ''' the text is not accepted, value stays Nothing and nothing is added to the table.
        ''' isEnumeration only matters when valueType is String.
        ''' </summary>
        Private Shared Sub ImportPropertyValue(ByVal targetTable As Table, ByVal targetRow As Row, ByVal entityId As Long,
                                               ByVal propertySetName As String, ByVal propertyName As String, ByVal valueType As ColumnType, ByVal unit As UnitType,
                                               ByVal isEnumeration As Boolean, ByVal fromType As Boolean, ByVal settings As ImportSettings, ByVal model As Model)
            Dim columnKey As String
            Dim identity As SemanticIdentity = Nothing
            Dim column As ColumnBase = Nothing
            Dim qualifier As String
            Dim value As Object
            Dim enumHandle As Long
            Dim booleanHandle As Long
            Dim enumText As String
            Dim trimChars() As Char
            Dim text As String
            Dim doubleValue As Double
            Dim measureValue As Double
            Dim integerValue As Long
            Dim logicalText As String
            'Load.
            qualifier = String.Empty
            value = Nothing
            ' The column's presence is checked and the column is fetched by this key, so it has to
            ' match the key of the identity created below for a newly added column to be found
            ' again.
            columnKey = CStr(GetPropertyIdentityKey(propertySetName, propertyName, qualifier))
            If valueType = ColumnType.String Then
                If isEnumeration Then
                    ' A nonzero result from GetAttribute means the attribute was read. With code
                    ' 11 it fills a handle, which is then passed to wwhvEBxYCt to get the
                    ' enumeration text.
                    If ListAccessor.GetAttribute(entityId, propertyName, 11L, enumHandle) <> 0L Then
                        enumText = String.Empty
                        ' Characters from string 11392 are trimmed from both ends of the text. A
                        ' null or empty result leaves value as Nothing.
                        trimChars = StringTable.GetString(11392).ToCharArray()
                        enumText = ArrayMarshal.wwhvEBxYCt(enumHandle)
                        If Not String.IsNullOrEmpty(enumText) Then
                            enumText = enumText.TrimEnd(trimChars)
                            enumText = enumText.TrimStart(trimChars)
                            value = enumText
                        End If
                    End If
                Else
                    text = String.Empty
                    ' This branch passes IsFilterMatch(settings) as the third argument, while the
                    ' logical branch and the attribute helpers pass settings.f7kVQEeLA().
                    text = ArrayMarshal.eBcvykNJgD(entityId, propertyName, IsFilterMatch(settings))
                    If text IsNot Nothing Then value = text
                End If
            ElseIf valueType = ColumnType.Double Then
                doubleValue = 0.0
                ' Double and MeasureValue are read the same way with code 9. They differ only in
                ' how the column is created and which cell type is written.
                If ListAccessor.GetAttribute(entityId, propertyName, 9L, doubleValue) <> 0L Then value = doubleValue
            ElseIf valueType = ColumnType.MeasureValue Then
                measureValue = 0.0
                If ListAccessor.GetAttribute(entityId, propertyName, 9L, measureValue) <> 0L Then value = measureValue
            ElseIf valueType = ColumnType.Integer Then
                integerValue = 0L
                ' The value is read as a Long. It is later narrowed with Convert.ToInt32, which
                ' throws OverflowException outside the Int32 range.
                If ListAccessor.GetAttribute(entityId, propertyName, 7L, integerValue) <> 0L Then value = integerValue
            ElseIf valueType = ColumnType.Boolean Then
                If ListAccessor.GetAttribute(entityId, propertyName, 11L, booleanHandle) <> 0L Then
                    ' Only text equal to string 10908 gives True. Any other text the handle yields
                    ' gives False.
                    If ArrayMarshal.wwhvEBxYCt(booleanHandle) <> StringTable.GetString(10908) Then
                        value = False
                    Else
                        value = True
                    End If
                End If
            ElseIf valueType = ColumnType.Logical Then
                ' Three texts are accepted: 10908, 10924 and 10940 map to True, False and Unknown.
                ' Any other non-null text raises a warning naming the text, the property and the
                ' table, and value stays Nothing, so no cell is written.
                logicalText = ArrayMarshal.eBcvykNJgD(entityId, propertyName, settings.f7kVQEeLA())
                If logicalText IsNot Nothing Then
                    If logicalText = StringTable.GetString(10908) Then
                        value = LogicalType.[True]
                    ElseIf logicalText = StringTable.GetString(10924) Then
                        value = LogicalType.[False]
                    ElseIf logicalText = CStr(LookupString(10940)) Then
                        value = LogicalType.Unknown
                    Else
                        Belritro.Simplebim.Developer.Core.Application.ReportWarning(String.Format(StringTable.GetString(12118), logicalText, propertyName, targetTable.Name))
                    End If
                End If
            End If
            ' Leaving here means a column is only created once some entity actually has the
            ' property.
            If value Is Nothing Then Exit Sub
            'Add column.
            If Not targetTable.Columns.Contains(columnKey) Then
                If fromType Then
                    identity = Identities.GetFlatPropertySingleValueIdentity(targetTable.Name, propertySetName, propertyName, qualifier, valueType.ToString, model.Cube)
                Else
                    identity = Identities.GetFlatPropertySingleValueIdentity(targetTable.Name, propertySetName, propertyName, qualifier, valueType.ToString, model.Cube)
                End If
                ' Measure columns are created from the unit instead of the value type, for example
                ' UnitType.Length for the lengths listed above. Every new column gets averaged
                ' aggregation and DefaultClassification. With Unknown, no column is added here.
                If valueType <> ColumnType.Unknown Then
                    If valueType = ColumnType.MeasureValue Then
                        column = targetTable.Columns.Add(identity, unit, AggregationType.Averaged)
                    Else
                        column = targetTable.Columns.Add(identity, valueType, AggregationType.Averaged)
                    End If
                    column.Classifications.Add(DefaultClassification)
                End If
            End If
            ' The column is fetched again by key, so newly added and already existing columns
            ' follow the same path from here on.
            column = targetTable.Columns(columnKey)
            'Add cell.
            If column Is Nothing OrElse DirectCast(GetRowCells(targetRow), RowCellCollection).Item(column.Key).Status = CellStatus.HasValue Then Exit Sub
            If valueType = ColumnType.String Then
                AddStringCell(targetRow, column, DirectCast(value, String))
            ElseIf valueType = ColumnType.Double Then
                AddDoubleCell(targetRow, column, DirectCast(value, Double))
            ElseIf valueType = ColumnType.MeasureValue Then
                AddCell(targetRow, column, New MeasureValue(DirectCast(value, Double)))
            ElseIf valueType = ColumnType.Integer Then
                ' Integer is the only case that is converted rather than cast. The value was
                ' stored as a Long.
                AddIntCell(targetRow, column, Convert.ToInt32(value))
            ElseIf valueType = ColumnType.Boolean Then
                AddBoolCell(targetRow, column, DirectCast(value, Boolean))
            ElseIf valueType = ColumnType.Logical Then
                AddLogicalCell(targetRow, column, DirectCast(value, LogicalType))
            End If
        End Sub

        ''' <summary>
        ''' Imports an entity's direct attributes into its row. Some text attributes are read for
        ''' every type, and one more only when HasClassification holds for the type name. Extra
        ''' boolean and named attributes depend on comparing typeName case-insensitively with fixed
        ''' strings. The three If blocks are evaluated independently of each other.
        ''' </summary>
        Private Shared Sub ImportRowProperties(ByVal targetRow As Row, ByVal entityId As Long, ByVal typeName As String, ByVal model As Model, ByVal settings As ImportSettings, ByVal cache As ClassificationKind)
            GetOrCreateTextColumn(targetRow, entityId, StringTable.GetString(8920), False, settings, model, cache)
            GetOrCreateTextColumn(targetRow, entityId, CStr(LookupString(12196)), False, settings, model, cache)
            If HasClassification(typeName, model, cache) Then
                GetOrCreateTextColumn(targetRow, entityId, StringTable.GetString(12222), False, settings, model, cache)
            End If
            GetOrCreateTextColumn(targetRow, entityId, StringTable.GetString(12232), False, settings, model, cache)
            ' This is the first attribute that goes through GetOrCreateNamedColumn, which trims
            ' dots and passes classify as True.
            GetOrCreateNamedColumn(targetRow, entityId, StringTable.GetString(12258), True, settings, model, cache)
            ' The first pair of branches: one type gets two booleans and two values from
            ' GetCellValue, and the other gets one boolean, a text value and a named value.
            If typeName.Equals(CStr(LookupString(12290)), StringComparison.OrdinalIgnoreCase) Then
                BuildBooleanColumn(targetRow, entityId, StringTable.GetString(12318), True, model, cache)
                BuildBooleanColumn(targetRow, entityId, StringTable.GetString(12370), True, model, cache)
                GetCellValue(targetRow, entityId, StringTable.GetString(12390), True, settings, model, cache)
                GetCellValue(targetRow, entityId, StringTable.GetString(11874), True, settings, model, cache)
            ElseIf typeName.Equals(StringTable.GetString(12426), StringComparison.OrdinalIgnoreCase) Then
                BuildBooleanColumn(targetRow, entityId, StringTable.GetString(12318), False, model, cache)
                GetOrCreateTextColumn(targetRow, entityId, StringTable.GetString(12452), False, settings, model, cache)
                GetOrCreateNamedColumn(targetRow, entityId, StringTable.GetString(11874), True, settings, model, cache)
            End If
            ' The second pair of branches is checked even if the first pair matched, and it uses
            ' its own type-name strings.
            If typeName.Equals(StringTable.GetString(12504), StringComparison.OrdinalIgnoreCase) Then
                BuildBooleanColumn(targetRow, entityId, StringTable.GetString(12318), True, model, cache)
                BuildBooleanColumn(targetRow, entityId, CStr(LookupString(12370)), True, model, cache)
                GetOrCreateNamedColumn(targetRow, entityId, StringTable.GetString(12390), True, settings, model, cache)
                GetOrCreateNamedColumn(targetRow, entityId, StringTable.GetString(11874), True, settings, model, cache)
            ElseIf typeName.Equals(StringTable.GetString(12536), StringComparison.OrdinalIgnoreCase) Then
                BuildBooleanColumn(targetRow, entityId, CStr(LookupString(12318)), False, model, cache)
                GetOrCreateTextColumn(targetRow, entityId, StringTable.GetString(12566), False, settings, model, cache)
                GetOrCreateNamedColumn(targetRow, entityId, StringTable.GetString(12624), True, settings, model, cache)
            End If
            If typeName.Equals(StringTable.GetString(12660), StringComparison.OrdinalIgnoreCase) Then
                BuildBooleanColumn(targetRow, entityId, StringTable.GetString(12696), True, model, cache)
            End If
        End Sub

        'Gets or adds the column of an attribute in the row's table.
        Private Shared Function GetOrCreateAttributeColumn(ByVal targetRow As Row, ByVal attributeName As String, ByVal valueType As ColumnType, ByVal classify As Boolean, ByVal model As Model, ByVal cache As ClassificationKind) As ColumnBase
            Dim column As ColumnBase = Nothing
            Dim key As IdentityKey
            Dim identity As IdentityBase = Nothing
            Dim tableColumns As Dictionary(Of Integer, ColumnBase) = Nothing
            key = New IdentityKey(True, attributeName)
            ' Identities are cached by attribute name in the dictionary returned by hTq2QfmWZ0, so
            ' GetFlatAttributeIdentityForType runs once per name for as long as the cache lives.
            If Not cache.hTq2QfmWZ0().TryGetValue(key, identity) Then
                identity = Identities.GetFlatAttributeIdentityForType(attributeName, model.Cube)
                cache.hTq2QfmWZ0().Add(key, identity)
            End If
            ' Columns are cached first by the row's TableKeyValue and then by identity KeyValue.
            ' The first row of a table creates the column, and later rows get it from this
            ' dictionary without searching targetTable.Columns.
            If Not cache.he02uyW1aq().TryGetValue(targetRow.TableKeyValue, tableColumns) Then
                tableColumns = New Dictionary(Of Integer, ColumnBase)()
                cache.he02uyW1aq().Add(targetRow.TableKeyValue, tableColumns)
            End If
            If Not tableColumns.TryGetValue(identity.KeyValue, column) Then
                ' Each new column is classified with Yk0yvqg0RV from the cache. When classify is
                ' True, AddClassification is also applied. A cached column keeps the
                ' classifications it got when it was created.
                column = AddClassifiedColumn(targetRow.Table, identity, valueType, cache.Yk0yvqg0RV())
                If classify Then AddClassification(column, cache)
                tableColumns.Add(identity.KeyValue, column)
            End If
            Return column
        End Function

        'Adds a column and classifies it.
        Private Shared Function AddClassifiedColumn(ByVal targetTable As Table, ByVal identity As IdentityBase, ByVal valueType As ColumnType, ByVal classification As ClassificationBase) As ColumnBase
            Dim column As ColumnBase
            ' Unlike the property columns, this Add passes no aggregation type.
            column = targetTable.Columns.Add(identity, valueType)
            AddClassificationKey(column.Classifications, classification.Key)
            Return column
        End Function

        ''' <summary>
        ''' Reads the attribute text with the f7kVQEeLA setting. If IsEmptyString reports it empty,
        ''' Nothing is returned and no column is created. Otherwise the column comes from CreateCell
        ''' and the text is written as a string cell.
        ''' </summary>
        Private Shared Function GetOrCreateTextColumn(ByVal targetRow As Row, ByVal entityId As Long, ByVal attributeName As String, ByVal classify As Boolean,
                                                      ByVal settings As ImportSettings, ByVal model As Model, ByVal cache As ClassificationKind) As ColumnBase
            Dim text As String
            Dim column As ColumnBase
            text = String.Empty
            column = Nothing
            text = ArrayMarshal.eBcvykNJgD(entityId, attributeName, settings.f7kVQEeLA())
            If IsEmptyString(text) Then Return column
            column = DirectCast(CreateCell(targetRow, attributeName, ColumnType.String, classify, model, cache), ColumnBase)
            'Set value.
            AddStringCell(targetRow, column, text)
            Return column
        End Function

        ''' <summary>
        ''' Works like the text helper, but trims dots from the text first. Trailing dots go through
        ''' TrimTrailingChars and leading dots through TrimStart, so "..A" loses its leading dots.
        ''' It checks only String.IsNullOrEmpty, and it gets the column from
        ''' GetOrCreateAttributeColumn directly.
        ''' </summary>
        Private Shared Function GetOrCreateNamedColumn(ByVal targetRow As Row, ByVal entityId As Long, ByVal attributeName As String, ByVal classify As Boolean, ByVal settings As ImportSettings, ByVal model As Model, ByVal cache As ClassificationKind) As ColumnBase
            Dim text As String
            Dim column As ColumnBase
            Dim trimChar As Char
            text = String.Empty
            column = Nothing
            trimChar = "."c
            text = ArrayMarshal.eBcvykNJgD(entityId, attributeName, settings.f7kVQEeLA())
            If String.IsNullOrEmpty(text) Then Return column
            text = CStr(TrimTrailingChars(text, New Char() {trimChar}))
            text = text.TrimStart(New Char() {trimChar})
            column = GetOrCreateAttributeColumn(targetRow, attributeName, ColumnType.String, classify, model, cache)
            ' The cell is written with the trimmed text, so a value made only of dots is written
            ' as an empty string, because the emptiness check ran before trimming.
            AddStringCell(targetRow, column, text)
            Return column
        End Function

    End Class
End Namespace
