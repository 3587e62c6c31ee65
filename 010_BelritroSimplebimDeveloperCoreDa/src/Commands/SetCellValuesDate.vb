' Assigns one nullable date to a date column across a set of rows, and records how to reverse each
' change. The constructors pass the target column and its rows, or a find condition, to the base
' class and keep only the value to write. Execute walks the rows and writes, replaces or removes
' the date cell of each one. It groups every changed row by the date it held before. Each group
' then becomes a reverse SetCellValuesDate in the undo group, and rows that were empty get one
' reverse command with a value of Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace Commands

#Region "Extension"

    Public NotInheritable Class SetCellValuesDate
        Inherits SetCellValuesBase

        ''' <summary>
        ''' Value written to every row; Nothing means the cell is removed instead of set.
        ''' </summary>
        Private m_value As Date?

        ''' <summary>
        ''' Set column values.
        ''' </summary>
        Public Sub New(ByVal column As ColumnBase, ByVal rows As IEnumerable(Of Row), ByVal value As Date?)
            MyBase.New(column, rows)
            m_value = value
        End Sub

        ''' <summary>
        ''' Set column values.
        ''' </summary>
        Public Sub New(ByVal table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table, ByVal columnIdentity As IdentityBase, ByVal rows As RowCollection, ByVal value As Date?)
            MyBase.New(table, columnIdentity, rows)
            m_value = value
        End Sub

        ''' <summary>
        ''' Set row values
        ''' </summary>
        Public Sub New(ByVal column As ColumnBase, ByVal row As Row, ByVal value As Date?)
            MyBase.New(column, row)
            m_value = value
        End Sub

        ''' <summary>
        ''' Set row values
        ''' </summary>
        Public Sub New(ByVal table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table, ByVal columnIdentity As IdentityBase, ByVal row As Row, ByVal value As Date?)
            MyBase.New(table, columnIdentity, row)
            m_value = value
        End Sub

        ''' <summary>
        ''' Find-based form: the find column, operator, case flag and text go to the base class,
        ''' which handles row selection; only the value to set is kept here.
        ''' </summary>
        Public Sub New(ByVal table As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table, ByVal setColumnIdentity As IdentityBase, ByVal findColumnIdentity As IdentityBase, ByVal findOperator As StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, ByVal setValue As Date?)
            MyBase.New(table, setColumnIdentity, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            m_value = setValue
        End Sub

        Public Sub New(ByVal setColumn As ColumnBase, ByVal rows As IEnumerable(Of Row), ByVal findColumnIdentity As IdentityBase, ByVal findOperator As StringOperator, ByVal findCaseSensitive As Boolean, ByVal findValue As String, ByVal setValue As Date?)
            MyBase.New(setColumn, rows, findColumnIdentity, findOperator, findCaseSensitive, findValue)
            m_value = setValue
        End Sub

        Public ReadOnly Property SetValue As DateTime?
            Get
                Return Me.m_value
            End Get
        End Property

        ''' <summary>
        ''' Execute this command on the provided model.
        ''' </summary>
        Friend Overrides Function Execute(ByVal rowTracker As RowTracker) As Boolean

            Dim changed As Boolean = False

            Dim columnValueLookup As Dictionary(Of DateTime, RowCollection)
            Dim findColumnRows As RowCollection
            Dim setColumn As ColumnBase

            'Rows whose previous value was empty.
            findColumnRows = Nothing

            'Get the column.
            setColumn = Me.Table.Columns(Me.SetColumnIdentity.Key)

            ' Called before Me.Rows is enumerated, so the loop sees the rows as they stand after
            ' this call.
            UpdateItemReferences(rowTracker, Me.Model)

            'Rows grouped by their previous value.
            columnValueLookup = New Dictionary(Of DateTime, RowCollection)

            For Each currentRow As Row In Me.Rows
                ' Rows from another table are skipped silently, so they are neither changed nor
                ' recorded for undo.
                If currentRow.Table Is setColumn.Table Then

                    Dim rowChanged As Boolean = False

                    'Get the value.
                    Dim cellValue As DateTime? = Nothing
                    Dim currentCell As Cell = currentRow.Cells(setColumn)

                    If currentCell.HasNonEmptyValue Then
                        ' A non-empty cell in this column must hold a DateValue, or the cast
                        ' throws.
                        cellValue = CType(currentCell.Value, DateValue).Value
                    Else
                        cellValue = Nothing
                    End If

                    'Set or remove the value.
                    If cellValue.HasValue Then
                        If Me.SetValue.HasValue Then
                            ' Both sides have values here, so this is a plain date comparison; an
                            ' equal date causes no write and no undo entry.
                            If Not cellValue = Me.SetValue Then
                                currentRow.Cells.Add(setColumn.Key, New DateValue(Me.SetValue.Value))
                                rowChanged = True
                            End If
                        Else
                            ' A Nothing value clears a filled cell, and the old date is kept for
                            ' undo below.
                            currentRow.Cells.Remove(setColumn.Key)
                            rowChanged = True
                        End If
                    Else
                        If Me.SetValue.HasValue Then
                            currentRow.Cells.Add(setColumn.Key, New DateValue(Me.SetValue.Value))
                            rowChanged = True
                        End If
                    End If

                    'Remember the previous value of a changed row.
                    If rowChanged Then
                        ' Example: rows holding A, A and empty are set to B. The lookup gets A
                        ' with the first two rows, findColumnRows gets the third, and undo later
                        ' holds two commands.
                        If cellValue.HasValue Then
                            If Not columnValueLookup.ContainsKey(cellValue.Value) Then
                                columnValueLookup.Add(cellValue.Value, New RowCollection)
                            End If
                            columnValueLookup(cellValue.Value).Add(currentRow)
                        Else
                            If findColumnRows Is Nothing Then
                                findColumnRows = New RowCollection
                            End If
                            findColumnRows.Add(currentRow)
                        End If
                    End If

                End If
            Next

            'Verify results and create undo group.
            If columnValueLookup.Count = 0 AndAlso findColumnRows Is Nothing Then
                'Nothing to do.
                changed = False
            Else
                ' Must run before UndoGroup is used below, and only when at least one row changed.
                Me.CreateUndoGroup()

                Dim command As SetCellValuesDate

                For Each cvp As KeyValuePair(Of Date, RowCollection) In columnValueLookup
                    ' Each reverse command writes the old date back onto only the rows that held
                    ' it.
                    command = New SetCellValuesDate(setColumn, cvp.Value, cvp.Key)
                    UndoGroup.Commands.Add(command)
                Next

                If Not findColumnRows Is Nothing Then
                    ' Rows that were empty are restored by a command with Nothing, which removes
                    ' the value again.
                    command = New SetCellValuesDate(setColumn, findColumnRows, Nothing)
                    UndoGroup.Commands.Add(command)
                End If

                changed = True
            End If

            ' False when no row changed, because each row already held the value or belonged to
            ' another table; no undo group is created in that case.
            Return changed

        End Function

    End Class
#End Region
End Namespace
