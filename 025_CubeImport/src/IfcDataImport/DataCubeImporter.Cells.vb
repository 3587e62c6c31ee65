' Reads one attribute value of one IFC instance through the IFC engine's SDAI calls and stores it
' as a cell in a data-cube row. The path is chosen first by the column's aggregation type (single
' value or list) and then by its column type. Single values become typed cells, and list values
' are copied element by element into value lists. Reference columns go to CollectReference or
' CollectReferenceInto, and list references are also queued in _retryItems for a later pass. The
' method reads and updates shared importer state (_model, _inverseKeys, _attributeAliases,
' _retryItems), so the order of calls across rows affects alias numbering and retry content.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine
Imports Belritro.simplebim.Developer.Core.Progress
Imports CellIndexing
Imports CubeImport

Namespace IfcDataImport
    Partial Friend Class DataCubeImporter
        Implements IWithProgressReporting

        ''' <summary>
        ''' currentLine is the engine's instance handle for the row's source entity, not a file line
        ''' number. The P21 line number is looked up separately when needed. Nothing is returned.
        ''' The only effect is cells added to currentRow, warnings or information sent to the
        ''' application, and entries added to _attributeAliases and _retryItems.
        ''' </summary>
        Private Sub LoadCell(ByVal currentLine As Long, ByVal currentRow As Row, ByVal column As ColumnBase)
            Dim aggr As Long
            Dim valuesCount As Long
            ' This is the handle for the attribute's value. It holds a referenced instance for
            ' single reference columns and an aggregate for list columns. It is reset to 0 before
            ' single reference reads so that a missing value can be detected.
            Dim attrAggrFh As Long
            ' This is the instance handle of the current list element in reference loops. A 0
            ' handle means the element is skipped.
            Dim deltaObject As Long
            Dim enumValuePointer As Long
            Dim enumDelimiter As Char
            Dim enumText As String
            Dim attributeText As String
            Dim lineNumber As Long
            Dim lineDescription As String
            Dim realValue As Double
            Dim measureDouble As Double
            Dim intValue As Long
            Dim booleanPointer As Long
            Dim booleanText As String
            Dim logicalPointer As Long
            Dim logicalText As String

            ' This is the handle returned for Mixed columns. Its runtime type code, not the column
            ' type, decides how the value is read.
            Dim entAttributeADB As Long
            Dim attributeADBType As Long
            Dim adbLongValue As Long
            Dim adbDoubleValue As Double
            Dim adbBooleanPointer As Long
            Dim adbBooleanText As String
            Dim adbLogicalText As String
            Dim adbEnumText As String
            Dim delimiter As Char

            Dim sourceTable As Table
            Dim stringValues As StringValueList
            Dim integerValues As IntegerValueList
            Dim doubleValues As DoubleValueList
            Dim measureValues As MeasureValueList
            ' This is built once per list reference cell. Every collected reference from the list
            ' is written under this same row, column and table key, which can then be queued for
            ' retry.
            Dim referenceIndex As CellKeyIndex

            'Setting up variables
            attrAggrFh = 0
            deltaObject = 0

            ' The column filter applies only when geometry is being included. Otherwise every
            ' column passes this step.
            If _includeGeometry AndAlso Not ShouldIncludeColumn(currentRow.Table, column) Then Exit Sub

            ' Columns carrying certain fixed identities or source keys are never loaded. They
            ' leave the row without a cell, and the method ends before any engine call is made.
            If column.Identities.Contains("") Then Exit Sub
            If column.Identities.SourceIdentity.SourceKey = Identities.GetAttributeIdentityKey("", "") Then Exit Sub
            If column.Identities.SourceIdentity.SourceKey = Identities.GetAttributeIdentityKey("", "") Then Exit Sub
            If column.Identities.SourceIdentity.SourceKey = Identities.GetAttributeIdentityKey("", "") Then Exit Sub
            If column.Identities.SourceIdentity.SourceKey = Identities.GetAttributeIdentityKey("", "") Then Exit Sub

            ' For rows whose table carries a particular entity identity, the column definition is
            ' swapped for the matching one in another model table. All later reads use that
            ' column's Name, type and Key.
            If currentRow.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) Then
                sourceTable = _model.Tables(Identities.GetEntityIdentityKey(""))
                If currentRow.Table.Identities.Contains(Identities.GetEntityIdentityKey("")) Then
                    ' The lookup is by the original column's SourceIdentity key. The row then
                    ' receives the cell under the substituted column's Key, not the one passed in.
                    column = sourceTable.Columns(column.SourceIdentity.Key)
                End If
            End If

            ' Aggregation types or column types with no matching Case fall through and add
            ' nothing.
            Select Case column.AggregationType
                Case AggregationType.[Single]
                    Select Case column.ColumnType
                        Case ColumnType.Boolean
                            ' The boolean is read as Unicode text, not as a native boolean. The
                            ' resulting pointer is then turned into a .NET string for comparison.
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiUNICODE, booleanPointer)
                            booleanText = ClassificationWriter.UnicodePointerToString(booleanPointer)

                            ' A cell already present for this key is kept. Text matching neither
                            ' recognised value also adds no cell.
                            If currentRow.Cells.Contains(column.Key) = False Then
                                If booleanText = "" Then
                                    Call currentRow.Cells.Add(column.Key, False)
                                ElseIf booleanText = "" Then
                                    Call currentRow.Cells.Add(column.Key, True)
                                End If
                            End If

                        Case ColumnType.Double
                            realValue = 0
                            ' realValue is zeroed before the call, so if the engine writes nothing
                            ' the cell receives 0.
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiREAL, realValue)

                            Call currentRow.Cells.Add(column.Key, realValue)

                        Case ColumnType.Integer
                            intValue = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiINTEGER, intValue)

                            ' As with booleans, an existing cell is not overwritten. CInt raises
                            ' an OverflowException if the engine returns a value outside the Int32
                            ' range.
                            If currentRow.Cells.Contains(column.Key) = False Then
                                Call currentRow.Cells.Add(column.Key, CInt(intValue))
                            End If

                        Case ColumnType.Logical
                            logicalPointer = 0
                            ' Logical values are read as text so that the three-state result
                            ' (true, false, unknown) can be told apart.
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiUNICODE, logicalPointer)
                            logicalText = ClassificationWriter.UnicodePointerToString(logicalPointer)

                            Select Case logicalText
                                Case ""
                                    If currentRow.Cells.Contains(column.Key) = False Then
                                        Call currentRow.Cells.Add(column.Key, LogicalType.[True])
                                    End If
                                Case ""
                                    If currentRow.Cells.Contains(column.Key) = False Then
                                        Call currentRow.Cells.Add(column.Key, LogicalType.[False])
                                    End If
                                Case ""
                                    Call currentRow.Cells.Add(column.Key, LogicalType.Unknown)
                                Case Else
                                    ' Unrecognised logical text is not dropped: it is reported as
                                    ' a warning and the cell is marked Failed.
                                    Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format("", logicalText, column.Name, column.Table.Name))
                                    Call currentRow.Cells.Add(column.Key, CellStatus.Failed)
                            End Select

                        Case ColumnType.String
                            ' String columns whose source key is listed in _inverseKeys are
                            ' treated as enumeration values. Everything else is read as named
                            ' attribute text.
                            If _inverseKeys.ContainsKey(column.Identities.SourceIdentity.SourceKey) Then
                                enumDelimiter = "."c
                                Call sdaiGetAttrBN(currentLine, column.Name, sdaiUNICODE, enumValuePointer)

                                enumText = ClassificationWriter.UnicodePointerToString(enumValuePointer)
                                If enumText IsNot Nothing Then
                                    ' STEP enumeration values are written between dots. Trimming
                                    ' both ends turns ".ELEMENT." into "ELEMENT". Every leading
                                    ' and trailing dot is removed.
                                    enumText = enumText.TrimEnd(enumDelimiter)
                                    enumText = enumText.TrimStart(enumDelimiter)
                                    Call currentRow.Cells.Add(column.Key, enumText)
                                End If
                            Else
                                lineDescription = String.Empty
                                ' IncludeDerived is passed on so the reader can decide how derived
                                ' attribute values are returned.
                                attributeText = ClassificationWriter.ReadNamedAttribute(currentLine, column.Name, IncludeDerived)

                                ' Only values of the column carrying the semantic identity are
                                ' checked against _attributeAliases, which is shared across all
                                ' rows loaded by this importer.
                                If column.Identities.Contains(_semanticIdentity.Key) Then
                                    If _attributeAliases.ContainsKey(attributeText) Then
                                        ' The P21 line number and the upper-cased table name go
                                        ' into the information message, so the renamed duplicate
                                        ' can be traced back to its source instance.
                                        lineNumber = internalGetP21Line(currentLine)
                                        ' When the text is already registered, MakeUniqueKey
                                        ' derives a new key from it using the existing entries.
                                        ' The renamed text is what gets stored in the cell and
                                        ' registered.
                                        attributeText = MakeUniqueKey(attributeText, _attributeAliases)
                                        lineDescription = String.Format("", lineNumber, currentRow.Table.Name.ToUpper())
                                        Belritro.simplebim.Developer.Core.Application.ReportInformation(String.Format("", lineDescription, attributeText))
                                    End If
                                    ' Registration happens for every value in the semantic column,
                                    ' including first occurrences. Otherwise a later duplicate
                                    ' would not be detected.
                                    _attributeAliases.Add(attributeText, "")
                                End If

                                ' A Nothing result adds no cell, but the text has already been
                                ' registered as an alias above.
                                If attributeText IsNot Nothing Then
                                    Call currentRow.Cells.Add(column.Key, attributeText)
                                End If
                            End If

                        Case ColumnType.Reference
                            attrAggrFh = 0
                            ' The single reference is read as an instance handle. True marks the
                            ' forward direction for CollectReference, and the ReferencedBy case
                            ' passes False.
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiINSTANCE, attrAggrFh)

                            ' A handle of 0 means there is no referenced instance, so no cell is
                            ' collected. The last argument is True here and False for
                            ' ReferencedBy.
                            If attrAggrFh <> 0 Then
                                Call CollectReference(currentRow, attrAggrFh, column, True)
                            End If

                        Case ColumnType.ReferencedBy
                            attrAggrFh = 0
                            ' An inverse relation that holds a single instance uses the same read
                            ' as a forward reference. Only the direction flag passed on differs.
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiINSTANCE, attrAggrFh)

                            If attrAggrFh <> 0 Then
                                Call CollectReference(currentRow, attrAggrFh, column, False)
                            End If

                        Case ColumnType.Double
                            measureDouble = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiREAL, measureDouble)

                            Call currentRow.Cells.Add(column.Key, New MeasureValue(measureDouble))

                        Case ColumnType.Mixed
                            'Setting up variables
                            entAttributeADB = 0
                            adbLongValue = 0
                            adbDoubleValue = 0
                            ' Mixed columns hold values whose actual type is known only at
                            ' runtime. The engine returns a handle that is inspected below.
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiADB, entAttributeADB)

                            If entAttributeADB <> 0 Then
                                ' The type code returned here picks the read below. The column's
                                ' own type is not consulted again.
                                attributeADBType = sdaiGetADBType(entAttributeADB)

                                ' Type codes outside 0..sdaiUNICODE end the method without a
                                ' cell. Codes in range that have no Case below also add nothing.
                                If attributeADBType > sdaiUNICODE OrElse attributeADBType < 0 Then Exit Sub

                                Select Case attributeADBType
                                    ' Integer values are widened to Double before storage. Each
                                    ' Mixed cell also records the type path read from the handle
                                    ' at index 0.
                                    Case sdaiINTEGER
                                        Call sdaiGetADBValue(entAttributeADB, sdaiINTEGER, adbLongValue)
                                        Call currentRow.Cells.Add(column.Key, CDbl(adbLongValue),
                                                                  ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))

                                    Case sdaiLOGICAL
                                        ' As in the single-value logical case, the value is
                                        ' fetched as Unicode text and then matched against the
                                        ' three recognised states.
                                        Call sdaiGetADBValue(entAttributeADB, sdaiUNICODE, adbLongValue)
                                        adbLogicalText = ClassificationWriter.UnicodePointerToString(adbLongValue)

                                        Select Case adbLogicalText
                                            Case ""
                                                If currentRow.Cells.Contains(column.Key) = False Then
                                                    Call currentRow.Cells.Add(column.Key, LogicalType.[True],
                                                                              ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                                End If
                                            Case ""
                                                If currentRow.Cells.Contains(column.Key) = False Then
                                                    Call currentRow.Cells.Add(column.Key, LogicalType.[False],
                                                                              ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                                End If
                                            Case ""
                                                If currentRow.Cells.Contains(column.Key) = False Then
                                                    Call currentRow.Cells.Add(column.Key, LogicalType.Unknown,
                                                                              ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                                End If
                                            Case Else
                                                ' This is the same handling as the single-value
                                                ' logical path: a warning plus a Failed cell.
                                                Belritro.simplebim.Developer.Core.Application.ReportWarning(String.Format("", adbLogicalText, column.Name, column.Table.Name))
                                                Call currentRow.Cells.Add(column.Key, CellStatus.Failed)
                                        End Select

                                    Case sdaiBOOLEAN
                                        ' The boolean is read as text. Only the two recognised
                                        ' texts add a cell, and an existing cell is left
                                        ' untouched.
                                        Call sdaiGetADBValue(entAttributeADB, sdaiUNICODE, adbBooleanPointer)
                                        adbBooleanText = ClassificationWriter.UnicodePointerToString(adbBooleanPointer)

                                        If currentRow.Cells.Contains(column.Key) = False Then
                                            If adbBooleanText = "" Then
                                                Call currentRow.Cells.Add(column.Key, False,
                                                                          ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                            ElseIf adbBooleanText = "" Then
                                                Call currentRow.Cells.Add(column.Key, True,
                                                                          ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                            End If
                                        End If

                                    Case sdaiENUM
                                        adbEnumText = String.Empty
                                        delimiter = "."c

                                        ' The enumeration is read with sdaiENUM and converted with
                                        ' the ANSI reader, unlike the single-value enum path,
                                        ' which uses Unicode.
                                        Call sdaiGetADBValue(entAttributeADB, sdaiENUM, adbLongValue)
                                        adbEnumText = ClassificationWriter.AnsiPointerToString(adbLongValue)

                                        If adbEnumText IsNot Nothing Then
                                            adbEnumText = adbEnumText.TrimEnd(delimiter)
                                            adbEnumText = adbEnumText.TrimStart(delimiter)
                                            Call currentRow.Cells.Add(column.Key, adbEnumText,
                                                                      ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                        End If

                                    Case sdaiREAL
                                        Call sdaiGetADBValue(entAttributeADB, sdaiREAL, adbDoubleValue)
                                        Call currentRow.Cells.Add(column.Key, adbDoubleValue,
                                                                  ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))

                                    Case sdaiSTRING
                                        ' STRING and UNICODE values are both stored as text. They
                                        ' differ only in which reader turns the handle into a
                                        ' string.
                                        Call currentRow.Cells.Add(column.Key, ClassificationWriter.ReadAdbText(entAttributeADB, IncludeDerived),
                                                                  ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))

                                    Case sdaiUNICODE
                                        Call currentRow.Cells.Add(column.Key, ClassificationWriter.ReadAdbValueText(entAttributeADB, IncludeDerived),
                                                                  ClassificationWriter.ReadAnsiPointer(sdaiGetADBTypePath(entAttributeADB, 0)))
                                End Select
                            End If
                    End Select

                ' Every list branch reads the attribute as an aggregate handle, takes its member
                ' count and walks indices 0 to count-1. A count of 3, for example, reads elements
                ' 0, 1 and 2.
                Case AggregationType.List
                    Select Case column.ColumnType
                        Case ColumnType.Double
                            'Setting up variables
                            aggr = 0
                            valuesCount = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiAGGR, attrAggrFh)

                            ' The count sizes the value list up front. CInt raises an
                            ' OverflowException for counts beyond the Int32 range.
                            valuesCount = sdaiGetMemberCount(attrAggrFh)

                            doubleValues = New DoubleValueList(CInt(valuesCount))

                            While aggr < valuesCount
                                Dim tmpDouble As Double = 0

                                ' tmpDouble is re-declared and zeroed on each pass, so a failed
                                ' element read stores 0 rather than the previous element's value.
                                Call engiGetAggrElement(attrAggrFh, aggr, sdaiREAL, tmpDouble)

                                doubleValues.AddItem(tmpDouble)

                                aggr += 1
                            End While

                            Call currentRow.Cells.Add(column.Key, doubleValues)

                        Case ColumnType.Integer
                            'Setting up variables
                            aggr = 0
                            valuesCount = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiAGGR, attrAggrFh)

                            valuesCount = sdaiGetMemberCount(attrAggrFh)

                            integerValues = New IntegerValueList(CInt(valuesCount))

                            While aggr < valuesCount
                                Dim tmpInteger As Long = 0

                                Call engiGetAggrElement(attrAggrFh, aggr, sdaiINTEGER, tmpInteger)

                                ' Each engine value is read as Long and narrowed with CInt.
                                ' Out-of-range elements raise an OverflowException.
                                integerValues.AddItem(CInt(tmpInteger))

                                aggr += 1
                            End While

                            Call currentRow.Cells.Add(column.Key, integerValues)

                        Case ColumnType.Reference
                            ' The key ties the collected references to this row, column and table.
                            ' All members of the list are gathered under one index.
                            referenceIndex = New CellKeyIndex(column.Key, currentRow.Key, currentRow.Table.Key)

                            'Setting up variables
                            aggr = 0
                            valuesCount = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiAGGR, attrAggrFh)

                            valuesCount = sdaiGetMemberCount(attrAggrFh)

                            While aggr < valuesCount
                                ' deltaObject is not reset inside the loop. A failed element read
                                ' could therefore leave the previous handle in place.
                                Call engiGetAggrElement(attrAggrFh, aggr, sdaiINSTANCE, deltaObject)

                                If deltaObject <> 0 Then
                                    ' References are gathered through the shared index rather than
                                    ' added one by one. True marks the forward direction, as in
                                    ' the single reference case.
                                    Call CollectReferenceInto(currentRow, deltaObject, column, referenceIndex, True)
                                End If

                                aggr += 1
                            End While

                            ' Only lists that reported at least one member are queued for the
                            ' retry pass. This happens even if every member handle was 0.
                            If valuesCount > 0 Then _retryItems.Add(referenceIndex)

                        Case ColumnType.ReferencedBy
                            'Setting up variables
                            aggr = 0
                            valuesCount = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiAGGR, attrAggrFh)

                            valuesCount = sdaiGetMemberCount(attrAggrFh)

                            ' Inverse lists collect each member through CollectReference with
                            ' False. No index is built and nothing is queued for retry.
                            While aggr < valuesCount
                                Call engiGetAggrElement(attrAggrFh, aggr, sdaiINSTANCE, deltaObject)

                                If deltaObject <> 0 Then
                                    Call CollectReference(currentRow, deltaObject, column, False)
                                End If

                                aggr += 1
                            End While

                        Case ColumnType.Double
                            'Setting up variables
                            aggr = 0
                            valuesCount = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiAGGR, attrAggrFh)

                            valuesCount = sdaiGetMemberCount(attrAggrFh)

                            measureValues = New MeasureValueList(CInt(valuesCount))

                            While aggr < valuesCount
                                Dim tmpMeasure As Double = 0

                                Call engiGetAggrElement(attrAggrFh, aggr, sdaiREAL, tmpMeasure)

                                measureValues.AddItem(tmpMeasure)

                                aggr += 1
                            End While

                            Call currentRow.Cells.Add(column.Key, measureValues)

                        Case ColumnType.String
                            'Setting up variables
                            aggr = 0
                            valuesCount = 0
                            Call sdaiGetAttrBN(currentLine, column.Name, sdaiAGGR, attrAggrFh)

                            valuesCount = sdaiGetMemberCount(attrAggrFh)

                            stringValues = New StringValueList(CInt(valuesCount))

                            While aggr < valuesCount
                                Dim tmpInstance As Long = 0

                                ' Each element is fetched as a Unicode pointer. PointerToText then
                                ' converts it, with IncludeDerived passed on.
                                Call engiGetAggrElement(attrAggrFh, aggr, sdaiUNICODE, tmpInstance)

                                stringValues.AddItem(ClassificationWriter.PointerToText(tmpInstance, IncludeDerived))

                                aggr += 1
                            End While

                            ' The list cell is added even when the aggregate has no members, in
                            ' which case it holds an empty StringValueList.
                            Call currentRow.Cells.Add(column.Key, stringValues)
                    End Select
            End Select

        End Sub

    End Class
End Namespace
