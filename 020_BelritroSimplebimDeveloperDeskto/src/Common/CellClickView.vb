' Builds the text shown when rows of the model are picked or selected: list titles, property-grid
' data for tooltips, and a tab-separated table of the summable columns of the objects selected in
' a 3D viewport. Each method reads rows through RowView, its Table and its Cells, keyed by column
' identity. The ModelView passed to the constructor is the only shared state; it groups rows into
' one bucket per table. The grid methods pick a single-row or a multi-row path from the row count
' and the number of tables. AddtInfoIn works on its own, going from viewport to selection bucket
' to mother rows, then to the columns every table has in common.
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

Namespace Common
    Partial Friend Class CellclickView

        ''' <summary>
        ''' Single-element array holding the period, in the form String.Split and IndexOfAny take;
        ''' it matches the separator used by GetQualifiedColumnName.
        ''' </summary>
        Friend Shared nameSeparators As Char() = ".".ToCharArray()

        ''' <summary>
        ''' Model view set once in the constructor; GetSelectionPropertiesGridData and AddtInfoIn
        ''' use it to split row collections into per-table buckets.
        ''' </summary>
        Dim modView As ModelView


        Friend Sub New(mv As ModelView)
            modView = mv

        End Sub

        ''' <summary>
        ''' Returns an empty string when the solver or row is missing, is not a PickSolver, or has
        ''' no sample expander. Otherwise the text of the sample cells comes first, then a fallback
        ''' chosen by the expansion type. For Row expansion the fallback is the default column's
        ''' value or "n/a"; for GroupROW it is the table's default identity name.
        ''' </summary>
        Friend Function GetListTitle(solver As IPickSolver, rv As RowView) As String
            Dim sampleCell As Cell = Nothing
            Dim defaultCell As Cell
            Dim pSolver As PickSolver

            GetListTitle = String.Empty

            If solver Is Nothing Then
                Return String.Empty
            End If

            If rv Is Nothing Then
                Return String.Empty
            End If

            If Not TypeOf solver Is PickSolver Then
                Return String.Empty
            End If

            pSolver = DirectCast(solver, PickSolver)

            If Not pSolver.HasSampleExpander Then
                Return String.Empty
            End If

            ' Each cell found replaces the previous result rather than adding to it, so the title
            ' holds the text of the last sample identity present in the row, plus a trailing
            ' newline.
            For Each id As SemanticIdentity In pSolver.SampleExpander.ColumnIdentities
                sampleCell = rv.Cells(id.Key)
                If sampleCell IsNot Nothing Then
                    GetListTitle = GetCellText(sampleCell) & Environment.NewLine
                End If
            Next

            ' When any sample cell was found, its text takes priority over both expansion-type
            ' fallbacks below.
            If GetListTitle IsNot String.Empty Then
                Return GetListTitle
            End If

            If pSolver.SampleExpander.ExpansionType = SampleExpansionType.Row Then
                If rv.Table.DefaultColumn Is Nothing Then
                    Return "n/a"
                End If
                ' The cell is looked up by the default column's default identity key, which is the
                ' same key that GetPropertiesGridData uses. Any status other than NonEmpty gives
                ' "n/a".
                defaultCell = rv.Cells(rv.Table.DefaultColumn.DefaultIdentity.Key)
                If defaultCell.Status <> CellStatus.NonEmpty Then
                    Return "n/a"
                End If
                Return rv.Cells(rv.Table.DefaultColumn.DefaultIdentity.Key).Value.ToString
            End If

            ' For GroupROW without a default identity, the function returns the empty string it
            ' was given at the start.
            If pSolver.SampleExpander.ExpansionType = SampleExpansionType.GroupROW Then
                If rv.Table.DefaultIdentity Is Nothing Then
                    Return GetListTitle
                End If
                Return rv.Table.DefaultIdentity.Name
            End If

            Return GetListTitle
        End Function

        ''' <summary>
        ''' Titles the grid with the table's default identity name, or with an empty string if there
        ''' is none. With exposeIONodes set, AddRowProperties fills the grid. Otherwise the grid
        ''' holds exactly one entry: the qualified default column name and its value, or "n/a"/"n/a"
        ''' when the table has no default column.
        ''' </summary>
        Friend Function GetPropertiesGridData(rv As RowView, exposeIONodes As Boolean, exposeSystemColuns As Boolean) As PropertiesPickData
            Dim result As PropertiesPickData
            Dim propertyName As String
            Dim propertyValue As String = String.Empty
            Dim title As String = String.Empty
            Dim defaultCell As Cell

            If rv.Table.DefaultIdentity IsNot Nothing Then
                title = rv.Table.DefaultIdentity.Name
            End If

            result = New PropertiesPickData(title)

            If exposeIONodes Then
                AddRowProperties(rv, exposeSystemColuns, result)
            ElseIf rv.Table.DefaultColumn Is Nothing Then
                result.Properties.Add("n/a", "n/a")
            Else
                defaultCell = rv.Cells(rv.Table.DefaultColumn.DefaultIdentity.Key)
                propertyName = GetQualifiedColumnName(rv.Table.DefaultColumn)
                If defaultCell.Status <> CellStatus.NonEmpty Then
                    propertyValue = "n/a"
                Else
                    propertyValue = defaultCell.Value.ToString
                End If
                result.Properties.Add(propertyName, propertyValue)
            End If

            Return result
        End Function

        ''' <summary>
        ''' The title is the solver name, followed by ": " and the table's default identity name
        ''' when one exists. The grid holds the row's properties, or a single "(no properties)"
        ''' placeholder when IO nodes are not exposed.
        ''' </summary>
        Friend Function GetSolverPropertiesGridData(rv As RowView, exposeIONodes As Boolean, exposeSystemColuns As Boolean, solver As IPickSolver) As PropertiesPickData
            Dim result As PropertiesPickData
            Dim title As String

            If rv.Table.DefaultIdentity Is Nothing Then
                title = solver.Name
            Else
                title = String.Format("{0}: {1}", solver.Name, rv.Table.DefaultIdentity.Name)
            End If

            result = New PropertiesPickData(title)

            If exposeIONodes Then
                AddRowProperties(rv, exposeSystemColuns, result)
            Else
                result.Properties.Add("(no properties)", String.Empty)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Picks the rows to describe. These are the sample rows when the solver is a PickSolver
        ''' that asks for them in tooltips, and the selected rows otherwise. The path depends on the
        ''' count: one row or none, several rows from one table, or rows from several tables.
        ''' </summary>
        Friend Function GetSelectionPropertiesGridData(rv As RowView, sampleRows As RowViewCollection, selectedRows As RowViewCollection, exposeIONodes As Boolean, exposeSystemColuns As Boolean, solver As IPickSolver) As PropertiesPickData
            Dim result As PropertiesPickData
            Dim firstRow As RowView
            Dim buckets As RowViewBucketCollection

            result = New PropertiesPickData(String.Empty)
            ' Read before any branch runs, so selectedRows is used even when the sample-row branch
            ' is taken.
            firstRow = selectedRows.First

            ' In this branch a single sample row, or a missing sample collection, is described
            ' through rv, not through the first sample row.
            If TypeOf solver Is PickSolver AndAlso DirectCast(solver, PickSolver).ShowSampleRowPropertiesInTooltip Then
                If sampleRows Is Nothing OrElse sampleRows.Count <= 1 Then
                    AddPropertiesGridData(exposeIONodes, exposeSystemColuns, solver, result, rv)
                Else
                    ' GetRowBucketsByTable returns one bucket per table. A count of 1 or less
                    ' means every sample row comes from the same table.
                    buckets = modView.GetRowBucketsByTable(sampleRows)
                    If buckets.Count <= 1 Then
                        AddSameTableRowsPropertiesGridData(sampleRows, exposeIONodes, exposeSystemColuns, solver, result, rv)
                    Else
                        AddTableBucketsPropertiesGridData(exposeIONodes, exposeSystemColuns, solver, sampleRows, result, buckets, rv)
                    End If
                End If
            ElseIf selectedRows.Count <= 1 Then
                AddPropertiesGridData(exposeIONodes, exposeSystemColuns, solver, result, firstRow)
            Else
                ' The multi-table path below is passed rv, while the single-table path gets the
                ' first selected row.
                buckets = modView.GetRowBucketsByTable(selectedRows)
                If buckets.Count <= 1 Then
                    AddSameTableRowsPropertiesGridData(selectedRows, exposeIONodes, exposeSystemColuns, solver, result, firstRow)
                Else
                    AddTableBucketsPropertiesGridData(exposeIONodes, exposeSystemColuns, solver, selectedRows, result, buckets, rv)
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Fills the grid and then sets its title from the solver name. If the grid holds exactly
        ''' one "Sample" entry, that value becomes the title and the table name becomes the only
        ''' property. For example, solver "Rooms" with Sample "A101" gives title "Rooms: A101" and
        ''' the properties {Table: table name}.
        ''' </summary>
        Private Sub AddPropertiesGridData(exposeIONodes As Boolean, exposeSystemColuns As Boolean, solver As IPickSolver, grid As PropertiesPickData, rv As RowView)
            Dim sampleFound As Boolean

            If exposeIONodes Then
                AddRowProperties(rv, exposeSystemColuns, grid)
            Else
                AddSampleRowProperties(rv, solver, grid)
            End If

            ' Any other result, including zero or several properties, is titled "solver: table
            ' name".
            If grid.Properties.Count = 1 Then
                sampleFound = False
                For Each item As KeyValuePair(Of String, String) In grid.Properties
                    If item.Key = "Sample" Then
                        grid.Title = String.Format("{0}: {1}", solver.Name, item.Value)
                        sampleFound = True
                        Exit For
                    End If
                Next

                ' Clearing and re-adding keeps the sample value from appearing both in the title
                ' and in the grid.
                If sampleFound Then
                    grid.Properties.Clear()
                    grid.Properties.Add("Table", rv.Table.Name)
                Else
                    grid.Title = String.Format("{0}: {1}", solver.Name, rv.Table.Name)
                End If
            Else
                grid.Title = String.Format("{0}: {1}", solver.Name, rv.Table.Name)
            End If
        End Sub

        ''' <summary>
        ''' Adds one property per sample-expander column identity that resolves to an in-scope
        ''' column of the row's table. When the expander has no column identities, it falls back to
        ''' the default column for Row expansion. Solvers that are not PickSolvers, or have no
        ''' sample expander, leave the grid unchanged.
        ''' </summary>
        Private Sub AddSampleRowProperties(rv As RowView, solver As IPickSolver, grid As PropertiesPickData)
            Dim sampleCell As Cell
            Dim propertyName As String
            Dim propertyValue As String = String.Empty
            Dim column As ColumnView = Nothing
            Dim pSolver As PickSolver

            If Not TypeOf solver Is PickSolver Then
                Return
            End If

            pSolver = DirectCast(solver, PickSolver)

            If Not pSolver.HasSampleExpander Then
                Return
            End If

            If pSolver.SampleExpander.ColumnIdentities.Count <> 0 Then
                For Each identity As SemanticIdentity In pSolver.SampleExpander.ColumnIdentities
                    ' TryGetColumn fills column by reference. Identities that do not resolve are
                    ' skipped and add no entry.
                    If rv.Table.InScopeColumns.TryGetColumn(identity, column) Then
                        ' An identity named like the solver is stored under the fixed key
                        ' "Sample", which AddPropertiesGridData looks for when it builds the
                        ' title.
                        If identity.Name = solver.Name Then
                            propertyName = "Sample"
                        Else
                            propertyName = GetQualifiedColumnName(column)
                        End If

                        ' A column that is in scope but filtered out shows "(filtered)" instead of
                        ' its value; only filtered-in columns read the cell.
                        If column.Table.FilteredInColumns.Contains(column.Key) Then
                            sampleCell = rv.Cells(column.Key)
                            If sampleCell.HasNonEmptyValue Then
                                propertyValue = GetCellText(sampleCell)
                            Else
                                propertyValue = "n/a"
                            End If
                        Else
                            propertyValue = "(filtered)"
                        End If

                        grid.Properties.Add(propertyName, propertyValue)
                    End If
                Next
            ElseIf pSolver.SampleExpander.ExpansionType = SampleExpansionType.Row AndAlso rv.Table.DefaultColumn IsNot Nothing Then
                ' This fallback tests HasValue, while the identity branch above tests
                ' HasNonEmptyValue, so the two can differ on which cells show "n/a".
                propertyName = GetQualifiedColumnName(rv.Table.DefaultColumn)
                If rv.Cells(rv.Table.DefaultColumn.Key).HasValue Then
                    propertyValue = rv.Cells(rv.Table.DefaultColumn.Key).Value.ToString
                Else
                    propertyValue = "n/a"
                End If
                grid.Properties.Add(propertyName, propertyValue)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when every row has the same status in the column and, for NonEmpty, the
        ''' same value. The shared status and value are returned by reference. Geometry and identity
        ''' columns return False at once and leave the ByRef arguments as they were passed. An empty
        ''' collection returns True with a Nothing value and the default status.
        ''' </summary>
        Private Function TryGetCommonCellValue(rows As RowViewCollection, column As ColumnView, ByRef commonValue As CellValueBase, ByRef commonStatus As CellStatus) As Boolean
            Dim rowCell As Cell
            Dim isFirstRow As Boolean = True

            ' These column types are excluded before the outputs are reset, so the caller's values
            ' survive this early return.
            If column.ColumnType = ColumnType.Geometry OrElse column.ColumnType = ColumnType.Identity Then
                Return False
            End If

            commonValue = Nothing
            commonStatus = Nothing

            ' The first row sets the reference status and value; any later row that differs in
            ' either ends the scan with False.
            For Each row As RowView In rows
                rowCell = row.Cells(column.DefaultIdentity.Key)
                If isFirstRow Then
                    isFirstRow = False
                    commonStatus = rowCell.Status
                    If commonStatus = CellStatus.NonEmpty Then
                        commonValue = rowCell.Value
                    End If
                ElseIf rowCell.Status <> commonStatus Then
                    Return False
                ElseIf commonStatus = CellStatus.NonEmpty AndAlso Not (rowCell.Value = commonValue) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' A column qualifies only if it is a non-reference Sum column whose default identity key
        ''' is among the filtered-in columns of every bucket's table. Each table is read from the
        ''' bucket's first row. An empty bucket collection yields True for any qualifying column.
        ''' </summary>
        Private Function IsColumnInAllBuckets(buckets As RowViewBucketCollection, column As ColumnView) As Boolean
            Dim found As Boolean
            Dim table As TableView

            ' Reference columns and columns that are not summed fail before any bucket is checked.
            If column.IsReferenceColumn Then
                Return False
            End If

            If column.AggregationType <> AggregationType.Sum Then
                Return False
            End If

            For Each rowBucket As RowViewBucket In buckets.Items
                found = False
                table = rowBucket.First.Table
                For Each tableColumn As ColumnView In table.FilteredInColumns
                    If tableColumn.DefaultIdentity.Key = column.DefaultIdentity.Key Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Produces tab-separated text for the rows behind the objects selected in the component's
        ''' current viewport, using only summable columns shared by every table involved.
        ''' Non-measure columns come first, then an optional Count, then measure columns. Every
        ''' field, the last included, is followed by a tab. An empty string is returned when there
        ''' is no bucket, no selection, no mother rows, or no common column.
        ''' </summary>
        Friend Function AddtInfoIn(showHeader As Boolean, groupEqualRows As Boolean, component As I3DComponent, manager As BucketManager) As String

            Dim returnStr As String = ""

            Dim valueCell As Cell
            Dim firstRow As RowView = Nothing
            Dim currentmodelcolumn As ColumnView
            Dim coll As RowViewCollection = Nothing
            Dim outputCells As String
            Dim cellExportDoc As StringBuilder
            Dim rowBuckets As RowViewBucketCollection
            Dim measureColumn As MeasureValueColumnBase

            Dim viewportLevelForOpenUnpinned As Integer
            Dim selectionBucket As Bucket3D = Nothing
            Dim boolFirst As Boolean = True
            Dim boolFirstRow As Boolean
            Dim boolAdded As Boolean

            Dim identityColl As New List(Of IdentityBase)
            Dim colIdentityColl As New List(Of IdentityBase)
            Dim newBucketSelectRows As List(Of RowViewBucket)

            ' The same tab string serves as the separator after each header and value field.
            outputCells = ControlChars.Tab

            ' The current viewport number is the key used to find that viewport's selection bucket
            ' in the manager.
            viewportLevelForOpenUnpinned = component.getCurrentViewport()
            If Not manager.TryGetBucket(viewportLevelForOpenUnpinned, selectionBucket) Then
                Return String.Empty
            End If

            If Not selectionBucket.HasSelectedObjects() Then
                Return String.Empty
            End If

            If Not selectionBucket.TryGetMotherRowsForSelected(coll) Then
                Return String.Empty
            End If

            ' Grouping by table lets the loop below intersect the column sets table by table.
            rowBuckets = modView.GetRowBucketsByTable(coll)

            'Collects the summable columns that all tables have in common
            For Each rvBucket As RowViewBucket In rowBuckets.Items
                ' The first table gives the starting set: its distinct non-reference Sum columns.
                ' Each later table keeps only identities it also has, so the final order follows
                ' the last table's column order.
                If boolFirst Then
                    For Each col As ColumnView In rvBucket.First.Table.FilteredInColumns
                        If Not col.IsReferenceColumn AndAlso col.AggregationType = AggregationType.Sum AndAlso Not colIdentityColl.Contains(col.DefaultIdentity) Then
                            colIdentityColl.Add(col.DefaultIdentity)
                        End If
                    Next
                    boolFirst = False
                    ' With one table the starting set is final; the loop would end here in any
                    ' case.
                    If rowBuckets.Count < 2 Then
                        Exit For
                    End If
                Else
                    For Each col As ColumnView In rvBucket.First.Table.FilteredInColumns
                        If Not col.IsReferenceColumn AndAlso col.AggregationType = AggregationType.Sum AndAlso colIdentityColl.Contains(col.DefaultIdentity) Then
                            identityColl.Add(col.DefaultIdentity)
                        End If
                    Next
                    ' The list is swapped through identityColl so colIdentityColl is not changed
                    ' while it is being read.
                    colIdentityColl.Clear()
                    For Each id As IdentityBase In identityColl
                        colIdentityColl.Add(id)
                    Next
                    identityColl.Clear()
                End If
            Next

            ' No summable column shared by all tables means there is nothing to export.
            If colIdentityColl.Count <= 0 Then
                Return String.Empty
            End If

            cellExportDoc = New StringBuilder

            'Creates the column header
            If showHeader Then
                ' Header names and measure units are taken from the first row's table, even when
                ' several tables are involved.
                firstRow = coll.First

                For Each coldbid As IdentityBase In colIdentityColl
                    currentmodelcolumn = firstRow.Table.FilteredInColumns(coldbid)
                    ' The header has two passes: non-measure columns first, then measure columns
                    ' with their unit symbol in brackets. This matches the order of the values
                    ' written below.
                    If currentmodelcolumn.ColumnType <> ColumnType.MeasureValue Then
                        cellExportDoc.Append(String.Format("{0}", currentmodelcolumn.Name))
                        cellExportDoc.Append(outputCells)
                    End If
                Next

                ' "Count" sits between the two column groups, which is where the grouped rows put
                ' their group size.
                If groupEqualRows Then
                    cellExportDoc.Append(String.Format("{0}", "Count"))
                    cellExportDoc.Append(outputCells)
                End If

                For Each coldbid As IdentityBase In colIdentityColl
                    currentmodelcolumn = firstRow.Table.FilteredInColumns(coldbid)
                    If currentmodelcolumn.ColumnType = ColumnType.MeasureValue Then
                        measureColumn = CType(currentmodelcolumn.ModelColumn, MeasureValueColumnBase)
                        If measureColumn.Unit Is Nothing Then
                            cellExportDoc.Append(String.Format("{0}", currentmodelcolumn.Name))
                        Else
                            cellExportDoc.Append(String.Format("{0} ({1})", currentmodelcolumn.Name, measureColumn.Unit.UnitSymbol))
                        End If
                        cellExportDoc.Append(outputCells)
                    End If
                Next

                cellExportDoc.AppendLine()
            End If

            ' Each row joins the first group whose first row IsEqualExisting judges equal;
            ' otherwise it starts a new group. Comparing only against group heads keeps the groups
            ' stable in input order.
            If groupEqualRows Then
                newBucketSelectRows = New List(Of RowViewBucket)
                boolFirstRow = True

                For Each bmrobj As RowView In coll
                    If boolFirstRow Then
                        Dim newBucket As New RowViewBucket("")
                        newBucket.Add(bmrobj)
                        newBucketSelectRows.Add(newBucket)
                        boolFirstRow = False
                    Else
                        boolAdded = False

                        ' The test is made only against each group's first row, not against every
                        ' member.
                        For Each currentBucket As RowViewBucket In newBucketSelectRows
                            If IsEqualExisting(bmrobj, currentBucket.First) Then
                                currentBucket.Add(bmrobj)
                                boolAdded = True
                                Exit For
                            End If
                        Next

                        If Not boolAdded Then
                            Dim newBucket As New RowViewBucket("")
                            newBucket.Add(bmrobj)
                            newBucketSelectRows.Add(newBucket)
                        End If
                    End If
                Next

                ' One output line per group. Non-measure values come from the group's first row,
                ' which is possible because all members share them.
                For Each rnewb As RowViewBucket In newBucketSelectRows
                    firstRow = rnewb.First

                    For Each dbid As IdentityBase In colIdentityColl
                        currentmodelcolumn = firstRow.Table.FilteredInColumns(dbid)
                        If currentmodelcolumn.ColumnType <> ColumnType.MeasureValue Then
                            valueCell = firstRow.Cells(dbid.Key)
                            cellExportDoc.Append(String.Format("{0}", AnalyseValueUnit(currentmodelcolumn, valueCell.Status, valueCell.Value)))
                            cellExportDoc.Append(outputCells)
                        End If
                    Next

                    ' The group size, for example 3 when three matching rows were merged.
                    cellExportDoc.Append(String.Format("{0}", rnewb.Count))
                    cellExportDoc.Append(outputCells)

                    For Each dbid As IdentityBase In colIdentityColl
                        currentmodelcolumn = firstRow.Table.FilteredInColumns(dbid)
                        If currentmodelcolumn.ColumnType = ColumnType.MeasureValue Then
                            ' CalculateSum stores the column total in the bucket's Sum. It is
                            ' rounded to two decimals with Math.Round's default to-even midpoint
                            ' rule. For example, volumes 1.234, 2.0 and 0.5 sum to 3.734 and print
                            ' as 3.73, with no unit conversion.
                            rnewb.CalculateSum(currentmodelcolumn.Key)
                            cellExportDoc.Append(String.Format("{0}", Math.Round(rnewb.Sum, 2).ToString))
                            cellExportDoc.Append(outputCells)
                        End If
                    Next

                    cellExportDoc.AppendLine()
                Next
            Else
                'Reads out the cell values
                For Each rowObj As RowView In coll
                    ' Without grouping, every row gets its own line, and measure values are
                    ' formatted through AnalyseValueUnit instead of being summed.
                    For Each dbid As IdentityBase In colIdentityColl
                        currentmodelcolumn = rowObj.Table.FilteredInColumns(dbid)
                        If currentmodelcolumn.ColumnType <> ColumnType.MeasureValue Then
                            valueCell = rowObj.Cells(dbid.Key)
                            cellExportDoc.Append(String.Format("{0}", AnalyseValueUnit(currentmodelcolumn, valueCell.Status, valueCell.Value)))
                            cellExportDoc.Append(outputCells)
                        End If
                    Next

                    ' Columns are resolved in each row's own table here. This works only because
                    ' the identities were limited to columns present in every table.
                    For Each dbid As IdentityBase In colIdentityColl
                        currentmodelcolumn = rowObj.Table.FilteredInColumns(dbid)
                        If currentmodelcolumn.ColumnType = ColumnType.MeasureValue Then
                            valueCell = rowObj.Cells(dbid.Key)
                            cellExportDoc.Append(String.Format("{0}", AnalyseValueUnit(currentmodelcolumn, valueCell.Status, valueCell.Value)))
                            cellExportDoc.Append(outputCells)
                        End If
                    Next

                    cellExportDoc.AppendLine()
                Next
            End If

            returnStr = cellExportDoc.ToString
            Return returnStr
        End Function

        ''' <summary>
        ''' Two rows count as equal for grouping when they are distinct rows of the same table and
        ''' agree on every filtered-in column except geometry, identity and measure-value columns.
        ''' Measure values are left out because they are summed per group.
        ''' </summary>
        Private Function IsEqualExisting(v1 As RowView, v2 As RowView) As Boolean
            Dim cell1 As Cell
            Dim cell2 As Cell

            ' Rows from different tables never share a group.
            If Not (v1.Table.Key = v2.Table.Key) Then
                Return False
            End If

            ' The same row compared with itself returns False, so a row listed twice gets its own
            ' group instead of merging.
            If v1.Key = v2.Key Then
                Return False
            End If

            For Each col As ColumnView In v1.Table.FilteredInColumns
                ' Measure values may differ inside a group, since AddtInfoIn totals them rather
                ' than printing them per row.
                If col.ColumnType = ColumnType.Geometry OrElse col.ColumnType = ColumnType.Identity OrElse col.ColumnType = ColumnType.MeasureValue Then
                    Continue For
                End If

                cell1 = v1.Cells(col.Key)
                cell2 = v2.Cells(col.Key)

                ' Status must match first. Values are compared only when both cells are NonEmpty,
                ' so two empty cells count as equal.
                If cell1.Status <> cell2.Status Then
                    Return False
                End If

                If cell1.Status = CellStatus.NonEmpty AndAlso Not (cell1.Value = cell2.Value) Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns a (display value, unit symbol) pair. A cell that is not NonEmpty gives
        ''' "&lt;Status&gt;" with the column's own unit symbol. A measure value is shown in the
        ''' model's preferred user unit unless the column overrides its unit. Non-measure values
        ''' return their text with an empty unit.
        ''' </summary>
        Private Function GetCellValueString(colMValue As ColumnView, status As CellStatus, cellValue As CellValueBase) As Tuple(Of String, String)
            Dim mv As CellValues.MeasureValue
            Dim modelcolumn As MeasureValueColumnBase
            Dim preferredUnit As UnitDefinitionBase = Nothing
            Dim sourceUnit As UnitDefinitionBase

            Dim displayValue As String = String.Empty
            ' The status name in angle brackets shows why no value exists, and the column's unit
            ' symbol is still returned when it has one.
            If Not status = CellStatus.NonEmpty Then

                Dim displayStatus As String = String.Format("<{0}>", status.ToString)
                If TypeOf colMValue.ModelColumn Is MeasureValueColumnBase Then
                    Return New Tuple(Of String, String)(displayStatus, DirectCast(colMValue.ModelColumn, MeasureValueColumnBase).UnitSymbol)
                Else
                    Return New Tuple(Of String, String)(displayStatus, String.Empty)
                End If
            Else
                If TypeOf cellValue Is CellValues.MeasureValue Then
                    mv = DirectCast(cellValue, CellValues.MeasureValue)
                    modelcolumn = CType(colMValue.ModelColumn, MeasureValueColumnBase)
                    ' A measure column without a unit shows the raw number, and preferredUnit
                    ' stays Nothing, so the unit part is empty.
                    If modelcolumn.Unit Is Nothing Then
                        displayValue = mv.Value.ToString
                    Else
                        ' An override pins the column's own unit, so no conversion happens.
                        If modelcolumn.HasUnitOverride Then
                            sourceUnit = modelcolumn.Unit
                            preferredUnit = sourceUnit
                        Else
                            sourceUnit = modelcolumn.Unit
                            ' The user's preferred unit for the same unit type, such as length or
                            ' volume, is looked up from the model's user units.
                            preferredUnit = modelcolumn.Model.UserUnits.GetUserUnitResolved(sourceUnit.UnitType)
                        End If

                        Dim convertedValue As Double
                        ' The test uses reference identity, so conversion is skipped only when
                        ' both refer to the same unit instance.
                        If sourceUnit Is preferredUnit Then
                            convertedValue = mv.Value
                        Else
                            convertedValue = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(mv.Value, sourceUnit, preferredUnit)
                        End If
                        ' The value is rounded according to the display unit, and the returned
                        ' symbol is that unit's symbol.
                        displayValue = Belritro.Simplebim.Developer.Core.Application.UnitUtility.GetRoundedValue(convertedValue, preferredUnit).ToString
                    End If
                Else
                    displayValue = cellValue.ToString
                End If

                If preferredUnit IsNot Nothing Then
                    Return New Tuple(Of String, String)(displayValue, preferredUnit.UnitSymbol)
                Else
                    Return New Tuple(Of String, String)(displayValue, String.Empty)
                End If

            End If

        End Function

        ''' <summary>
        ''' Formats a single cell for the export. A status other than NonEmpty gives
        ''' "&lt;Status&gt;". A measure value in a column with a unit uses the MeasureValue's own
        ''' text; without a unit, it uses the bare Double. Any other value uses its ToString.
        ''' </summary>
        Private Function AnalyseValueUnit(colndividual As ColumnView, status As CellStatus, cellValue As CellValueBase) As String
            Dim mvCellValue As CellValues.MeasureValue
            Dim dblCellValue As Double

            'Status is not Nonempty
            If status <> CellStatus.NonEmpty Then
                Return String.Format("<{0}>", status.ToString)
            End If

            If TypeOf cellValue Is CellValues.MeasureValue Then
                mvCellValue = DirectCast(cellValue, CellValues.MeasureValue)

                'Unit is not nothing
                If CType(colndividual.ModelColumn, MeasureValueColumnBase).Unit IsNot Nothing Then
                    ' The column must be a MeasureValueColumnBase here; the cast is not guarded.
                    Return mvCellValue.ToString
                End If

                ' Double.ToString follows the current culture, so the decimal separator depends on
                ' the machine's settings.
                dblCellValue = mvCellValue.Value
                Return dblCellValue.ToString
            Else
                Return cellValue.ToString
            End If
        End Function

        ''' <summary>
        ''' Joins the column name and its default identity's source key with a period, for example
        ''' "Volume" and "Qto" give "Volume.Qto".
        ''' </summary>
        Friend Shared Function GetQualifiedColumnName(column As ColumnView) As String
            Return String.Format("{0}{1}{2}", column.Name, ".", column.DefaultIdentity.SourceKey)
        End Function

        ''' <summary>
        ''' Returns the text before the first period, or the whole name when there is none. Turning
        ''' "Volume.Qto" into "Volume" undoes GetQualifiedColumnName only when the column name
        ''' itself has no period.
        ''' </summary>
        Friend Shared Function extractColumnNameAndTargetColumnName(name As String) As String

            If name.Contains(".") Then
                Return name.Substring(0, name.IndexOf("."))
            Else
                Return name
            End If

        End Function


    End Class

End Namespace
