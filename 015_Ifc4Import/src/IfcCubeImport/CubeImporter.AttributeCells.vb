' Turns IFC engine instances into rows of the data cube and fills their cells with typed attribute
' values read through the engine's sdai calls. AddInstanceRow creates the row and reads a fixed
' set of named attributes into the columns held in this class's fields, passing list attributes to
' AddReferenceListCells. The per-type helpers each read one attribute by handle and add a cell
' only when the engine reports a value, so a missing attribute leaves its cell unset. Reference
' cells turn the referenced instance's type into a target table, skip excluded types and types
' with no table, and point at that table's row through ReadRowKey.
Option Strict On
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.GeometryServices
Imports IfcInterop

Namespace IfcCubeImport

    Partial Friend Class CubeImporter
        Implements IWithProgressReporting

        ''' <summary>
        ''' Second context type handle; AddReferenceCell sends both it and _contextTypeA to
        ''' ContextTable.
        ''' </summary>
        Private _contextTypeB As Long
        Private _referenceTypeId As Long
        ''' <summary>
        ''' For these three columns, Name is passed to sdaiGetAttrBN as the attribute name, and Key
        ''' identifies the cell that is added.
        ''' </summary>
        Private _referenceColumn As ReferenceColumn
        Private _booleanColumn As BooleanColumn
        Private _stringColumn As StringColumn
        ''' <summary>
        ''' The A and B columns form two measure/reference pairs, and each pair is filled by one
        ''' AddReferenceListCells call.
        ''' </summary>
        Private MeasureColumnA As DoubleColumn
        Private MeasureColumnB As DoubleColumn
        Private ReferenceColumnA As ReferenceColumn
        Private ReferenceColumnB As ReferenceColumn
        ''' <summary>
        ''' Value-type code passed to the engine getters so they return a pointer to a Unicode
        ''' string, which PointerToUnicodeString then decodes.
        ''' </summary>
        Private Const sdaiUNICODE As Long = 11

        Private Sub AddInstanceRow(instance As Long, targetTable As Table)
            Dim p21Line As Long = IfcEngine.internalGetP21Line(instance)
            ' The row key is _maxRowKey plus the instance's P21 line, for example 1000 + 42 =
            ' 1042. CInt throws OverflowException if the sum falls outside the Integer range.
            Dim rowKey As Integer = CInt(_maxRowKey + p21Line)
            Dim row As Row = targetTable.Rows.AddUnsafe(rowKey)

            Dim booleanPointer As Long
            Dim attributeName As String = _booleanColumn.Name
            ' Only text equal to one of the compared strings adds a cell; any other text leaves
            ' the boolean cell unset.
            If IfcEngine.sdaiGetAttrBN(instance, attributeName, sdaiUNICODE, booleanPointer) <> 0 Then
                Dim booleanText As String = IfcEngineInterop.PointerToUnicodeString(booleanPointer)
                If booleanText = "" Then
                    row.Cells.Add(_booleanColumn.Key, False)
                ElseIf booleanText = "" Then
                    row.Cells.Add(_booleanColumn.Key, True)
                End If
            End If

            Dim separator As Char = "."c
            Dim stringPointer As Long = 0
            attributeName = _stringColumn.Name
            If IfcEngine.sdaiGetAttrBN(instance, attributeName, sdaiUNICODE, stringPointer) <> 0 Then
                Dim text As String = IfcEngineInterop.PointerToUnicodeString(stringPointer)
                ' Null text adds nothing, but empty text is still stored. Both trims remove every
                ' leading and trailing period, so "..X.." becomes "X".
                If text IsNot Nothing Then
                    text = text.TrimEnd(separator)
                    text = text.TrimStart(separator)
                    row.Cells.Add(_stringColumn.Key, text)
                End If
            End If

            Dim referencedInstance As Long = 0
            attributeName = _referenceColumn.Name
            ' The return value is ignored, so a missing reference depends on referencedInstance
            ' keeping its initial 0.
            IfcEngine.sdaiGetAttrBN(instance, attributeName, IfcEngine.sdaiINSTANCE, referencedInstance)
            If referencedInstance <> 0 Then
                Dim referencedType As Long = 0
                referencedType = IfcEngine.sdaiGetInstanceType(referencedInstance)
                ' Excluded types, and types with no entry in _tablesByHandle, add no reference
                ' cell.
                If Not ContainsExcludedEntity(referencedType) Then
                    Dim referencedTable As Table = Nothing
                    If _tablesByHandle.TryGetValue(referencedType, referencedTable) Then
                        row.Cells.Add(_referenceColumn.Key, New ReferenceValue(referencedTable.Key, ReadRowKey(referencedInstance)))
                    End If
                End If
            End If

            ' Each call reads one aggregate attribute into its own pair of value and reference
            ' columns.
            AddReferenceListCells(instance, "", row, MeasureColumnA, ReferenceColumnA)
            AddReferenceListCells(instance, "", row, MeasureColumnB, ReferenceColumnB)
        End Sub

        ''' <summary>
        ''' Walks the aggregate twice. The first pass reads each member as an ADB and adds its real
        ''' value with its type path. The second pass reads members as instances and adds
        ''' references. One member can give a value, a reference or neither, and several cells can
        ''' share one column key. A count of zero adds nothing.
        ''' </summary>
        Private Sub AddReferenceListCells(instance As Long, attributeName As String, row As Row, valueColumn As DoubleColumn, referenceColumn As ReferenceColumn)
            Dim aggregate As Long = 0
            Dim count As Long = 0
            Dim index As Long = 0
            Dim adbValue As Long = 0
            Dim value As Double = 0

            IfcEngine.sdaiGetAttrBN(instance, attributeName, IfcEngine.sdaiAGGR, aggregate)
            count = IfcEngine.sdaiGetMemberCount(aggregate)
            While index < count
                ' Reset on each element so that a failed read leaves 0 instead of the previous
                ' element's handle.
                adbValue = 0
                IfcEngine.engiGetAggrElement(aggregate, index, IfcEngine.sdaiADB, adbValue)
                If adbValue <> 0 Then
                    If IfcEngine.sdaiGetADBValue(adbValue, IfcEngine.sdaiREAL, value) <> 0 Then
                        ' The extra argument is the ADB's type path, converted from an ANSI string
                        ' pointer.
                        row.Cells.Add(valueColumn.Key, value, IfcEngineInterop.PointerToAnsiString(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                    End If
                End If
                index += 1
            End While

            ' Reset so the reference pass starts again at the first member.
            index = 0
            While index < count
                Dim element As Long = 0
                IfcEngine.engiGetAggrElement(aggregate, index, IfcEngine.sdaiINSTANCE, element)
                If element <> 0 Then
                    Dim elementType As Long = 0
                    elementType = IfcEngine.sdaiGetInstanceType(element)
                    If Not ContainsExcludedEntity(elementType) Then
                        Dim elementTable As Table = Nothing
                        If _tablesByHandle.TryGetValue(elementType, elementTable) Then
                            row.Cells.Add(referenceColumn.Key, New ReferenceValue(elementTable.Key, ReadRowKey(element)))
                        End If
                    End If
                End If
                index += 1
            End While
        End Sub

        ''' <summary>
        ''' If the column's source key is in enumDictionary, the value is read as Unicode text and
        ''' its surrounding periods are removed. Only the key is checked, not the value itself.
        ''' Otherwise the value is read with the configured encoding, whitespace-only text is
        ''' skipped and the rest is trimmed.
        ''' </summary>
        Private Sub AddEnumStringCell(column As ColumnBase, row As Row, instance As Long, enumDictionary As ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String)), attribute As Long)
            Dim valuePointer As Long
            Dim enumText As String = String.Empty
            Dim attributeValue As String
            If enumDictionary.ContainsKey(column.Identities.SourceIdentity.SourceKey) Then
                If IfcEngine.sdaiGetAttr(instance, attribute, sdaiUNICODE, valuePointer) <> 0 Then
                    enumText = IfcEngineInterop.PointerToUnicodeString(valuePointer)
                    ' Null or empty enumeration text adds no cell.
                    If Not String.IsNullOrEmpty(enumText) Then
                        enumText = enumText.TrimEnd("."c)
                        enumText = enumText.TrimStart("."c)
                        row.Cells.Add(column.Key, enumText)
                    End If
                End If
            Else
                attributeValue = IfcEngineInterop.GetAttributeByHandle(instance, attribute, _options.GetEncoding())
                If Not String.IsNullOrWhiteSpace(attributeValue) Then
                    row.Cells.Add(column.Key, attributeValue.Trim())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the attribute as a real and stores it as a plain Double, with no cell when the
        ''' engine reports no value.
        ''' </summary>
        Private Sub AddDoubleCell(column As ColumnBase, row As Row, instance As Long, attribute As Long)
            Dim value As Double = 0
            If IfcEngine.sdaiGetAttr(instance, attribute, IfcEngine.sdaiREAL, value) <> 0 Then
                row.Cells.Add(column.Key, value)
            End If
        End Sub

        ''' <summary>
        ''' Same read as AddDoubleCell, but the value is wrapped in MeasureValue.
        ''' </summary>
        Private Sub AddMeasureCell(column As ColumnBase, row As Row, instance As Long, attribute As Long)
            Dim value As Double = 0
            If IfcEngine.sdaiGetAttr(instance, attribute, IfcEngine.sdaiREAL, value) <> 0 Then
                row.Cells.Add(column.Key, New MeasureValue(value))
            End If
        End Sub

        ''' <summary>
        ''' The engine returns a Long, but the cell stores an Integer. lineNumber is used only in
        ''' the warning.
        ''' </summary>
        Private Sub AddIntegerCell(column As ColumnBase, row As Row, instance As Long, attribute As Long, lineNumber As Long)
            Dim value As Long = 0
            If IfcEngine.sdaiGetAttr(instance, attribute, IfcEngine.sdaiINTEGER, value) <> 0 Then
                ' Values outside the Int32 range, such as 3000000000, are stored as
                ' CellStatus.OutOfRange after a warning, so the cell is marked rather than left
                ' out.
                If value <= 2147483647L AndAlso value >= -2147483648L Then
                    row.Cells.Add(column.Key, CInt(value))
                Else
                    Application.ReportWarning(String.Format("", lineNumber, column.Table.Name, column.Name, value))
                    row.Cells.Add(column.Key, CellStatus.OutOfRange)
                End If
            End If
        End Sub

        Private Sub AddBooleanCell(column As ColumnBase, row As Row, instance As Long, attribute As Long)
            Dim valuePointer As Long
            If IfcEngine.sdaiGetAttr(instance, attribute, sdaiUNICODE, valuePointer) <> 0 Then
                Dim booleanText As String = IfcEngineInterop.PointerToUnicodeString(valuePointer)
                ' Unlike AddInstanceRow, any text that does not match is stored as False instead
                ' of being skipped.
                If booleanText = "" Then
                    row.Cells.Add(column.Key, True)
                Else
                    row.Cells.Add(column.Key, False)
                End If
            End If
        End Sub

        Private Sub AddLogicalCell(column As ColumnBase, row As Row, instance As Long, attribute As Long)
            Dim attributeValue As String = String.Empty
            attributeValue = IfcEngineInterop.GetAttributeByHandle(instance, attribute, _options.GetEncoding())
            ' A null or empty attribute string adds no cell.
            If Not String.IsNullOrEmpty(attributeValue) Then
                Dim logicalText As String = attributeValue
                If logicalText = "" Then
                    row.Cells.Add(column.Key, LogicalType.[True])
                ElseIf logicalText = "" Then
                    row.Cells.Add(column.Key, LogicalType.[False])
                ElseIf logicalText = "" Then
                    row.Cells.Add(column.Key, LogicalType.Unknown)
                Else
                    ' Text that matches none of the logical values is reported as a warning and
                    ' stored as CellStatus.Invalid.
                    Application.ReportWarning(String.Format("", attributeValue, attribute, column.Table.Name))
                    row.Cells.Add(column.Key, CellStatus.Invalid)
                End If
            End If
        End Sub

        Private Sub AddReferenceCell(column As ColumnBase, row As Row, instance As Long, attribute As Long)
            Dim referencedInstance As Long = 0
            Dim referencedType As Long = 0
            Dim referencedTable As Table = Nothing
            ' Returns early when the engine reports no referenced instance.
            If IfcEngine.sdaiGetAttr(instance, attribute, IfcEngine.sdaiINSTANCE, referencedInstance) = 0 Then
                Return
            End If
            referencedType = IfcEngine.sdaiGetInstanceType(referencedInstance)
            ' The exclusion check runs before the type mapping, so an excluded type is dropped
            ' even if it has a dedicated table.
            If ContainsExcludedEntity(referencedType) Then
                Return
            End If

            ' Fixed type handles go to dedicated tables, and these are checked before
            ' _tablesByHandle, so a type listed both ways uses the dedicated table. Some tables
            ' receive two types, such as ContextTable and RelationTable.
            If referencedType = _contextTypeA Then
                referencedTable = ContextTable
            ElseIf referencedType = _contextTypeB Then
                referencedTable = ContextTable
            ElseIf referencedType = _classificationTypeCode Then
                referencedTable = ProjectTable
            ElseIf referencedType = _connectionTypeId Then
                referencedTable = ConnectionTable
            ElseIf referencedType = _referenceTypeId Then
                referencedTable = ReferenceTable
            ElseIf referencedType = _colorOffset Then
                referencedTable = ValueTable
            ElseIf referencedType = _actorRowCode Then
                referencedTable = ElementTable
            ElseIf referencedType = _fifteenthEntityHandle Then
                referencedTable = GroupTable
            ElseIf referencedType = _documentOffset Then
                referencedTable = RelationTable
            ElseIf referencedType = _costOffset Then
                referencedTable = RelationTable
            ElseIf referencedType = _materialTypeId Then
                referencedTable = MaterialTable
            Else
                _tablesByHandle.TryGetValue(referencedType, referencedTable)
            End If

            ' A type with no table adds no cell. Otherwise the cell holds the target table's key
            ' and the row key returned by ReadRowKey.
            If referencedTable IsNot Nothing Then
                row.Cells.Add(column.Key, New ReferenceValue(referencedTable.Key, ReadRowKey(referencedInstance)))
            End If
        End Sub

    End Class

End Namespace
