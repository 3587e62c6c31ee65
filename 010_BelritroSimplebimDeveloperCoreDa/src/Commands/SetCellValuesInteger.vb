' Sets one integer column to a given value, or clears it when the value is Nothing, across a set
' of rows, and records how to undo the change. The constructors hand the target column and rows,
' or a find column, operator, case flag and text, to the base class and store the value. Execute
' compares each row's current cell with SetValue and writes or removes the cell only when they
' differ. Changed rows are grouped by their old value, and each group becomes an inverse
' SetCellValuesInteger in an undo group, so an undo restores every row's earlier value or
' emptiness.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands
    Public NotInheritable Class SetCellValuesInteger : Inherits SetCellValuesBase

#Region "Constructors"

        ''' <summary>
        ''' In every overload a value of Nothing means the cell is cleared, not set to zero.
        ''' </summary>
        Public Sub New(ByVal column As DataModel.ColumnBase, ByVal rows As IEnumerable(Of DataModel.Row), ByVal value As System.Nullable(Of Integer))
            MyBase.New(column, rows)
            SetValue = value
        End Sub

        Public Sub New(ByVal table As DataModel.Table, ByVal columnIdentity As Identification.IdentityBase, ByVal rows As IEnumerable(Of DataModel.Row), ByVal value As System.Nullable(Of Integer))
            MyBase.New(table, columnIdentity, rows)
            SetValue = value
        End Sub

        Public Sub New(ByVal column As DataModel.ColumnBase, ByVal row As DataModel.Row, ByVal value As System.Nullable(Of Integer))
            MyBase.New(column, row)
            SetValue = value
        End Sub

        Public Sub New(ByVal table As DataModel.Table, ByVal columnIdentity As Identification.IdentityBase, ByVal row As DataModel.Row, ByVal value As System.Nullable(Of Integer))
            MyBase.New(table, columnIdentity, row)
            SetValue = value
        End Sub

        ''' <summary>
        ''' This overload and the next one give the base class a find column, operator, case flag
        ''' and text in place of an explicit row list.
        ''' </summary>
        Public Sub New(ByVal table As DataModel.Table, ByVal setColumnIdentity As Identification.IdentityBase, ByVal findColumnIdentity As Identification.IdentityBase, findOperator As Query.StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, ByVal value As System.Nullable(Of Integer))
            MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            SetValue = value
        End Sub

        Public Sub New(ByVal setColumn As DataModel.ColumnBase, ByVal rows As IEnumerable(Of DataModel.Row), ByVal findColumnIdentity As Identification.IdentityBase, findOperator As Query.StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, ByVal value As System.Nullable(Of Integer))
            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            SetValue = value
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Nothing makes Execute remove the cell instead of writing a value.
        ''' </summary>
        Public ReadOnly Property SetValue As System.Nullable(Of Integer)

#End Region

#Region "Command execution and undo"

        ''' <summary>
        ''' Returns True only when at least one cell changed, and only then is an undo group
        ''' created.
        ''' </summary>
        Friend Overrides Function Execute(rowMap As yWusq4rcEOEhye7n6r.Ld6QB4a3XURJy3Zo8M) As Boolean
            Dim rowsWithoutValue As RowCollection = Nothing
            Dim setColumn As DataModel.ColumnBase = DirectCast(Table.Columns(SetColumnIdentity.Key), DataModel.ColumnBase)

            IMNlgilGHR(rowMap, Model)

            Dim rowsByOldValue As New Dictionary(Of Integer, RowCollection)

            ' Rows whose table is not the set column's table are skipped without error.
            For Each row As DataModel.Row In Rows
                If row.Table Is setColumn.Table Then
                    Dim changed As Boolean = False
                    Dim cell As DataModel.Cell = DirectCast(row.Cells(setColumn), DataModel.Cell)
                    Dim oldValue As System.Nullable(Of Integer)

                    ' An empty cell counts as having no old value, the same as a missing one.
                    If cell.HasNonEmptyValue Then
                        oldValue = DirectCast(cell.Value, IntegerValue).Value
                    Else
                        oldValue = Nothing
                    End If

                    If oldValue.HasValue Then
                        If SetValue.HasValue Then
                            ' Old 5 with set 5 writes nothing and records nothing, so running the
                            ' command twice changes nothing the second time. Old 5 with set 7
                            ' writes 7 and files the row under 5.
                            If Not oldValue = SetValue Then
                                row.Cells.Add(setColumn.Key, SetValue.Value)
                                changed = True
                            End If
                        Else
                            row.Cells.Remove(setColumn.Key)
                            changed = True
                        End If
                    Else
                        ' When the old cell and SetValue are both empty, nothing changes.
                        If SetValue.HasValue Then
                            row.Cells.Add(setColumn.Key, SetValue.Value)
                            changed = True
                        End If
                    End If

                    ' For example, with set value 9, rows A and B holding 3 and row C empty give
                    ' {3: A, B} and rowsWithoutValue C. The undo then sets 3 on A and B and clears
                    ' C.
                    If changed Then
                        If oldValue.HasValue Then
                            If Not rowsByOldValue.ContainsKey(oldValue.Value) Then
                                rowsByOldValue.Add(oldValue.Value, New RowCollection())
                            End If
                            rowsByOldValue(oldValue.Value).Add(row)
                        Else
                            ' This is created only on first use, so Nothing means no previously
                            ' empty row was changed.
                            If rowsWithoutValue Is Nothing Then
                                rowsWithoutValue = New RowCollection()
                            End If
                            rowsWithoutValue.Add(row)
                        End If
                    End If
                End If
            Next

            If rowsByOldValue.Count <> 0 OrElse rowsWithoutValue IsNot Nothing Then
                CreateUndoGroup()

                Dim undoCommand As SetCellValuesInteger
                For Each pair As KeyValuePair(Of Integer, RowCollection) In rowsByOldValue
                    undoCommand = New SetCellValuesInteger(setColumn, pair.Value, New System.Nullable(Of Integer)(pair.Key))
                    UndoGroup.Commands.Add(undoCommand)
                Next

                If rowsWithoutValue IsNot Nothing Then
                    ' The Nothing value makes this undo command remove the cells it had just
                    ' filled.
                    undoCommand = New SetCellValuesInteger(setColumn, rowsWithoutValue, Nothing)
                    UndoGroup.Commands.Add(undoCommand)
                End If

                Return True
            End If

            Return False
        End Function

#End Region

    End Class
End Namespace
