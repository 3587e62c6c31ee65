' Copies a value from a source column into a target column for a set of rows, optionally taking
' the source value from a row reached through row references rather than the same row. Each row's
' old target value is grouped so that the change can be reverted with one SetCellValues per
' distinct old value, plus one that clears the rows that were empty before. String values can be
' cut down by a regular expression before they are written.
Imports System.Text.RegularExpressions
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace Commands

    Public NotInheritable Class CopyCellValues
        Inherits CopyValuesBase

#Region "Properties"

        ''' <summary>
        ''' Identity of the reference column to follow from each row; when Nothing, the source cell
        ''' is read from the row itself.
        ''' </summary>
        Private _columnIdentityFrom As IdentityBase
        Private _referenceIdentity As IdentityBase

        Public ReadOnly Property ColumnIdentityFrom() As IdentityBase
            Get
                Return _columnIdentityFrom
            End Get
        End Property

        ''' <summary>
        ''' When set, reference following stops at the first referenced row in this table;
        ''' _referencingColumns being True keeps following past a matching row.
        ''' </summary>
        Private _referencingTable As Table
        Private _referencingColumns As Boolean


#End Region


#Region "Constructors, Destructors and Factory Methods"

        ''' <summary>
        ''' Leaves ColumnIdentityFrom unset, so Execute needs the other constructor to find a source
        ''' column.
        ''' </summary>
        Public Sub New(table As Table, rows As IEnumerable(Of Row), columnIdentityTo As IdentityBase)
            MyBase.New(table, rows, columnIdentityTo)
        End Sub


        Public Sub New(table As Table, rows As IEnumerable(Of Row), columnIdentityFrom As IdentityBase, columnIdentityTo As IdentityBase, copyEmptyValues As Boolean, overwriteNonEmptyValues As Boolean, regularExpression As String)
            MyBase.New(table, rows, columnIdentityTo, copyEmptyValues, overwriteNonEmptyValues, regularExpression)
            _columnIdentityFrom = columnIdentityFrom
        End Sub


#End Region


#Region "Methods"

        ''' <summary>
        ''' Execute calls Prepare first, so ActualRows and ColumnTo are ready before the loop. It
        ''' returns True on every path, even when no cell changed.
        ''' </summary>
        Friend Function Execute(context As CommandContext) As Boolean
            Dim valueTo As CellValueBase = Nothing
            Dim referencedRows As RowCollection = Nothing
            Dim referencedColumn As ColumnBase = Nothing
            Dim columnFrom As ColumnBase = Nothing
            Dim emptyRows As RowCollection = Nothing
            Prepare(context)
            ' Maps each distinct old target value to the rows that held it, so undo restores each
            ' group with one command.
            Dim subCommands As New Dictionary(Of CellValueBase, RowCollection)
            For Each actualRow As Row In ActualRows
                Dim cellTo As Cell = actualRow.Cells(ColumnTo.Key)
                Dim oldValue As CellValueBase
                If cellTo.HasNonEmptyValue Then
                    oldValue = CType(cellTo.Value, CellValueBase)
                Else
                    oldValue = Nothing
                End If
                Dim canCopy As Boolean
                ' Rows whose target already holds a value are skipped unless overwriting is
                ' allowed; empty targets are always candidates.
                If OverwriteNonEmptyValues Then
                    canCopy = True
                ElseIf oldValue IsNot Nothing Then
                    canCopy = False
                Else
                    canCopy = True
                End If
                If Not canCopy Then
                    Continue For
                End If
                Dim cellFrom As Cell = Nothing
                If _referenceIdentity IsNot Nothing Then
                    Dim currentRow As Row = actualRow
                    Dim targetRow As Row = Nothing
                    Dim found As Boolean
                    ' Walks the reference chain one hop at a time, always taking the first
                    ' referenced row. It ends when the reference column is missing, nothing is
                    ' referenced, or a row is accepted.
                    Do
                        If Not currentRow.Table.Columns.Contains(_referenceIdentity.Key) Then
                            Exit Do
                        End If
                        If Not currentRow.Helper.TryGetReferencedRows(_referenceIdentity, referencedRows) Then
                            Exit Do
                        End If
                        If referencedRows.Count = 0 Then
                            Exit Do
                        End If
                        currentRow = referencedRows.First
                        ' Without a table filter, the first hop wins. In the filtered table,
                        ' targetRow is remembered, but the walk only stops there when
                        ' _referencingColumns is False.
                        If _referencingTable Is Nothing Then
                            targetRow = currentRow
                            found = True
                        ElseIf currentRow.Table Is _referencingTable Then
                            targetRow = currentRow
                            If Not _referencingColumns Then
                                found = True
                            Else
                                found = False
                            End If
                        Else
                            found = False
                        End If
                    Loop Until found
                    cellFrom = Nothing
                    ' The source column must exist in the referenced row's table and share
                    ' ColumnTo's aggregation type; otherwise the row is skipped.
                    If targetRow IsNot Nothing AndAlso targetRow.Table.Columns.TryGetValue(_columnIdentityFrom.Key, referencedColumn) AndAlso referencedColumn.AggregationType = ColumnTo.AggregationType Then
                        cellFrom = targetRow.Cells(referencedColumn.Key)
                        columnFrom = referencedColumn
                    End If
                Else
                    ' Same-row copy, with the same aggregation-type match between source and
                    ' target columns.
                    If Table.Columns.TryGetValue(ColumnIdentityFrom.Key, columnFrom) AndAlso ColumnTo.AggregationType = columnFrom.AggregationType Then
                        cellFrom = actualRow.Cells(columnFrom.Key)
                    End If
                End If
                If cellFrom Is Nothing Then
                    Continue For
                End If
                If cellFrom.HasNonEmptyValue Then
                    ' The regex applies only for single-valued string-to-string copies; every
                    ' other case goes through ModelHelper conversion.
                    If HasRegularExpression AndAlso columnFrom.ColumnType = ColumnType.String AndAlso ColumnTo.ColumnType = ColumnType.String AndAlso columnFrom.AggregationType = AggregationType.Single Then
                        Dim text As String = CType(cellFrom.Value, StringValue).Value
                        Dim match As Match = Regex.Match(text, RegularExpression)
                        If match.Success Then
                            ' One group means no capture, so the whole match is used. For example,
                            ' "A(\d+)" on "A12" has two groups and yields "12". With more capture
                            ' groups, nothing is copied.
                            If match.Groups.Count = 1 Then
                                valueTo = New StringValue(match.Value)
                            ElseIf match.Groups.Count = 2 Then
                                valueTo = New StringValue(match.Groups(1).Value)
                            Else
                                valueTo = Nothing
                            End If
                        Else
                            valueTo = Nothing
                        End If
                    ElseIf Not ModelHelper.TryConvertSingleCellValue(cellFrom, ColumnTo, valueTo) Then
                        valueTo = Nothing
                    End If
                Else
                    valueTo = Nothing
                End If
                If valueTo IsNot Nothing Then
                    ' Adding under an existing key replaces the target value; the old value was
                    ' captured earlier for undo.
                    actualRow.Cells.Add(ColumnTo.Key, valueTo)
                    If oldValue IsNot Nothing Then
                        If Not subCommands.ContainsKey(oldValue) Then
                            subCommands.Add(oldValue, New RowCollection)
                        End If
                        subCommands(oldValue).Add(actualRow)
                    Else
                        ' Rows that were empty before get their own undo group, restored with a
                        ' Nothing value.
                        If emptyRows Is Nothing Then
                            emptyRows = New RowCollection
                        End If
                        emptyRows.Add(actualRow)
                    End If
                ElseIf oldValue IsNot Nothing Then
                    ' An empty or unconvertible source clears a non-empty target only when
                    ' CopyEmptyValues is set; otherwise the old value is kept and no undo entry is
                    ' made.
                    If CopyEmptyValues Then
                        actualRow.Cells.Remove(ColumnTo.Key)
                        If Not subCommands.ContainsKey(oldValue) Then
                            subCommands.Add(oldValue, New RowCollection)
                        End If
                        subCommands(oldValue).Add(actualRow)
                    End If
                End If
            Next
            ' The undo is built only after all rows are changed, from the groups collected in the
            ' loop.
            CreateUndo()
            For Each item In subCommands
                ' Undoing sets the group's old value back into ColumnTo for exactly the rows that
                ' had it.
                Dim command = New SetCellValues(ColumnTo, item.Value, item.Key)
                AddUndoCommand(command)
            Next
            If emptyRows IsNot Nothing Then
                Dim command = New SetCellValues(ColumnTo, emptyRows, Nothing)
                AddUndoCommand(command)
            End If
            Return True
        End Function

#End Region

    End Class

End Namespace
