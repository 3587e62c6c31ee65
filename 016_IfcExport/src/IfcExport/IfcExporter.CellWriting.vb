' Writes one table cell of a row into an attribute of an IFC entity instance through the engine's
' SDAI calls, picking the call by the column's aggregation type first and its column type second.
' Single values go straight into the attribute as real, integer, enum or boolean, or, for mixed
' columns, are wrapped in an ADB that carries the upper-cased entity name as its type path. List
' values create an aggregate on the attribute and append each item to it. Reference columns go to
' SyncReferenceRows, the only place the model handle is used. For string values, the shared
' AttributeGroups dictionary, keyed by GetColumnSourceKey, decides whether the text is written
' directly as an enum or passed to PutStringAsEnum.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex.IfcEngine

#End Region

Namespace IfcExport

    Partial Friend NotInheritable Class IfcExporter

        ''' <summary>
        ''' Befüllt die Entity Instance mit den Zellwerten
        ''' </summary>
        ''' <param name="model">IFC-File</param>
        ''' <param name="entityInstance">Entity Instance</param>
        ''' <param name="row">Zeile</param>
        ''' <param name="attributeName">Attribute Name</param>
        ''' <param name="entityName">Entity Name</param>
        ''' <param name="column">Spalte</param>
        Friend Sub WriteCell(ByVal model As Int64, ByVal entityInstance As Int64,
                             ByVal row As Row,
                             ByVal attributeName As String,
                             ByVal entityName As String,
                             ByVal column As ColumnBase)

            Dim cell As Cell
            ' Holds the measure cell value; only the single MeasureValue branch assigns it.
            Dim mv As CellValues.MeasureValue
            ' Handle of the ADB built in the single Mixed branch, passed to sdaiPutAttrBN as an
            ' sdaiADB value.
            Dim aggrInstance0 As Int64
            ' Result of mapping a three-state logical onto a two-state boolean in the single Mixed
            ' branch.
            Dim boolFlag As Boolean

            ' Working copy of a mixed string value that may be trimmed before it is written.
            Dim IfcValue0 As String
            Dim decimalsep As Char

            ' Single columns write one scalar into the attribute; List columns build an aggregate
            ' on it.
            Select Case column.AggregationType
                Case AggregationType.[Single]
                    Select Case column.ColumnType
                        Case Columns.ColumnType.[Double]
                            ' Each branch reads the cell by column.Key itself, so branches that
                            ' write nothing (Reference and the empty list cases) do not touch the
                            ' row's cells.
                            cell = row.Cells(column.Key)
                            ' A cell whose status is not Ok leaves the attribute untouched in this
                            ' branch.
                            If cell.Status = CellStatus.Ok Then
                                ' DirectCast needs the cell value to be a DoubleValue; any other
                                ' value type throws InvalidCastException here instead of being
                                ' converted.
                                sdaiPutAttrBN(entityInstance, attributeName, sdaiREAL, GetPinnedAddress(DirectCast(cell.Value, CellValues.DoubleValue).Value))
                            End If
                        Case Columns.ColumnType.[Integer]
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                sdaiPutAttrBN(entityInstance, attributeName, sdaiINTEGER, GetPinnedAddress(DirectCast(cell.Value, CellValues.IntegerValue).Value))
                            End If
                        Case Columns.ColumnType.Logical
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                ' Each of the three LogicalType values is written as an enum taken
                                ' from the string table, so Unset gets its own enum value. A value
                                ' outside these cases writes nothing.
                                Select Case DirectCast(cell.Value, CellValues.LogicalValue).Value
                                    Case LogicalType.[True]
                                        sdaiPutAttrBN(entityInstance, attributeName, sdaiENUM, GetUtf8Address(StringLookup.StringTable.GetString(12152)))
                                    Case LogicalType.[False]
                                        sdaiPutAttrBN(entityInstance, attributeName, sdaiENUM, GetUtf8Address(StringLookup.StringTable.GetString(12158)))
                                    Case LogicalType.Unset
                                        sdaiPutAttrBN(entityInstance, attributeName, sdaiENUM, GetUtf8Address(StringLookup.StringTable.GetString(12164)))
                                End Select
                            End If
                        Case Columns.ColumnType.[String]
                            ' Unlike the other single branches, this one may still write something
                            ' when the status is not Ok or the text is empty.
                            Dim ifcValue As String
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                ifcValue = DirectCast(cell.Value, CellValues.StringValue).Value

                                If Not String.IsNullOrEmpty(ifcValue) Then
                                    ' A column whose source key is in AttributeGroups has its text
                                    ' written verbatim as the enum; any other column goes through
                                    ' PutStringAsEnum.
                                    If AttributeGroups.ContainsKey(GetColumnSourceKey(column)) Then
                                        sdaiPutAttrBN(entityInstance, attributeName, sdaiENUM, GetUtf8Address(ifcValue))
                                    Else
                                        PutStringAsEnum(entityInstance, attributeName, ifcValue)
                                    End If
                                Else
                                    ' An empty or null text is written as an empty value only when
                                    ' IsColumnValidForRow accepts the column for this row;
                                    ' otherwise the attribute stays unset.
                                    If IsColumnValidForRow(column, row) Then
                                        PutStringAsEnum(entityInstance, attributeName, String.Empty)
                                    End If
                                End If
                            Else
                                ' Same rule for a cell whose status is not Ok: an empty value is
                                ' written only if the column is valid for the row.
                                If IsColumnValidForRow(column, row) Then
                                    PutStringAsEnum(entityInstance, attributeName, String.Empty)
                                End If
                            End If
                        ' No cell is read and no status is checked; SyncReferenceRows gets the
                        ' model, row and column and does the whole job.
                        Case Columns.ColumnType.Reference
                            SyncReferenceRows(model, row, column)
                        Case Columns.ColumnType.Reference
                            SyncReferenceRows(model, row, column)
                        Case Columns.ColumnType.MeasureValue
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                mv = DirectCast(cell.Value, CellValues.MeasureValue)

                                ' Only mv.Value reaches the attribute, written as sdaiREAL in the
                                ' same way as a plain double.
                                Dim iVal As Double = mv.Value
                                sdaiPutAttrBN(entityInstance, attributeName, sdaiREAL, GetPinnedAddress(iVal))
                            End If
                        Case Columns.ColumnType.Mixed
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                ' In a Mixed column the runtime type of the cell value picks the
                                ' ADB type. Each ADB gets the entity name in upper case as its
                                ' type path, e.g. "IfcReal" becomes "IFCREAL", and the path is
                                ' left unset when entityName is Nothing.
                                If TypeOf cell.Value Is CellValues.DoubleValue Then
                                    aggrInstance0 = sdaiCreateADB(sdaiREAL, GetPinnedAddress(DirectCast(cell.Value, CellValues.DoubleValue).Value))
                                    If entityName IsNot Nothing Then
                                        sdaiPutADBTypePath(aggrInstance0, 1, GetPackedAddress(entityName.ToUpper))
                                    End If
                                    sdaiPutAttrBN(entityInstance, attributeName, sdaiADB, aggrInstance0)
                                ElseIf TypeOf cell.Value Is CellValues.BooleanValue Then
                                    ' A boolean is passed as the value itself rather than through
                                    ' GetPinnedAddress, matching the single Boolean branch.
                                    aggrInstance0 = sdaiCreateADB(sdaiBOOLEAN, DirectCast(cell.Value, CellValues.BooleanValue).Value)
                                    If entityName IsNot Nothing Then
                                        sdaiPutADBTypePath(aggrInstance0, 1, GetPackedAddress(entityName.ToUpper))
                                    End If
                                    sdaiPutAttrBN(entityInstance, attributeName, sdaiADB, aggrInstance0)
                                ElseIf TypeOf cell.Value Is CellValues.LogicalValue Then
                                    ' Unset is mapped to False, so a logical Unset in a Mixed
                                    ' column is written as boolean false. In a Logical column it
                                    ' gets its own enum value.
                                    Select Case DirectCast(cell.Value, CellValues.LogicalValue).Value
                                        Case LogicalType.[True]
                                            boolFlag = True
                                        Case LogicalType.[False]
                                            boolFlag = False
                                        Case LogicalType.Unset
                                            boolFlag = False
                                    End Select
                                    aggrInstance0 = sdaiCreateADB(sdaiBOOLEAN, boolFlag)
                                    If entityName IsNot Nothing Then
                                        sdaiPutADBTypePath(aggrInstance0, 1, GetPackedAddress(entityName.ToUpper))
                                    End If
                                    sdaiPutAttrBN(entityInstance, attributeName, sdaiADB, aggrInstance0)
                                ElseIf TypeOf cell.Value Is CellValues.IntegerValue Then
                                    aggrInstance0 = sdaiCreateADB(sdaiINTEGER, GetPinnedAddress(DirectCast(cell.Value, CellValues.IntegerValue).Value))
                                    If entityName IsNot Nothing Then
                                        sdaiPutADBTypePath(aggrInstance0, 1, GetPackedAddress(entityName.ToUpper))
                                    End If
                                    sdaiPutAttrBN(entityInstance, attributeName, sdaiADB, aggrInstance0)
                                ElseIf TypeOf cell.Value Is CellValues.StringValue Then
                                    IfcValue0 = DirectCast(cell.Value, CellValues.StringValue).Value
                                    ' With the source key in AttributeGroups, all leading and
                                    ' trailing periods are trimmed before the text is written as
                                    ' an enum ADB, e.g. ".ELEMENT." or "..ELEMENT.." becomes
                                    ' "ELEMENT". An empty text is not filtered out on this path.
                                    If AttributeGroups.ContainsKey(GetColumnSourceKey(column)) Then
                                        decimalsep = "."c
                                        IfcValue0 = IfcValue0.TrimEnd(decimalsep)
                                        IfcValue0 = IfcValue0.TrimStart(decimalsep)
                                        aggrInstance0 = sdaiCreateADB(sdaiENUM, GetUtf8Address(IfcValue0))
                                        If entityName IsNot Nothing Then
                                            sdaiPutADBTypePath(aggrInstance0, 1, GetPackedAddress(entityName.ToUpper))
                                        End If
                                        sdaiPutAttrBN(entityInstance, attributeName, sdaiADB, aggrInstance0)
                                    ElseIf Not String.IsNullOrEmpty(IfcValue0) Then
                                        aggrInstance0 = CreateStringValue(IfcValue0)
                                        If entityName IsNot Nothing Then
                                            sdaiPutADBTypePath(aggrInstance0, 1, GetPackedAddress(entityName.ToUpper))
                                        End If
                                        sdaiPutAttrBN(entityInstance, attributeName, sdaiADB, aggrInstance0)
                                    End If
                                End If
                            End If
                        ' The boolean goes straight to sdaiBOOLEAN with no ADB wrapping, as the
                        ' column type itself fixes the attribute type.
                        Case Columns.ColumnType.[Boolean]
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                sdaiPutAttrBN(entityInstance, attributeName, sdaiBOOLEAN, DirectCast(cell.Value, CellValues.BooleanValue).Value)
                            End If
                    End Select
                ' In list mode the cell value is cast to a list type matching the column type.
                Case AggregationType.List
                    Select Case column.ColumnType
                        ' Only DoubleValueList and MeasureValueList values are handled; a mixed
                        ' cell holding any other list type writes nothing.
                        Case Columns.ColumnType.Mixed
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                If TypeOf row.Cells(column.Key).Value Is CellValues.DoubleValueList Then

                                    Dim dvl As CellValues.DoubleValueList = DirectCast(cell.Value, CellValues.DoubleValueList)
                                    ' The aggregate is created on the attribute before the loop,
                                    ' so a list without items still leaves an empty aggregate.
                                    ' Each item is wrapped in its own ADB carrying the entity name
                                    ' as type path before it is appended.
                                    Dim iEntInst As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)
                                    Dim adb As Int64
                                    For Each dbl As Double In dvl.Items
                                        adb = sdaiCreateADB(sdaiREAL, GetPinnedAddress(dbl))
                                        If entityName IsNot Nothing Then
                                            sdaiPutADBTypePath(adb, 1, GetPackedAddress(entityName.ToUpper))
                                        End If

                                        sdaiAppend(iEntInst, sdaiADB, adb)
                                    Next
                                ElseIf TypeOf row.Cells(column.Key).Value Is CellValues.MeasureValueList Then
                                    Dim mvl As CellValues.MeasureValueList = DirectCast(cell.Value, CellValues.MeasureValueList)

                                    Dim iEntInst As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)
                                    Dim mvAdb As Int64
                                    For Each measure As CellValues.MeasureValue In mvl.Items
                                        ' Only the numeric part of each measure goes into its ADB.
                                        mvAdb = sdaiCreateADB(sdaiREAL, GetPinnedAddress(measure.Value))
                                        If entityName IsNot Nothing Then
                                            sdaiPutADBTypePath(mvAdb, 1, GetPackedAddress(entityName.ToUpper))
                                        End If
                                        sdaiAppend(iEntInst, sdaiADB, mvAdb)
                                    Next
                                End If
                            End If
                        Case Columns.ColumnType.[String]
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                ' DirectCast of Nothing yields Nothing, so a cell with status Ok
                                ' but no list value takes the ElseIf path.
                                Dim svl As CellValues.StringValueList = DirectCast(cell.Value, CellValues.StringValueList)

                                If svl IsNot Nothing Then

                                    Dim strInstance As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)

                                    ' Items are appended in list order through AppendString, after
                                    ' skipping empty ones, so the written aggregate can be shorter
                                    ' than the source list.
                                    For Each strValue As String In svl.Items

                                        ' Empty list item values are eliminated.
                                        '
                                        If String.IsNullOrEmpty(strValue) Then Continue For

                                        AppendString(strInstance, strValue)
                                    Next

                                ElseIf IsColumnValidForRow(column, row) Then
                                    Dim strInstance As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)
                                End If
                            End If
                        ' Boolean lists write nothing; the case only keeps them from falling
                        ' through.
                        Case Columns.ColumnType.[Boolean]

                        ' Double items are appended as plain sdaiREAL values with no ADB or type
                        ' path, unlike the Mixed list branch.
                        Case Columns.ColumnType.[Double]
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                Dim dvl As CellValues.DoubleValueList = DirectCast(cell.Value, CellValues.DoubleValueList)

                                ' A null list with a valid column yields an empty aggregate; a
                                ' null list with an invalid column leaves the attribute unset.
                                If dvl IsNot Nothing Then

                                    Dim aggrInstance As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)

                                    For Each value As Double In dvl.Items
                                        sdaiAppend(aggrInstance, sdaiREAL, GetPinnedAddress(value))
                                    Next

                                ElseIf IsColumnValidForRow(column, row) Then
                                    'Bei Positionen kann die Liste durchaus leer sein
                                    Dim strInstance As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)
                                End If
                            End If
                        ' Integer lists follow the same pattern as double lists, appending
                        ' sdaiINTEGER values in list order.
                        Case Columns.ColumnType.[Integer]
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                Dim ivl As CellValues.IntegerValueList = DirectCast(cell.Value, CellValues.IntegerValueList)

                                If ivl IsNot Nothing Then

                                    Dim aggrInstance As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)

                                    For Each value As Integer In ivl.Items
                                        sdaiAppend(aggrInstance, sdaiINTEGER, GetPinnedAddress(value))
                                    Next

                                ElseIf IsColumnValidForRow(column, row) Then
                                    'Bei Positionen kann die Liste durchaus leer sein
                                    Dim strInstance As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)
                                End If
                            End If
                        ' Logical lists write nothing.
                        Case Columns.ColumnType.Logical

                        ' Each measure's Value is appended as sdaiREAL, without ADB wrapping, in
                        ' list order.
                        Case Columns.ColumnType.MeasureValue
                            cell = row.Cells(column.Key)
                            If cell.Status = CellStatus.Ok Then
                                Dim mvl As CellValues.MeasureValueList = DirectCast(cell.Value, CellValues.MeasureValueList)

                                If mvl IsNot Nothing Then
                                    Dim iEntInst As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)

                                    For Each measure As CellValues.MeasureValue In mvl.Items
                                        sdaiAppend(iEntInst, sdaiREAL, GetPinnedAddress(measure.Value))
                                    Next
                                ElseIf IsColumnValidForRow(column, row) Then
                                    Dim iEntInst As Int64 = sdaiCreateAggrBN(entityInstance, attributeName)
                                End If
                            End If
                        ' List reference columns are delegated to SyncReferenceRows exactly as
                        ' single ones are, without reading the cell.
                        Case Columns.ColumnType.Reference
                            SyncReferenceRows(model, row, column)
                        Case Columns.ColumnType.Reference
                            SyncReferenceRows(model, row, column)
                    End Select
            End Select

        End Sub

    End Class

End Namespace
