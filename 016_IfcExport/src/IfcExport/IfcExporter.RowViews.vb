Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

    ''' <summary>
    ''' Rows of tables carrying the UnitClassKey classification become spatial structure elements
    ''' and write only in-scope columns. All other rows go through the same filters as ExportRow,
    ''' but have no index or sort branch.
    ''' </summary>
    Friend Sub ExportRowView(ifcModel As Long, rowView As RowView)
        Dim elementOid As Long

        ' As in ExportRow, a row reached again (through a reference, then by the table loop) is
        ' not exported twice, which would add its key to _instanceIds a second time.
        If _instanceIds.ContainsKey(rowView.KeyValue) Then Exit Sub

        ' This branch always ends in Exit Sub, so classified rows never reach the general filters
        ' below.
        If rowView.ModelRow.Table.Classifications.Contains(UnitClassKey) Then
            ' Element-table rows are checked by their references, not by the view check, because
            ' the element table can also carry the classification.
            If rowView.ModelRow.Table Is ElementTable Then
                If Not RowReferencesClassifiedRow(rowView.ModelRow) Then
                    Exit Sub
                End If
            ElseIf Not CanExportView(rowView, False) Then
                Exit Sub
            End If

            elementOid = CreateIfcInstance(ifcModel, rowView.ModelRow)
            _instanceIds.Add(rowView.KeyValue, elementOid)

            ' Only in-scope columns enter the range, each with False. ProcessFilteredCell still
            ' visits every model column, so this range is what limits the written cells.
            Dim columnRange As New Dictionary(Of ColumnKey, Boolean)
            For Each cellView As ColumnView In rowView.Table.InScopeColumns
                If IsColumnInScope(cellView) Then
                    columnRange.Add(cellView.Key, False)
                End If
            Next

            For Each modelColumn As ColumnBase In rowView.Table.ModelTableColumns
                ProcessFilteredCell(ifcModel, elementOid, rowView.ModelRow, modelColumn, columnRange)
            Next
            Exit Sub
        End If

        ' When every row is exported, the excluded-table and single-table checks are skipped
        ' entirely.
        If Not ExportsAllRows() Then
            If IsApprovalOrScheduleRow(rowView.ModelRow) Then
                Exit Sub
            End If
            If IsInSingleTable(rowView.ModelRow) Then
                Exit Sub
            End If
        End If

        ' Every check up to the wall dispatch runs before an instance is created, so a skipped row
        ' never gets an entry in _instanceIds.
        If Not HasExportableCells(rowView.ModelRow) Then
            Exit Sub
        End If

        If IsRowRelevant(rowView.ModelRow) Then
            Exit Sub
        End If

        If IsInFilteredTable(rowView.ModelRow) Then
            Exit Sub
        End If

        ' Wall rows are handed to ExportRow2 and are not recorded in _instanceIds here.
        If rowView.ModelRow.Table Is WallTable Then
            ExportRow2(ifcModel, rowView.ModelRow)
            Exit Sub
        End If

        elementOid = CreateIfcInstance(ifcModel, rowView.ModelRow)
        _instanceIds.Add(rowView.KeyValue, elementOid)

        For Each modelColumn As ColumnBase In rowView.Table.ModelTableColumns
            ProcessCell(ifcModel, elementOid, rowView.ModelRow, modelColumn)
        Next

    End Sub

    Friend Sub ExportRow(ifcModel As Long, row As Row)
        Dim elementOid As Long

        ' This guard keeps _instanceIds.Add below from receiving the same key twice when a row is
        ' reached more than once.
        If _instanceIds.ContainsKey(row.KeyValue) Then
            Exit Sub
        End If

        ' This path ignores every later filter and writes all of the table's columns. The range
        ' holds the full column set, not just the in-scope columns.
        If UsesColumnFilter(row) Then
            elementOid = CreateIfcInstance(ifcModel, row)
            _instanceIds.Add(row.KeyValue, elementOid)

            Dim columnRange As New Dictionary(Of ColumnKey, Boolean)
            For Each columnxView As ColumnBase In row.Table.Columns
                columnRange.Add(columnxView.Key, False)
            Next
            For Each modelColumnx As ColumnBase In row.Table.Columns
                ProcessFilteredCell(ifcModel, elementOid, row, modelColumnx, columnRange)
            Next
            Exit Sub
        End If

        ' Until the core is loaded, rows for which IsInTable is true are left out.
        If Not IsCoreLoaded AndAlso IsInTable(row) Then
            Exit Sub
        End If

        If Not ExportsAllRows() Then
            If IsApprovalOrScheduleRow(row) Then Exit Sub
            If IsInSingleTable(row) Then Exit Sub
        End If

        If Not HasExportableCells(row) Then
            Exit Sub
        End If

        If IsRowRelevant(row) Then
            Exit Sub
        End If

        If IsInFilteredTable(row) Then
            Exit Sub
        End If

        If row.Table Is WallTable Then
            ExportRow2(ifcModel, row)
            Exit Sub
        End If

        If row.Table Is IndexTable Then
            WriteMeasureRow(row, ifcModel)
            Exit Sub
        End If

        If row.Table Is SortTable Then
            WriteDoubleRow(row, ifcModel)
            Exit Sub
        End If

        ' This is checked only after the wall, index and sort dispatch, so rows in those tables
        ' are never held back by RowFlagMap.
        If RowFlagMap.ContainsKey(row) Then
            Exit Sub
        End If

        elementOid = CreateIfcInstance(ifcModel, row)
        _instanceIds.Add(row.KeyValue, elementOid)

        For Each modelColumn As ColumnBase In row.Table.Columns
            ProcessCell(ifcModel, elementOid, row, modelColumn)
        Next

    End Sub

    ''' <summary>
    ''' Picks the entity name for a row from one string cell, checked per table, and creates that
    ''' instance in model ifcModel. If the table is not listed, the cell is missing, or its value matches
    ''' none of the listed strings, the code falls through to the default at the end.
    ''' </summary>
    Private Function CreateIfcInstance(ifcModel As Long, row As Row) As Long
        Dim slabType As String
        Dim doorType As String
        Dim windowType As String
        Dim beamType As String
        Dim columnType As String
        Dim elementType As String
        Dim roofType As String
        Dim stairType As String
        Dim railingType As String

        If row.Table Is SlabTable Then
            slabType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(10068), slabType) Then
                If slabType = StringLookup.StringTable.GetString(10112) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10130))
                End If
                If slabType = StringLookup.StringTable.GetString(10148) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10190))
                End If
                If slabType = StringLookup.StringTable.GetString(10232) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10276))
                End If
            ElseIf row.Helper.TryGetString(StringLookup.StringTable.GetString(10320), slabType) Then
                If slabType = StringLookup.StringTable.GetString(10372) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10390))
                End If
                If slabType = StringLookup.StringTable.GetString(10408) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10450))
                End If
                If slabType = StringLookup.StringTable.GetString(10492) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10536))
                End If
            End If

        ElseIf row.Table Is DoorTable Then
            doorType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(10580), doorType) Then
                If doorType = StringLookup.StringTable.GetString(10632) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10650))
                End If
                If doorType = StringLookup.StringTable.GetString(10668) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10710))
                End If
            End If

        ElseIf row.Table Is WindowTable Then
            windowType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(10752), windowType) Then
                If windowType = StringLookup.StringTable.GetString(10804) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10826))
                End If
                If windowType = StringLookup.StringTable.GetString(10848) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(10894))
                End If
            End If

        ElseIf row.Table Is BeamTable Then
            beamType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(10940), beamType) Then
                If beamType = StringLookup.StringTable.GetString(10992) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11010))
                End If
                If beamType = StringLookup.StringTable.GetString(11028) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11070))
                End If
            End If

        ElseIf row.Table Is ColumnTable Then
            columnType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(11112), columnType) Then
                If columnType = StringLookup.StringTable.GetString(11164) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11186))
                End If
                If columnType = StringLookup.StringTable.GetString(11208) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11254))
                End If
            End If

        ElseIf row.Table Is ElementTable Then
            elementType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(11300), elementType) Then
                If elementType = StringLookup.StringTable.GetString(11352) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11390))
                End If
                If elementType = StringLookup.StringTable.GetString(11428) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11476))
                End If
            End If

        ElseIf row.Table Is RoofTable Then
            roofType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(11524), roofType) Then
                If roofType = StringLookup.StringTable.GetString(11576) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11596))
                End If
                If roofType = StringLookup.StringTable.GetString(11616) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11660))
                End If
            End If

        ElseIf row.Table Is StairTable Then
            stairType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(11704), stairType) Then
                If stairType = StringLookup.StringTable.GetString(11756) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11774))
                End If
                If stairType = StringLookup.StringTable.GetString(11792) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11834))
                End If
                If stairType = StringLookup.StringTable.GetString(11876) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(11920))
                End If
            End If

        ElseIf row.Table Is RailingTable Then
            railingType = String.Empty
            If row.Helper.TryGetString(StringLookup.StringTable.GetString(11964), railingType) Then
                If railingType = StringLookup.StringTable.GetString(12016) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(12038))
                End If
                If railingType = StringLookup.StringTable.GetString(12060) Then
                    Return IfcEngine.sdaiCreateInstanceBN(ifcModel, StringLookup.StringTable.GetString(12106))
                End If
            End If
        End If

        ' This is the default entity name: the table's source identity name in upper case, so
        ' every table needs a source identity.
        Return IfcEngine.sdaiCreateInstanceBN(ifcModel, row.Table.Identities.SourceIdentity.Name.ToUpper())

    End Function

End Class
End Namespace
