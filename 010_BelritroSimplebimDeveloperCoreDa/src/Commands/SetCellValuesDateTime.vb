' Writes one nullable date into a single column across a set of rows and records how to put back
' what each row held before. The constructors hand either explicit rows or a find criterion to the
' base class and keep the date to write. Execute skips rows from other tables and touches a cell
' only when the new value differs from the old one. It groups the changed rows by their previous
' date, then fills an undo group with reverse commands of this same type.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
    ''' <summary>
    ''' A command that sets the same cell value for a list of selected rows.
    ''' </summary>
    Public NotInheritable Class SetCellValuesDateTime
        Inherits SetCellValuesBase

        ''' <summary>
        ''' The date to write; Nothing means the cell is removed rather than given an empty value.
        ''' </summary>
        Private z_setValue As Date?

        Public Sub New(column As ColumnBase, rows As IEnumerable(Of Row), value As Date?)
            MyBase.New(column, rows)
            z_setValue = value
        End Sub

        Public Sub New(table As Table, columnIdentity As IdentityBase, rows As RowCollection, value As Date?)
            MyBase.New(table, columnIdentity, rows)
            z_setValue = value
        End Sub


        Public Sub New(column As ColumnBase, row As Row, value As Date?)
            MyBase.New(column, row)
            z_setValue = value
        End Sub


        Public Sub New(
                      table As Table,
                      columnIdentity As IdentityBase,
                      row As Row,
                      value As Date?)
            MyBase.New(table, columnIdentity, row)
            z_setValue = value
        End Sub

        ''' <summary>
        ''' Rows are not passed in here. The base class picks them by comparing findColumnIdentity's
        ''' values with findValue using findOperator and findCaseSensitive.
        ''' </summary>
        Public Sub New(
                      table As Table,
                      setColumnIdentity As IdentityBase,
                      findColumnIdentity As IdentityBase,
                      findOperator As Query.StringOperator,
                      findCaseSensitive As Boolean,
                      findValue As String,
                      setValue As Date?)
            MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            z_setValue = setValue
        End Sub


        Public Sub New(
                      setColumn As ColumnBase,
                      rows As IEnumerable(Of Row),
                      findColumnIdentity As IdentityBase,
                      findOperator As Query.StringOperator,
                      findCaseSensitive As Boolean,
                      findValue As String,
                      setValue As Date?)
            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            z_setValue = setValue
        End Sub

        Public ReadOnly Property SetValue As Date?
            Get
                Return z_setValue
            End Get
        End Property

        ''' <summary>
        ''' Returns False and creates no undo group when no row changed; otherwise returns True once
        ''' the reverse commands are registered.
        ''' </summary>
        Friend Overrides Function Execute(rowTracker As RowTracker) As Boolean
            Dim changedRows As Query.RowCollection = Nothing

            ' cache column object
            Dim column As ColumnBase = Table.Columns(SetColumnIdentity.Key)

            UpdateItemReferences(rowTracker, Model)

            ' Maps each previous date to the rows that held it. For example, three changed rows
            ' where two held the same date give two entries, and so two reverse commands.
            Dim valueMap As New Dictionary(Of Date, RowCollection)

            For Each row In Rows

                ' Rows that belong to a different table than the column are skipped without error.
                If row.Table Is column.Table Then

                    Dim changed = False

                    Dim oldValue As Date?
                    Dim cell = row.Cells(column)
                    If cell.HasNonEmptyValue Then
                        ' The cast assumes every non-empty cell in this column holds a
                        ' DateTimeValue.
                        oldValue = DirectCast(cell.Value, DateTimeValue).Value
                    Else
                        oldValue = Nothing
                    End If

                    ' update rows
                    '
                    If oldValue.HasValue Then
                        If SetValue.HasValue Then
                            ' An equal value leaves the row unchanged, so it is kept out of the
                            ' undo record.
                            If Not oldValue = SetValue Then
                                row.Cells.Add(column.Key, New DateTimeValue(SetValue.Value))
                                changed = True
                            End If
                        Else
                            ' Setting Nothing clears a cell that had a date.
                            row.Cells.Remove(column.Key)
                            changed = True
                        End If
                    Else
                        If SetValue.HasValue Then
                            row.Cells.Add(column.Key, New DateTimeValue(SetValue.Value))
                            changed = True
                        End If
                    End If

                    ' remember changed rows by their old value
                    '
                    If changed Then
                        If oldValue.HasValue Then
                            If Not valueMap.ContainsKey(oldValue.Value) Then
                                valueMap.Add(oldValue.Value, New Query.RowCollection())
                            End If
                            valueMap(oldValue.Value).Add(row)
                        Else
                            ' The collection is created only when a previously empty cell gets a
                            ' date, so it stays Nothing otherwise, and the check below relies on
                            ' that.
                            If changedRows Is Nothing Then
                                changedRows = New Query.RowCollection()
                            End If
                            changedRows.Add(row)
                        End If
                    End If

                End If

            Next

            If valueMap.Count = 0 AndAlso changedRows Is Nothing Then
                Return False
            End If

            ' update UndoGroup
            CreateUndoGroup()

            For Each pair In valueMap
                ' Each reverse command writes the old date back to exactly the rows that held it.
                Dim c = New SetCellValuesDateTime(column, pair.Value, pair.Key)
                UndoGroup.Commands.Add(c)
            Next

            If changedRows IsNot Nothing Then
                ' Passing Nothing makes this reverse command clear the cells that were empty
                ' before this run.
                Dim c As CommandBase = New SetCellValuesDateTime(column, changedRows, Nothing)
                UndoGroup.Commands.Add(c)
            End If

            Return True

        End Function
    End Class
End Namespace
