' Reads attribute values from IFC entity instances through SDAI calls to the IFC engine and stores
' them as typed cells in a data-cube row, keyed by the target column. PopulateCellFromValue
' handles one value fetched as an ADB handle. It branches on the ADB's type to store a boolean, a
' logical, enumeration text, an integer, a real or a string, together with the ADB type path. The
' four list methods fetch an aggregate attribute and copy its members into a string, double,
' integer or measure value list. Each method first asks the engine for the attribute by class
' index and gives up when that call returns zero. String reads decode with the encoding supplied
' by _options.
Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports IfcInterop

Namespace IfcCubeImport

    Partial Friend Class CubeImporter
        Implements IWithProgressReporting

#Region "setting columns from simple entity attributes"


        ''' <summary>
        ''' Sets cell values on current record determined from value on the given IFC simple entity instance.
        ''' </summary>
        Private Sub PopulateCellFromValue(col As ColumnBase, row As Row, aInstance As Long,
                           ByVal classIndex As Long)

            ' Receives the ADB handle for the attribute; it stays zero when the engine supplies
            ' nothing.
            Dim H4 As Long = 0
            Dim aValue As Long = 0
            Dim measure As Double = 0
            Dim descrPath, typePath As String
            Dim bT As Long
            Dim bValue As Long

            ' Type path that sends an enumeration ADB down the logical-value route below; it is
            ' compared without regard to case.
            Const cDBirr = "DB ATTR WITH GIVEN INDEX IRREGULAR"

            ' A zero return or a zero handle means there is no value to read, so the method
            ' returns without adding any cell, not even an Empty status.
            If IfcEngine.sdaiGetAttr(aInstance, classIndex, IfcEngine.sdaiADB, H4) = 0 OrElse H4 = 0 Then
                Exit Sub
            End If

            ' Only the ADB types listed here produce a cell; any other type leaves the row
            ' unchanged.
            Select Case IfcEngine.sdaiGetADBType(H4)

                Case IfcEngine.sdaiBOOLEAN 'boolean

                    ' The boolean is read as Unicode text and compared with the enumeration
                    ' constants. Text that matches neither constant adds nothing. The Contains
                    ' check keeps any cell already stored for this column.
                    Call IfcEngine.sdaiGetADBValue(H4, sdaiUNICODE, bT)
                    Dim anEnumeration As String = IfcEngineInterop.PointerToUnicodeString(bT)
                    If Not row.Cells.Contains(col.Key) Then
                        If (anEnumeration = cENUM_BFALSE) Then
                            ' The ADB type path is stored with the value as the cell's third
                            ' argument.
                            row.Cells.Add(col.Key, False, IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                        ElseIf (anEnumeration = cENUM_BTRUE) Then
                            row.Cells.Add(col.Key, True, IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                        End If
                    End If

                ' Enumerations take one of three routes by type path. The irregular path maps text
                ' to the three-valued LogicalType. An empty path maps text to a plain Boolean. Any
                ' other path keeps the trimmed enumeration text.
                Case IfcEngine.sdaiENUM 'enumeration
                    typePath = String.Empty
                    ' The type path is read once here and reused for every cell this branch adds.
                    typePath = IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0))

                    If typePath.Equals(cDBirr, StringComparison.OrdinalIgnoreCase) Then
                        ' The text is compared with the same true, false and undefined constants
                        ' that the logical case uses.
                        Call IfcEngine.sdaiGetADBValue(H4, sdaiUNICODE, aValue)
                        Dim logicalValue As String = IfcEngineInterop.PointerToUnicodeString(aValue)
                        Select Case logicalValue
                            Case cENUM_BTRUE
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.[True], typePath)
                                End If
                            Case cENUM_BFALSE
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.[False], typePath)
                                End If
                            Case cENUM_BUNDEFINED
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.UnDefined, typePath)
                                End If
                            Case ""
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.[True], typePath)
                                End If
                            Case ""
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.[False], typePath)
                                End If
                            Case ""
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.UnDefined, typePath)
                                End If
                            ' Unrecognised text raises a warning and marks the cell Empty, so the
                            ' column records that a value was present but not understood.
                            Case Else
                                Application.ReportWarning(String.Format("", logicalValue, col.Name, col.Table.Name))
                                row.Cells.Add(col.Key, CellStatus.Empty)
                        End Select
                    ElseIf typePath.Equals("", StringComparison.OrdinalIgnoreCase) Then
                        ' With an empty type path, matching text becomes a Boolean rather than a
                        ' LogicalType, and text that matches no branch adds no cell.
                        Call IfcEngine.sdaiGetADBValue(H4, sdaiUNICODE, bValue)
                        Dim booleanValue As String = IfcEngineInterop.PointerToUnicodeString(bValue)
                        If Not row.Cells.Contains(col.Key) Then
                            If booleanValue = cENUM_BFALSE Then
                                row.Cells.Add(col.Key, False, typePath)
                            ElseIf booleanValue = "" Then
                                row.Cells.Add(col.Key, False, typePath)
                            ElseIf booleanValue = cENUM_BTRUE Then
                                row.Cells.Add(col.Key, True, typePath)
                            ElseIf booleanValue = "" Then
                                row.Cells.Add(col.Key, True, typePath)
                            End If
                        End If
                    Else
                        Dim enumValue As String = String.Empty
                        ' The enumeration is read as ANSI text. Null or empty text adds nothing.
                        Call IfcEngine.sdaiGetADBValue(H4, IfcEngine.sdaiENUM, aValue)
                        enumValue = IfcEngineInterop.PointerToAnsiString(aValue)
                        If Not String.IsNullOrEmpty(enumValue) Then
                            ' Surrounding whitespace is removed before storing, so " ELEMENT " is
                            ' stored as "ELEMENT".
                            enumValue = enumValue.TrimEnd()
                            enumValue = enumValue.TrimStart()
                            row.Cells.Add(col.Key, enumValue, IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                        End If
                    End If

                Case IfcEngine.sdaiINTEGER 'integer
                    Call IfcEngine.sdaiGetADBValue(H4, IfcEngine.sdaiINTEGER, aValue)
                    ' CInt narrows the Long read from the engine. A value outside the Int32 range
                    ' throws OverflowException instead of being stored.
                    row.Cells.Add(col.Key, CInt(aValue), IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))

                ' Logicals are read as Unicode text and mapped onto LogicalType True, False or
                ' UnDefined. Null or empty text adds no cell, and unmatched text is warned about
                ' and marked Empty.
                Case 8 'logical
                    Call IfcEngine.sdaiGetADBValue(H4, sdaiUNICODE, aValue)
                    Dim logicalValue As String = IfcEngineInterop.PointerToUnicodeString(aValue)
                    If Not String.IsNullOrEmpty(logicalValue) Then
                        Select Case logicalValue
                            Case cENUM_BTRUE
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.[True], IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                                End If
                            Case cENUM_BFALSE
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.[False], IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                                End If
                            Case cENUM_BUNDEFINED
                                If Not row.Cells.Contains(col.Key) Then
                                    row.Cells.Add(col.Key, LogicalType.UnDefined, IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                                End If
                            Case Else
                                Application.ReportWarning(String.Format("", logicalValue, col.Name, col.Table.Name))
                                row.Cells.Add(col.Key, CellStatus.Empty)
                        End Select
                    End If

                Case IfcEngine.sdaiREAL 'real
                    ' Reals are read straight into a Double and stored without any range check.
                    Call IfcEngine.sdaiGetADBValue(H4, IfcEngine.sdaiREAL, measure)
                    row.Cells.Add(col.Key, measure, IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))

                Case IfcEngine.sdaiSTRING 'string
                    descrPath = String.Empty
                    ' Strings are decoded with the configured encoding. A null, empty or
                    ' whitespace-only result adds no cell; anything else is stored trimmed.
                    descrPath = IfcEngineInterop.ReadAdbString(H4, _options.GetEncoding())
                    If Not String.IsNullOrWhiteSpace(descrPath) Then
                        row.Cells.Add(col.Key, descrPath.Trim(), IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                    End If

                Case sdaiUNICODE
                    Dim anEnumeration = String.Empty
                    ' Unicode ADBs follow the same rules as strings but are read through
                    ' ReadAdbTextValue.
                    anEnumeration = IfcEngineInterop.ReadAdbTextValue(H4, _options.GetEncoding())
                    If Not String.IsNullOrWhiteSpace(anEnumeration) Then
                        row.Cells.Add(col.Key, anEnumeration.Trim(), IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(H4, 0)))
                    End If

            End Select

        End Sub


        ''' <summary>
        ''' Sets cell values on current record determined from values on the given list of IFC simple entity instances.
        ''' </summary>
        Private Sub PopulateStringListCell(col As ColumnBase, row As Row,
                                    anAggrInstance As Long, classIndex As Long)

            ' When the aggregate attribute cannot be fetched, this method adds no cell at all,
            ' whereas the numeric list methods below record an Empty status.
            Dim list As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.StringValueList
            Dim aggregateListCount As Long
            Dim aggregateItemIndex As Integer

            Dim aggregateListInstance As Long
            Dim instance As Long

            Dim stringRepresentation As String

            If IfcEngine.sdaiGetAttr(anAggrInstance, classIndex, IfcEngine.sdaiAGGR, aggregateListInstance) = 0 Then
                Exit Sub
            End If

            ' The member count sets the list's initial size and bounds the loop. CInt throws if
            ' the count exceeds the Int32 range.
            aggregateListCount = IfcEngine.sdaiGetMemberCount(aggregateListInstance)
            list = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.StringValueList(CInt(aggregateListCount))

            Do While (aggregateItemIndex < aggregateListCount)

                ' Both values are reset for each member so that nothing from the previous
                ' iteration is carried into this read.
                instance = Nothing
                stringRepresentation = String.Empty

                Call IfcEngine.engiGetAggrElement(aggregateListInstance, aggregateItemIndex, sdaiUNICODE, instance)
                ' Each member is fetched as a Unicode pointer and decoded with the configured
                ' encoding. Empty strings are skipped, so three members with one empty give a list
                ' of two items.
                stringRepresentation = IfcEngineInterop.ReadStringValue(instance, _options.GetEncoding())

                If (Not String.IsNullOrEmpty(stringRepresentation)) Then
                    list.AddItem(stringRepresentation)
                End If
                aggregateItemIndex += 1
            Loop

            ' An empty list adds no cell, so an aggregate whose members are all empty looks the
            ' same as a missing attribute.
            If (list.Count > 0) Then
                row.Cells.Add(col.Key, list)
            End If

        End Sub

        ''' <summary>
        ''' Sets cell values on current record determined from values on the given list of IFC simple entity instances.
        ''' </summary>
        Private Sub PopulateDoubleListCell(col As ColumnBase, row As Row,
                                  anAggrInstance As Long, classIndex As Long)
            Dim list As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.DoubleValueList
            Dim aggregateListCount As Long
            Dim aggregateItemIndex As Integer

            Dim aggregateListInstance As Long

            ' An aggregate that cannot be fetched is recorded as an Empty status, so the column
            ' shows the attribute was examined.
            If IfcEngine.sdaiGetAttr(anAggrInstance, classIndex, IfcEngine.sdaiAGGR, aggregateListInstance) = 0 Then
                row.Cells.Add(col.Key, CellStatus.Empty)
                Exit Sub
            End If

            aggregateListCount = IfcEngine.sdaiGetMemberCount(aggregateListInstance)
            list = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.DoubleValueList(CInt(aggregateListCount))

            Do While (aggregateItemIndex < aggregateListCount)

                ' Starts at zero for each member. Every member is appended, so the list's length
                ' always equals the member count.
                Dim doubleVal As Double = 0
                IfcEngine.engiGetAggrElement(aggregateListInstance, aggregateItemIndex, IfcEngine.sdaiREAL, doubleVal)
                list.AddItem(doubleVal)
                aggregateItemIndex += 1

            Loop

            ' The list is added even when the aggregate has no members, which yields an empty
            ' DoubleValueList cell.
            row.Cells.Add(col.Key, list)

        End Sub

        ''' <summary>
        ''' Sets cell values on current record determined from values on the given list of IFC simple entity instances.
        ''' </summary>
        Private Sub PopulateIntegerListCell(col As ColumnBase, row As Row,
                              anAggrInstance As Long, classIndex As Long)
            Dim list As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.IntegerValueList
            Dim aggregateListCount As Long
            Dim aggregateItemIndex As Integer

            Dim aggregateListInstance As Long

            ' Same failure handling as the double list: the cell is marked Empty and the method
            ' returns.
            If IfcEngine.sdaiGetAttr(anAggrInstance, classIndex, IfcEngine.sdaiAGGR, aggregateListInstance) = 0 Then
                row.Cells.Add(col.Key, CellStatus.Empty)
                Exit Sub
            End If

            aggregateListCount = IfcEngine.sdaiGetMemberCount(aggregateListInstance)
            list = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.IntegerValueList(CInt(aggregateListCount))

            Do While (aggregateItemIndex < aggregateListCount)
                Dim aLong As Long = 0
                ' Each member is read as a Long and narrowed with CInt on the next line. A member
                ' outside the Int32 range throws OverflowException.
                IfcEngine.engiGetAggrElement(aggregateListInstance, aggregateItemIndex, IfcEngine.sdaiINTEGER, aLong)

                list.AddItem(CInt(aLong))
                aggregateItemIndex += 1
            Loop
            ' As with the double list, an aggregate with no members still stores an empty list.
            row.Cells.Add(col.Key, list)

        End Sub

        ''' <summary>
        ''' Sets cell values on current record determined from value on the given IFC simple list of measures instance.
        ''' </summary>
        Private Sub PopulateMeasureListCell(col As ColumnBase, row As Row, ByVal anAggrInstance As Long,
                         ByVal classIndex As Long)

            Dim list As Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.MeasureValueList
            Dim aggregateListCount As Long
            Dim aggregateItemIndex As Integer

            Dim aggregateListInstance As Long

            ' An aggregate that cannot be fetched is marked Empty rather than omitted.
            If IfcEngine.sdaiGetAttr(anAggrInstance, classIndex, IfcEngine.sdaiAGGR, aggregateListInstance) = 0 Then

                row.Cells.Add(col.Key, CellStatus.Empty)
                Exit Sub
            End If

            aggregateListCount = IfcEngine.sdaiGetMemberCount(aggregateListInstance)
            list = New Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues.MeasureValueList(CInt(aggregateListCount))

            Do While (aggregateItemIndex < aggregateListCount)
                Dim aDouble As Double = 0
                ' Members are read as reals in index order, starting from zero for each member,
                ' and all of them are appended.
                IfcEngine.engiGetAggrElement(aggregateListInstance, aggregateItemIndex, IfcEngine.sdaiREAL, aDouble)
                list.AddItem(aDouble)
                aggregateItemIndex += 1
            Loop

            ' The measure list is stored even when it has no items, unlike the string list.
            row.Cells.Add(col.Key, list)
        End Sub

#End Region

    End Class

End Namespace
