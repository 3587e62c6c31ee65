' Sets or clears one Boolean column on a set of rows and records how to put the old values back.
' The constructors only pass the column-and-row targeting, or the find criteria, to the base class
' and store the value to write. CreateCommands then walks the prepared rows and writes or removes
' each cell. It groups the changed rows by the value they held before. Each group becomes a new
' SetCellValuesBoolean in the undo group.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands

    Public NotInheritable Class SetCellValuesBoolean
        Inherits SetCellValuesBase

        ''' <summary>
        ''' Every constructor keeps the same value; Nothing means the cell is to be emptied rather
        ''' than set.
        ''' </summary>
        Sub New(ByVal column As ColumnBase, ByVal rows As IEnumerable(Of Row), ByVal value As Boolean?)

            MyBase.New(column, rows)
            Me._value = value

        End Sub

        Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal rows As RowCollection, ByVal value As Boolean?)

            MyBase.New(table, columnIdentity, rows)
            Me._value = value

        End Sub

        Sub New(ByVal column As ColumnBase, ByVal row As Row, ByVal value As Boolean?)

            MyBase.New(column, row)
            Me._value = value

        End Sub

        Sub New(ByVal table As Table, ByVal columnIdentity As IdentityBase, ByVal row As Row, ByVal value As Boolean?)

            MyBase.New(table, columnIdentity, row)
            Me._value = value

        End Sub

        ''' <summary>
        ''' Here the rows are chosen by the base class from a string match on another column, not
        ''' passed in.
        ''' </summary>
        Sub New(table As Table, setColumnIdentity As IdentityBase, findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As Boolean?)

            MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            Me._value = setValue

        End Sub

        Sub New(ByVal setColumn As ColumnBase, ByVal rows As IEnumerable(Of Row), findColumnIdentity As IdentityBase, findOperator As StringOperator, findCaseSensitive As Boolean, findValue As String, setValue As Boolean?)

            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            Me._value = setValue

        End Sub

        Dim _value As Boolean?
        Public ReadOnly Property SetValue As Boolean?
            Get
                Return Me._value
            End Get
        End Property

        ''' <summary>
        ''' Returns False when no cell changed, and then creates no undo group.
        ''' </summary>
        Friend Overrides Function CreateCommands(ByVal rowMap As Dimensionality.Row) As Boolean
            Dim nullGroup As RowCollection = Nothing
            Dim column As ColumnBase = Me.Table.Columns(Me.SetColumnIdentity.Key)
            Dim changed As Boolean
            Dim cell As Cell
            Dim currentValue As Boolean?
            Dim newCommand As SetCellValuesBoolean
            Dim groups As Dictionary(Of Boolean, RowCollection)
            ' Me.Rows is read only after PrepareRows has been given the row map and model.
            Me.PrepareRows(rowMap, Me.Model)
            groups = New Dictionary(Of Boolean, RowCollection)
            For Each row As Row In Me.Rows
                ' Rows of another table have no cell in this column and are skipped.
                If row.Table Is column.Table Then
                    changed = False
                    cell = row.Cells(column)
                    ' An empty cell counts as null, so the comparison below works on Boolean?
                    ' throughout.
                    If cell.HasNonEmptyValue Then
                        currentValue = DirectCast(cell.Value, BooleanValue).Value
                    Else
                        currentValue = Nothing
                    End If
                    If currentValue.HasValue Then
                        If Me.SetValue.HasValue Then
                            ' Both sides have values here, so this is a plain Boolean comparison;
                            ' an equal value is left alone and not recorded.
                            If Not currentValue = Me.SetValue Then
                                row.Cells.Add(column.Key, Me.SetValue.Value)
                                changed = True
                            End If
                        Else
                            ' A Nothing set value clears the cell by removing it.
                            row.Cells.Remove(column.Key)
                            changed = True
                        End If
                    Else
                        If Me.SetValue.HasValue Then
                            row.Cells.Add(column.Key, Me.SetValue.Value)
                            changed = True
                        End If
                    End If
                    ' Changed rows are grouped by the value they held before, so one command per
                    ' old value can restore them.
                    If changed Then
                        If currentValue.HasValue Then
                            If Not groups.ContainsKey(currentValue.Value) Then
                                groups.Add(currentValue.Value, New RowCollection)
                            End If
                            groups(currentValue.Value).Add(row)
                        Else
                            If nullGroup Is Nothing Then
                                nullGroup = New RowCollection
                            End If
                            nullGroup.Add(row)
                        End If
                    End If
                End If
            Next
            ' This is reached only when both groups are empty, meaning nothing was written.
            If groups.Count = 0 Then
                If nullGroup Is Nothing Then
                    Return False
                End If
            End If
            Me.CreateUndoGroup()
            ' Example: A True, B False, C empty, set value True. A is untouched. B lands in the
            ' False group and C in the null group, so the undo group gets "set False on B" and
            ' "set Nothing on C".
            For Each groupKey In groups
                newCommand = New SetCellValuesBoolean(column, groupKey.Value, groupKey.Key)
                Me.UndoGroup.Commands.Add(newCommand)
            Next
            If Not nullGroup Is Nothing Then
                ' A Nothing value makes the restoring command remove the cells that were added to
                ' previously empty rows.
                newCommand = New SetCellValuesBoolean(column, nullGroup, Nothing)
                Me.UndoGroup.Commands.Add(newCommand)
            End If
            Return True
        End Function

    End Class

End Namespace
