' Writes one nullable Double into a single column for a set of rows, and records an undo group
' that can put back each row's earlier value. The constructors hand the column and row selection
' to SetCellValuesBase and keep the value to write. Execute looks up the target column, refreshes
' references, and then writes, replaces or removes each cell. It groups the changed rows by their
' old value and queues one inverse SetCellValuesDouble per distinct old value. Rows that were
' empty before get one more inverse command whose value is Nothing.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns

Namespace Commands

    Public NotInheritable Class SetCellValuesDouble
        Inherits SetCellValuesBase


        Public Sub New(
                       column As ColumnBase,
                       rows As IEnumerable(Of Row),
                       value As Double?)


            MyBase.New(column, rows)
            Me.ji = value

        End Sub

        Public Sub New(
                       table As Table,
                       columnIdentity As IdentityBase,
                       rows As IEnumerable(Of Row),
                       value As Double?)
            MyBase.New(table, columnIdentity, rows)
            Me.ji = value
        End Sub

        Public Sub New(
                       column As ColumnBase,
                       row As Row,
                       value As Double?)
            MyBase.New(column, row)
            Me.ji = value
        End Sub

        Public Sub New(
                       table As Table,
                       columnIdentity As IdentityBase,
                       row As Row,
                       value As Double?)
            MyBase.New(table, columnIdentity, row)
            Me.ji = value
        End Sub

        ''' <summary>
        ''' Rows are picked by a string match on another column; the base constructor receives the
        ''' find criteria, and only setValue is kept here.
        ''' </summary>
        Public Sub New(table As Table,
                       setColumnIdentity As IdentityBase,
                       findColumnIdentity As IdentityBase,
                       findOperator As Query.StringOperator,
                       findCaseSensitive As Boolean,
                       findValue As String,
                       setValue As Double?)
            MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            Me.ji = setValue
        End Sub


        Public Sub New(setColumn As ColumnBase,
                       rows As IEnumerable(Of Row),
                       findColumnIdentity As IdentityBase,
                       findOperator As Query.StringOperator,
                       findCaseSensitive As Boolean,
                       findValue As String,
                       setValue As Double?)
            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            Me.ji = setValue
        End Sub

        ''' <summary>
        ''' Nothing means clear: Execute then removes the cell instead of writing one.
        ''' </summary>
        Public ReadOnly Property SetValue As Double?
            Get
                Return Me.ji
            End Get
        End Property

        Friend Overrides Function Execute(rowTracker As RowTracker) As Boolean

            Dim valueRows As Query.RowCollection = Nothing

            'set all value for setColumn
            Dim setColumn As ColumnBase = Me.Table.Columns.Item(Me.SetColumnIdentity.Key)

            ' Refreshes the command's references against the row tracker and model before Rows is
            ' enumerated and cells are changed.
            Me.UpdateItemReferences(rowTracker, Me.Model)

            ' Keys are old cell values, so rows that held the same value share one undo command.
            ' For example, with rows A and B at 2.0, C at 3.0, D empty and SetValue 5.0, this ends
            ' up as {2.0: [A, B], 3.0: [C]}, with D in valueRows, which gives three undo commands.
            Dim valueRowDic As New Dictionary(Of Double, Query.RowCollection)

            For Each row As Row In Me.Rows

                ' Rows from another table are skipped and get no undo entry.
                If (row.Table Is setColumn.Table) Then

                    Dim setValueInRow As Boolean = False
                    Dim checkRowValue As Double? = Nothing

                    Dim checkCel = row.Cells.Item(setColumn)
                    ' MeasureValue columns store the number wrapped, so the old value is unwrapped
                    ' differently for each column type.
                    If (checkCel.HasNonEmptyValue) Then
                        If (setColumn.ColumnType = ColumnType.MeasureValue) Then
                            checkRowValue = (CType(checkCel.Value, CellValues.MeasureValue)).Value
                        Else
                            checkRowValue = (CType(checkCel.Value, CellValues.DoubleValue)).Value
                        End If
                    Else
                        checkRowValue = Nothing
                    End If

                    If (checkRowValue IsNot Nothing) Then
                        If (Me.SetValue IsNot Nothing) Then
                            ' A cell that already holds SetValue is left alone and is not recorded
                            ' for undo.
                            If Not (checkRowValue = Me.SetValue) Then
                                If (setColumn.ColumnType = ColumnType.MeasureValue) Then
                                    ' MeasureValue columns get the number wrapped in a
                                    ' MeasureValue; other columns take the raw Double.
                                    row.Cells.Add(setColumn.Key, New CellValues.MeasureValue(Me.SetValue.Value))
                                Else
                                    row.Cells.Add(setColumn.Key, Me.SetValue.Value)
                                End If
                                setValueInRow = True
                            End If
                        Else
                            ' A null SetValue on a filled cell removes it, and the old value is
                            ' kept for undo.
                            row.Cells.Remove(setColumn.Key)
                            setValueInRow = True
                        End If
                    Else
                        ' An empty cell with a null SetValue needs no change.
                        If (Me.SetValue IsNot Nothing) Then
                            If (setColumn.ColumnType = ColumnType.MeasureValue) Then
                                row.Cells.Add(setColumn.Key, New CellValues.MeasureValue(Me.SetValue.Value))
                            Else
                                row.Cells.Add(setColumn.Key, Me.SetValue.Value)
                            End If
                            setValueInRow = True
                        End If
                    End If

                    If (setValueInRow) Then
                        If (checkRowValue IsNot Nothing) Then
                            'contains ColumnValue
                            If (valueRowDic.ContainsKey(checkRowValue.Value)) Then
                                valueRowDic(checkRowValue.Value).Add(row)
                            Else
                                valueRowDic.Add(checkRowValue.Value, New Query.RowCollection)

                                valueRowDic(checkRowValue.Value).Add(row)
                            End If
                        Else
                            ' Created only when needed, so Nothing here means no previously empty
                            ' row was written.
                            If (valueRows Is Nothing) Then
                                valueRows = New Query.RowCollection
                            End If

                            valueRows.Add(row)
                        End If
                    End If

                End If

            Next


            ' When no row changed, False is returned before any undo group is created.
            If (valueRowDic.Count = 0) Then
                If (valueRows Is Nothing) Then
                    Return False
                End If
            End If

            Me.CreateUndoGroup()
            Dim cmd As SetCellValuesDouble

            For Each vv As KeyValuePair(Of Double, Query.RowCollection) In valueRowDic
                ' Each inverse command writes the old value back into exactly the rows that held
                ' it.
                cmd = New SetCellValuesDouble(setColumn, vv.Value, vv.Key)
                Me.UndoGroup.Commands.Add(cmd)
            Next

            If (valueRows Is Nothing) Then
                Return True
            End If

            ' The inverse for previously empty rows uses Nothing, which clears the cells this run
            ' filled.
            cmd = New SetCellValuesDouble(setColumn, valueRows, Nothing)
            Me.UndoGroup.Commands.Add(cmd)

            Return True
        End Function
#Region "Privates"
        ''' <summary>
        ''' Holds the value to write, as given to whichever constructor was used; Nothing requests
        ''' removal.
        ''' </summary>
        Private ji As Double?

#End Region

    End Class
End Namespace
