' Reads property values from the IFC engine's SDAI instances and turns them into cells on data
' cube rows. ReadInstanceValue converts one ADB value into a .NET Boolean, Long, Double, String or
' LogicalType. FillRowCells walks a property's value aggregate, passes each element through
' ReadInstanceValue and TryMapValueType, collects the results by column type, and writes one list
' into a column found or created through GetOrCreatePropertyIdentity and GetOrAddColumn.
' CollectIdentities walks a set's member aggregate, hands members of one class to
' ProcessAttributeColumn and recurses into nested sets of a matching kind, while AddMeasureColumn
' adds a single measure cell under a flat quantity identity. The identityCache dictionary, keyed
' by identity key strings, is shared across these calls so each key builds its SemanticIdentity
' once.
Imports StringRecords
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Units
Imports ColumnModel
Imports IfcInterop
Imports InstanceKeys
Imports FeatureFlags

Namespace DataCubeInterop
Partial Friend Class DataCubeAccessors

    ''' <summary>
    ''' Converts one ADB value to a boxed .NET value through the ByRef parameter, leaving it
    ''' untouched when the type code is out of range, the text is blank or an enumeration text is
    ''' empty, so callers pass Nothing and test for Nothing afterwards; the unicode flag only
    ''' selects how string values are read.
    ''' </summary>
    Private Shared Sub ReadInstanceValue(instance As Long, unicode As Boolean, ByRef value As Object)

        Dim realValue As Double
        Dim longValue As Long
        Dim text As String
        Dim typePath As String
        Dim trimChar As Char

        'SDAI basic data type of the value
        Dim valueType As Long = IfcEngine.sdaiGetADBType(instance)

        ' Type codes below sdaiBOOLEAN or above sdaiUNICODE return without touching value.
        If valueType > sdaiUNICODE OrElse valueType < IfcEngine.sdaiBOOLEAN Then Exit Sub

        ' The SDAI type code picks the conversion; only the codes handled below can get here after
        ' the range check above.
        Select Case valueType
            Case IfcEngine.sdaiBOOLEAN
                ' Booleans are read as integers: 1 gives True and any other number, including 0,
                ' gives False.
                IfcEngine.sdaiGetADBValue(instance, IfcEngine.sdaiINTEGER, longValue)
                If longValue = 1 Then
                    value = True
                Else
                    value = False
                End If

            Case IfcEngine.sdaiENUM
                trimChar = "."c
                ' The ADB type path tells special enumerations apart from ordinary ones; both
                ' comparisons below ignore case.
                typePath = IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(instance, 0))

                If typePath.Equals(StringLookup.GetString(9604), StringComparison.OrdinalIgnoreCase) Then
                    ' For the first matched type path the text is read as Unicode and mapped to a
                    ' three-valued LogicalType; text matching none of the pairs also gives
                    ' Unknown.
                    IfcEngine.sdaiGetADBValue(instance, sdaiUNICODE, longValue)
                    text = IfcEngineInterop.PointerToUnicodeString(longValue)

                    Select Case text
                        Case StringLookup.GetString(9628), StringLookup.GetString(9634)
                            value = LogicalType.[True]
                        Case StringLookup.GetString(9644), StringLookup.GetString(9650)
                            value = LogicalType.[False]
                        Case StringLookup.GetString(9660), StringLookup.GetString(9666)
                            value = LogicalType.Unknown
                        Case Else
                            value = LogicalType.Unknown
                    End Select

                ElseIf typePath.Equals(StringLookup.GetString(9676), StringComparison.OrdinalIgnoreCase) Then
                    ' For the second matched type path only the two listed texts give True; every
                    ' other text, including empty, gives False, so the result is a Boolean rather
                    ' than a LogicalType.
                    IfcEngine.sdaiGetADBValue(instance, sdaiUNICODE, longValue)
                    text = IfcEngineInterop.PointerToUnicodeString(longValue)

                    Select Case text
                        Case StringLookup.GetString(9700), StringLookup.GetString(9706)
                            value = True
                        Case Else
                            value = False
                    End Select

                Else
                    ' Any other enumeration is read as ANSI text and returned as a String with its
                    ' enclosing dots removed.
                    IfcEngine.sdaiGetADBValue(instance, IfcEngine.sdaiENUM, longValue)
                    text = IfcEngineInterop.PointerToAnsiString(longValue)

                    If Not String.IsNullOrEmpty(text) Then
                        ' TrimEnd and TrimStart remove every repeated dot at each end, so
                        ' ".VALUE." and "..VALUE.." both become "VALUE"; dots inside the text
                        ' stay.
                        text = text.TrimEnd(trimChar)
                        text = text.TrimStart(trimChar)
                        value = text
                    End If
                End If

            Case IfcEngine.sdaiINTEGER
                IfcEngine.sdaiGetADBValue(instance, IfcEngine.sdaiINTEGER, longValue)
                ' Integers stay Long here; FillRowCells checks later whether they fit Int32.
                value = longValue

            Case sdaiLOGICAL
                ' Logical values are read as Unicode text and mapped with the same three outcomes
                ' as the logical enumeration path, unknown text falling to Unknown.
                IfcEngine.sdaiGetADBValue(instance, sdaiUNICODE, longValue)
                text = IfcEngineInterop.PointerToUnicodeString(longValue)

                Select Case text
                    Case StringLookup.GetString(9716), StringLookup.GetString(9722)
                        value = LogicalType.[True]
                    Case StringLookup.GetString(9732), StringLookup.GetString(9738)
                        value = LogicalType.[False]
                    Case StringLookup.GetString(9748), StringLookup.GetString(9754)
                        value = LogicalType.Unknown
                    Case Else
                        value = LogicalType.Unknown
                End Select

            Case IfcEngine.sdaiREAL
                ' Reals come back as Double and are returned unchanged.
                IfcEngine.sdaiGetADBValue(instance, IfcEngine.sdaiREAL, realValue)
                value = realValue

            Case sdaiSTRING
                ' Plain strings and Unicode strings use different readers; whitespace-only text
                ' leaves value unset, otherwise the text is returned trimmed.
                text = IfcEngineInterop.ReadAdbString(instance, unicode)
                If Not String.IsNullOrWhiteSpace(text) Then
                    value = text.Trim()
                End If

            Case sdaiUNICODE
                text = IfcEngineInterop.ReadAdbTextValue(instance, unicode)
                If Not String.IsNullOrWhiteSpace(text) Then
                    value = text.Trim()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Walks the member aggregate of a set instance, turns members of one class into StringRecords
    ''' via ProcessAttributeColumn and appends them to records, and recurses into nested sets; it
    ''' exits at once when the set has no such aggregate attribute.
    ''' </summary>
    Private Shared Sub CollectIdentities(instance As Long, parentInstance As Long, targetRow As Row, setName As String,
                                         byType As Boolean, unicode As Boolean,
                                         ByRef records As List(Of StringRecord),
                                         ByRef cells As Dictionary(Of InstanceKey, ColumnCell),
                                         ByRef pendingCells As Dictionary(Of InstanceKey, ColumnCell),
                                         ByRef columnIndexes As Dictionary(Of String, Integer),
                                         ByRef identityCache As Dictionary(Of String, SemanticIdentity)
                                         )

        Dim aggregate As Long = 0
        Dim classInfo As Long = 0
        Dim className As String = String.Empty

        If IfcEngine.sdaiGetAttrBN(instance, StringLookup.GetString(9764), IfcEngine.sdaiAGGR, aggregate) = 0 Then Exit Sub

        Dim memberCount As Long = 0
        memberCount = IfcEngine.sdaiGetMemberCount(aggregate)

        ' loop through the members in the aggregate
        For index As Long = 0 To memberCount - 1

            Dim element As Long = 0
            Dim record As StringRecord = Nothing

            ' Each member is fetched as an instance handle; a handle of 0 means no instance and
            ' the member is skipped.
            IfcEngine.engiGetAggrElement(aggregate, index, IfcEngine.sdaiINSTANCE, element)

            If element <> 0 Then

                ' classInfo and className are reset per member so a failed lookup cannot reuse the
                ' previous member's class name.
                classInfo = 0
                className = String.Empty

                classInfo = IfcEngine.engiGetInstanceClassInfo(element)
                className = IfcEngineInterop.PointerToAnsiString(classInfo)

                If className.Equals(StringLookup.GetString(9794), StringComparison.OrdinalIgnoreCase) Then

                    ' ProcessAttributeColumn fills record through its ByRef parameter, and record
                    ' starts as Nothing for each member.
                    ProcessAttributeColumn(element, targetRow, setName, byType, unicode, record, columnIndexes, identityCache)

                    ' Only records with a non-empty name that the list does not already contain
                    ' are added, so the same record reached twice, for example through a nested
                    ' set, is stored once.
                    If Not (String.IsNullOrEmpty(record._name) OrElse records.Contains(record)) Then
                        records.Add(record)
                    End If

                ElseIf className.Equals(StringLookup.GetString(9842), StringComparison.OrdinalIgnoreCase) Then

                    Dim kind As String = String.Empty
                    ' The kind is read from instance, the set being walked, so every member of
                    ' this aggregate sees the same kind value.
                    kind = IfcEngineInterop.GetNamedAttribute(instance, StringLookup.GetString(9882), unicode)

                    ' Nested sets are walked with the same row, set name and shared dictionaries,
                    ' so their members are recorded under the outer set's name; recursion depth
                    ' follows how deeply the sets are nested.
                    If Not String.IsNullOrEmpty(kind) AndAlso (kind.Equals(StringLookup.GetString(9904), StringComparison.OrdinalIgnoreCase) Or kind.Equals(StringLookup.GetString(9918), StringComparison.OrdinalIgnoreCase)) Then
                        ' process the nested set recursively
                        CollectIdentities(element, parentInstance, targetRow, setName, byType, unicode, records, cells, pendingCells, columnIndexes, identityCache)
                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Reads a property's name and its aggregate of values, converts and types each value, gathers
    ''' them into one list per column type, and finally writes the first non-empty list as a cell of
    ''' a column identified from the property; it exits without writing when the aggregate attribute
    ''' is missing.
    ''' </summary>
    Private Shared Sub FillRowCells(instance As Long, parentInstance As Long, targetRow As Row, setName As String,
                                    byType As Boolean, unicode As Boolean,
                                    ByRef records As List(Of StringRecord),
                                    ByRef cells As Dictionary(Of InstanceKey, ColumnCell),
                                    ByRef pendingCells As Dictionary(Of InstanceKey, ColumnCell),
                                    ByRef columnIndexes As Dictionary(Of String, Integer),
                                    ByRef identityCache As Dictionary(Of String, SemanticIdentity)
                                    )

        Dim aggregate As Long = 0
        Dim propertyName As String = String.Empty
        Dim targetColumn As ColumnBase = Nothing
        Dim isQuantity As Boolean = False
        Dim typePath As String = String.Empty
        Dim typeName As String = String.Empty
        Dim valueColumnType As ColumnType
        Dim unit As UnitType

        ' One list per column type is kept because the element type is only known per element;
        ' after the loop only one of these lists is written.
        Dim booleanValues As New BooleanValueList()
        Dim doubleValues As New DoubleValueList()
        Dim integerValues As New IntegerValueList()
        Dim logicalValues As New LogicalValueList()
        Dim measureValues As New MeasureValueList()
        Dim stringValues As New StringValueList()

        propertyName = IfcEngineInterop.GetNamedAttribute(instance, StringLookup.GetString(9934), unicode)

        If IfcEngine.sdaiGetAttrBN(instance, StringLookup.GetString(9946), IfcEngine.sdaiAGGR, aggregate) = 0 Then Exit Sub

        Dim memberCount As Long = 0
        memberCount = IfcEngine.sdaiGetMemberCount(aggregate)

        ' loop through the members in the aggregate
        For index As Long = 0 To memberCount - 1

            Dim element As Long = 0
            ' Elements are fetched as ADB handles so ReadInstanceValue can inspect each one's SDAI
            ' type.
            IfcEngine.engiGetAggrElement(aggregate, index, IfcEngine.sdaiADB, element)

            If element <> 0 Then

                Dim measure As MeasureValue = Nothing
                Dim item As Object = Nothing

                ReadInstanceValue(element, unicode, item)
                ' A Nothing item returns from the whole method, not just this iteration, so no
                ' column or cell is written for the property.
                If item Is Nothing Then Exit Sub

                ' valueColumnType and typeName are reset per element before TryMapValueType fills
                ' them from this element's value and type path.
                valueColumnType = ColumnType.Unknown
                typeName = StringLookup.GetString(9970)

                Dim aggregation As AggregationType = AggregationType.None

                typePath = IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(element, 0))
                ' TryMapValueType sets the column type, type name, aggregation, unit and quantity
                ' flag; when it fails the method returns and nothing is written.
                If Not TryMapValueType(item, typePath, valueColumnType, typeName, aggregation, unit, isQuantity) Then Exit Sub

                If valueColumnType = ColumnType.[Boolean] Then

                    booleanValues.AddItem(DirectCast(item, Boolean))

                ElseIf valueColumnType = ColumnType.Double Then

                    doubleValues.AddItem(DirectCast(item, Double))

                ElseIf valueColumnType = ColumnType.[Integer] Then

                    ' Values outside the Int32 range are reported and skipped; for example 3000000000
                    ' gives a warning and no cell value.
                    If CLng(item) <= 2147483647 AndAlso CLng(item) >= -2147483648 Then
                        integerValues.AddItem(CInt(item))
                    Else
                        Belritro.simplebim.Developer.Core.Application.ReportWarning(
                            String.Format(StringLookup.GetString(9988), item.ToString(), setName, propertyName, targetRow.Table.Name)
                            )
                    End If

                ElseIf valueColumnType = ColumnType.Logical Then

                    logicalValues.AddItem(New LogicalValue(DirectCast(item, LogicalType)))

                ElseIf valueColumnType = ColumnType.MeasureValue Then

                    ' A measure is built from a Double or from a Long widened to Double; any other
                    ' item type leaves measure as Nothing and raises a warning naming the column
                    ' type, set, property and table.
                    If TypeOf item Is Double Then
                        measure = New MeasureValue(DirectCast(item, Double))
                    ElseIf TypeOf item Is Long Then
                        measure = New MeasureValue(CDbl(CLng(item)))
                    End If

                    If measure Is Nothing Then
                        Belritro.simplebim.Developer.Core.Application.ReportWarning(
                            String.Format(StringLookup.GetString(10124), valueColumnType, setName, propertyName, targetRow.Table.Name)
                            )
                    Else
                        ' The list stores the plain Double, so the MeasureValue built above only
                        ' decides whether a value is kept.
                        measureValues.AddItem(CDbl(item))
                    End If

                ElseIf valueColumnType = ColumnType.[String] Then

                    stringValues.AddItem(DirectCast(item, String))

                End If

            End If

        Next

        ' The identity and column use typePath, typeName, valueColumnType, unit and isQuantity as
        ' left by the last element processed in the loop.
        Dim identity As SemanticIdentity = GetOrCreatePropertyIdentity(instance, targetRow.Table, setName, byType, identityCache, isQuantity, propertyName, typePath, typeName)
        ' Columns are always requested with single aggregation, whatever TryMapValueType reported
        ' for the elements.
        targetColumn = GetOrAddColumn(targetRow.Table, valueColumnType, AggregationType.[Single], unit, byType, identity)
        If targetColumn Is Nothing Then Exit Sub

        ' Lists are tried in a fixed order (Boolean, Double, Integer, Logical, Measure, String)
        ' and only the first non-empty one is written; for example two integer elements 4 and 7
        ' give one cell from integerValues holding both.
        If booleanValues.Count > 0 Then
            AddCellValue(targetRow, setName, columnIndexes, valueColumnType, AggregationType.[Single], targetColumn, propertyName, booleanValues)
        ElseIf doubleValues.Count > 0 Then
            AddCellValue(targetRow, setName, columnIndexes, valueColumnType, AggregationType.[Single], targetColumn, propertyName, doubleValues)
        ElseIf integerValues.Count > 0 Then
            AddCellValue(targetRow, setName, columnIndexes, valueColumnType, AggregationType.[Single], targetColumn, propertyName, integerValues)
        ElseIf logicalValues.Count > 0 Then
            AddCellValue(targetRow, setName, columnIndexes, valueColumnType, AggregationType.[Single], targetColumn, propertyName, logicalValues)
        ElseIf measureValues.Count > 0 Then
            AddCellValue(targetRow, setName, columnIndexes, valueColumnType, AggregationType.[Single], targetColumn, propertyName, measureValues)
        ElseIf stringValues.Count > 0 Then
            AddCellValue(targetRow, setName, columnIndexes, valueColumnType, AggregationType.[Single], targetColumn, propertyName, stringValues)
        End If

    End Sub

    ''' <summary>
    ''' Adds one measure value to a row under a flat quantity identity built from the property name
    ''' and a category, filling record with that identity's details and creating the column when the
    ''' table lacks it.
    ''' </summary>
    Private Shared Sub AddMeasureColumn(instance As Long, key As InstanceKey, value As Double, targetTable As Table,
                                        targetRow As Row, propertyName As String, unit As UnitType, byType As Boolean, sourceModel As Model, unicode As Boolean,
                                        ByRef record As StringRecord,
                                        ByRef identityCache As Dictionary(Of String, SemanticIdentity)
                                        )

        Dim identity As SemanticIdentity = Nothing
        Dim identityKey As String = Nothing
        Dim category As String = String.Empty
        Dim sourceName As String

        category = IfcEngineInterop.GetNamedAttribute(instance, StringLookup.GetString(10272), unicode)
        ' An empty category attribute falls back to a fixed default so the identity key is never
        ' built from an empty category.
        If String.IsNullOrEmpty(category) Then category = StringLookup.GetString(10284)

        sourceName = targetTable.Identities.SourceIdentity.Name

        ' One particular source identity name is replaced by another before it is used to build
        ' the identity.
        If sourceName = StringLookup.GetString(10298) Then sourceName = StringLookup.GetString(10340)

        ' Type-level and instance-level quantities get different identity keys, so the same
        ' property name and category can own two separate cache entries and columns.
        If byType Then
            identityKey = Identities.GetFlatQuantityIdentityKeyForType(propertyName, category)
        Else
            identityKey = Identities.GetFlatQuantityIdentityKey(propertyName, category)
        End If

        ' The identity is built only on a cache miss; later calls with the same key reuse it,
        ' including a cached Nothing.
        If Not identityCache.TryGetValue(identityKey, identity) Then

            If byType Then
                identity = Identities.GetFlatQuantityIdentityForType(sourceName, propertyName, category, unit.ToString(), sourceModel.Cube)
            Else
                identity = Identities.GetFlatQuantityIdentity(sourceName, propertyName, category, unit.ToString(), sourceModel.Cube)
            End If

            identityCache.Add(identityKey, identity)

        End If

        If identity IsNot Nothing Then
            ' The record gets the identity key as name, the value's text as type and the unit's
            ' name as path; it is filled only when an identity exists.
            record._name = identityKey
            record._type = value.ToString()
            record._path = unit.ToString()
            record._label = propertyName
            record._category = category
            record._description = StringLookup.GetString(10358)
        End If

        ' The column is looked up by the identity key, so repeated calls for one key add cells to
        ' the same column.
        Dim targetColumn As ColumnBase = targetTable.Columns(identityKey)

        If targetColumn Is Nothing Then
            ' A missing column is created from the identity and unit; if creation also yields
            ' Nothing the row is left without a cell.
            targetColumn = targetTable.Columns.Add(identity, unit)
        End If

        If targetColumn Is Nothing Then Exit Sub

        ' The cell is stored under the column's own key, wrapping the Double in a MeasureValue.
        targetRow.Cells.Add(targetColumn.Key, New MeasureValue(value))

    End Sub

End Class
End Namespace
