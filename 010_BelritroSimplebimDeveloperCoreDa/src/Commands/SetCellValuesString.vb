Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
    Public NotInheritable Class SetCellValuesString
        Inherits SetCellValuesBase

        Private _setValue As String

#Region "Constructors"
        Public Sub New(column As DataModel.ColumnBase, rows As IEnumerable(Of DataModel.Row), setValue As String)
            MyBase.New(column, rows)
            _setValue = setValue
        End Sub

        Public Sub New(table As DataModel.Table, columnIdentity As IdentityBase, rows As IEnumerable(Of DataModel.Row), setValue As String)
            MyBase.New(table, columnIdentity, rows)
            _setValue = setValue
        End Sub

        ''' <summary>
        ''' Set values of column at all qualified rows 
        ''' </summary>
        ''' <param name="setColumn"></param>
        ''' <param name="rows"></param>
        ''' <param name="findColumnIdentity">Identity that represents column in given rows by which is performed find operation</param>
        ''' <param name="findOperator">String operator of find operation</param>
        ''' <param name="findCaseSensitive">If comparing strings should be case sensitive</param>
        ''' <param name="findValue"></param>
        ''' <param name="setValue"></param>
        Public Sub New(setColumn As DataModel.ColumnBase, rows As IEnumerable(Of DataModel.Row),
                       findColumnIdentity As IdentityBase,
                       findOperator As StringOperator,
                       findCaseSensitive As Boolean,
                       findValue As String,
                       setValue As String)
            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            _setValue = setValue
        End Sub

        ''' <summary>
        ''' Set values of the column with setColumnIdentity in the table's rows that the find operation
        ''' qualifies (as SetCellValuesDouble/Integer do).
        ''' </summary>
        Public Sub New(table As DataModel.Table, setColumnIdentity As IdentityBase,
                       findColumnIdentity As IdentityBase,
                       findOperator As StringOperator,
                       findCaseSensitive As Boolean,
                       findValue As String,
                       setValue As String)
            MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            _setValue = setValue
        End Sub
#End Region

        ''' <summary>
        ''' Null or whitespace-only input reads as empty, so such a value clears the cell instead of
        ''' writing blanks.
        ''' </summary>
        Public ReadOnly Property SetValue As String
            Get
                If String.IsNullOrWhiteSpace(_setValue) Then
                    Return String.Empty
                Else
                    Return _setValue
                End If
            End Get
        End Property

        Friend Overrides Function Execute(rowTracker As RowTracker) As Boolean
            Dim column As DataModel.ColumnBase = Me.Table.Columns(Me.SetColumnIdentity.Key)

            UpdateItemReferences(rowTracker, Me.Model)

            Dim orderedRows As Dictionary(Of String, RowCollection) = New Dictionary(Of String, RowCollection) ' Dictionary of rows that have same value

            For Each row As DataModel.Row In Me.Rows
                ' Rows from other tables are skipped silently.
                If row.Table Is column.Table Then
                    Dim isSet As Boolean = False
                    Dim cell As DataModel.Cell = row.Cells(column)
                    Dim key As String

                    If cell.HasNonEmptyValue Then
                        ' Cells in this column are expected to hold string values. Any other value
                        ' type makes the cast throw.
                        key = DirectCast(cell.Value, DataModel.CellValues.StringValue).Value
                    Else
                        key = String.Empty
                    End If

                    ' An empty cell with an empty value to set needs no change, so the row is not
                    ' recorded.
                    If String.IsNullOrEmpty(key) Then
                        If Not String.IsNullOrEmpty(Me.SetValue) Then
                            row.Cells.Add(column.Key, Me.SetValue)
                            isSet = True
                        End If
                    Else
                        If String.IsNullOrEmpty(Me.SetValue) Then
                            row.Cells.Remove(column.Key)
                            isSet = True
                        ElseIf key <> Me.SetValue Then
                            row.Cells.Add(column.Key, Me.SetValue)
                            isSet = True
                        End If
                    End If

                    If isSet Then
                        ' Rows are grouped by their previous value, not the new one. For example,
                        ' setting "y" where rows A and B held "x" and row C was empty gives two
                        ' groups: "x" with A and B, and empty with C.
                        If Not orderedRows.ContainsKey(key) Then orderedRows.Add(key, New RowCollection)
                        orderedRows(key).Add(row)
                    End If
                End If
            Next

            ' If no change was realized in any cell - new value is the same as old value - then there is no need to create undo commands
            If orderedRows.Count = 0 Then
                Return False
            End If

            ' group will be created only when needed
            Me.CreateUndoGroup()

            ' Create undo command for each original value
            For Each kvp As KeyValuePair(Of String, RowCollection) In orderedRows
                ' Each undo command writes a group's previous value back. An empty key becomes an
                ' empty value, so those rows are cleared again on undo.
                Dim command As SetCellValuesString = New SetCellValuesString(column, kvp.Value, kvp.Key)
                Me.UndoGroup.Commands.Add(command)
            Next

            Return True
        End Function

    End Class
End Namespace
