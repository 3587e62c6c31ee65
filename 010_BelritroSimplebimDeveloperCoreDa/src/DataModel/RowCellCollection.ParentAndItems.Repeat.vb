' Holds the cells of one row, looks them up by column and keeps the model's reference registry in
' step with cell changes. The indexers taking a string or IdentityKey resolve a ColumnBase through
' the parent table and pass it to the ColumnBase indexer; the CellKey indexer and Contains first
' check that the key belongs to this row. UpdateReferences removes any replaced cell, adds the new
' one, unregisters the old reference values and registers the new ones, then raises the model's
' cell-value-changed event. The parent row and the model are set once in the constructor and
' shared by every member.
Imports Infragistics.Shared

Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

#Region "Constructor"
        Friend Sub New(parent As Row)
            parentRow = parent
            ' The model is read through the parent row's table, so the row must already belong to
            ' a table whose model is a Model, or the DirectCast fails here.
            model = DirectCast(parentRow.Table.Model, Model)
        End Sub

#End Region

#Region "Fields"
        Private parentRow As Row

        ''' <summary>
        ''' Model in wich the Cell is defined
        ''' </summary>
        Private ReadOnly model As Model

#End Region

#Region "Properties"

#Region "Public Accessors"

        Protected ReadOnly Property Parent As Row
            Get
                Return parentRow
            End Get
        End Property

        Default Public ReadOnly Property Item(columnIdentityKey As String) As Cell
            Get
                CheckDisposed()
                Dim column As ColumnBase = DirectCast(Parent.Table.Columns(columnIdentityKey), ColumnBase)
                Return Me(column)
            End Get
        End Property

        Default Public ReadOnly Property Item(columnIdentityKey As IdentityKey) As Cell
            Get
                CheckDisposed()
                Dim column As ColumnBase = DirectCast(Parent.Table.Columns(columnIdentityKey), ColumnBase)
                Return Me(column)
            End Get
        End Property

        Default Public ReadOnly Property Item(column As ColumnBase) As Cell
            Get
                CheckDisposed()

                If column IsNot Nothing Then
                    Return GetCellByColumnKey(column.ColumnKey)
                End If

                ' A missing column yields a new empty cell bound to this row rather than Nothing,
                ' so callers can always dereference the result.
                Return New Cell(Parent)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As CellKey) As Cell
            Get
                CheckDisposed()

                ' A key for another row yields an empty cell: with RowKeyValue 7 on a row whose
                ' KeyValue is 5, the result is New Cell(Parent).
                If Parent.KeyValue = key.RowKeyValue Then
                    Return GetCellByIndex(key.ColumnKeyValue)
                End If

                Return New Cell(Parent)
            End Get
        End Property

        Public ReadOnly Property Contains(key As CellKey) As Boolean
            Get
                CheckDisposed()

                ' A key whose row value differs from this row's key reports False without looking
                ' at the columns.
                If Parent.KeyValue = key.RowKeyValue Then
                    Return ContainsColumnKey(key.ColumnKey)
                End If

                Return False
            End Get
        End Property

#End Region

#End Region

#Region "methods"

        ''' <summary>
        ''' Returns Nothing both when the table has no column with this key and when the column
        ''' found is not of type ReferencedBy.
        ''' </summary>
        Protected Function GetReferencedByColumn(columnKeyValue As Integer) As ColumnBase
            Dim referencedByColumn = DirectCast(Parent.Table.Columns(columnKeyValue), ColumnBase)

            If referencedByColumn IsNot Nothing Then
                If referencedByColumn.ColumnType <> ColumnType.ReferencedBy Then referencedByColumn = Nothing
            End If

            Return referencedByColumn
        End Function

        ''' <summary>
        ''' Derived collections can extend this check; the base version throws an ArgumentException
        ''' naming the parent table when the column key is not found, and otherwise returns the
        ''' column.
        ''' </summary>
        Protected Overridable Function PreCheckAddCell(columnKeyValue As Integer) As ColumnBase
            Dim referencedByColumn As ColumnBase = Nothing

            CheckDisposed()

            If Parent.Table.TryGetColumn(columnKeyValue, referencedByColumn) Then
            Else
                Throw New ArgumentException(String.Format(Local.ColumnNotExistThrowExceptionMessage, Parent.Table.Name))
            End If

            Return referencedByColumn
        End Function

        ''' <summary>
        ''' Stores a cell in the collection and keeps the references of the model up to date
        ''' </summary>
        ''' <param name="newCell">The cell to store</param>
        ''' <param name="replaceExisting">true to remove the cell that already exists in the same column</param>
        ''' <remarks></remarks>
        Private Sub UpdateReferences(newCell As Cell, replaceExisting As Boolean)

            Dim oldCell As Cell = Nothing
            Dim oldReferenceValue As CellValues.ReferenceValue
            Dim newReferenceValue As CellValues.ReferenceValue
            Dim keyTableTarget As Integer
            Dim keyColumnTarget As Integer
            Dim keyRowTarget As Integer
            Dim oldListval As CellValues.ReferenceValueList
            Dim newListval As CellValues.ReferenceValueList
            Dim targetTable As Table = Nothing

            If newCell Is Nothing Then
                Throw New ArgumentNullException(NameOf(newCell), "The cell is not set.")
            End If

            If newCell.Status = CellStatus.Unavailable Then
                Throw New ArgumentNullException(NameOf(newCell), "The cell is unavailable.")
            End If

            ' These three keys identify the referencing cell (this row, its table and the new
            ' cell's column) in every register and unregister call below.
            keyRowTarget = Parent.KeyValue
            keyTableTarget = Parent.TableKeyValue
            keyColumnTarget = newCell.Column.KeyValue

            If replaceExisting Then
                ' Without replaceExisting, oldCell stays Nothing, so no removal or unregistering
                ' happens and the event reports Nothing as the old cell.
                oldCell = GetCellByIndex(keyColumnTarget)
            End If

            ' remove the old cell
            If oldCell IsNot Nothing AndAlso oldCell.HasValue AndAlso TryRemoveCell(oldCell) Then
                ' After a successful removal of a cell with a value, its column is released and
                ' the cell is also removed from the cube's raw item collection.
                If oldCell.HasValue Then
                    oldCell.Column.Release()
                End If
                DirectCast(Parent.Table.Cube.Items.RawCollection, CellUpdates.CellRemover).RemoveCell(oldCell)
            End If

            ' add the new cell
            If newCell.Status <> CellStatus.Unavailable AndAlso TryAddCell(newCell, oldCell) AndAlso newCell.HasValue Then
                ' The column is reset only when the add succeeds and the new cell carries a value.
                newCell.Column.Reset()
            End If

            ' The branch is chosen by the new cell's value type, and the old cell's value is cast
            ' to that same type, so both cells in one column are expected to hold the same kind of
            ' value.
            If TypeOf newCell.Value Is CellValues.ReferenceValue Then

                targetTable = Nothing

                ' The old reference is unregistered before the new one is registered, so a cell
                ' rewritten with the same reference ends up registered once.
                If oldCell IsNot Nothing AndAlso oldCell.HasValue Then
                    oldReferenceValue = DirectCast(oldCell.Value, CellValues.ReferenceValue)
                    model.UnregisterReference(oldReferenceValue, keyTableTarget, keyColumnTarget, keyRowTarget, False, targetTable)
                End If

                If newCell.HasValue Then
                    newReferenceValue = DirectCast(newCell.Value, CellValues.ReferenceValue)
                    model.RegisterReference(newReferenceValue, keyTableTarget, keyColumnTarget, keyRowTarget, targetTable)
                End If

            ElseIf TypeOf newCell.Value Is CellValues.ReferenceValueList Then

                If oldCell IsNot Nothing AndAlso oldCell.HasValue Then

                    ' Only the difference between the lists is applied: old {A, B} and new {B, C}
                    ' unregister A, register C and leave B untouched.
                    If newCell IsNot Nothing AndAlso newCell.HasValue Then

                        oldListval = DirectCast(oldCell.Value, CellValues.ReferenceValueList)
                        newListval = DirectCast(newCell.Value, CellValues.ReferenceValueList)
                        targetTable = Nothing

                        ' unregister the references that are no longer in the list
                        For Each oldRefVal As CellValues.ReferenceValue In oldListval
                            If Not newListval.Contains(oldRefVal) Then
                                model.UnregisterReference(oldRefVal, keyTableTarget, keyColumnTarget, keyRowTarget, False, targetTable)
                            End If
                        Next

                        ' register the references that are new in the list
                        For Each refVal As CellValues.ReferenceValue In newListval
                            If Not oldListval.Contains(refVal) Then
                                model.RegisterReference(refVal, keyTableTarget, keyColumnTarget, keyRowTarget, targetTable)
                            End If
                        Next
                    Else
                        ' When the new cell has no value, Trim is called on the old list and this
                        ' branch makes no unregister calls.
                        DirectCast(oldCell.Value, CellValues.ReferenceValueList).Trim()
                    End If
                Else
                    ' With no old cell that has a value, every reference in the new list is registered.
                    targetTable = Nothing
                    For Each refVal As CellValues.ReferenceValue In DirectCast(newCell.Value, CellValues.ReferenceValueList)
                        model.RegisterReference(refVal, keyTableTarget, keyColumnTarget, keyRowTarget, targetTable)
                    Next
                End If
            End If

            ' The event is raised when events are not suspended, and also while suspended if the
            ' model is collecting events.
            If Not model.AreEventsSuspended OrElse model.AreEventsCollecting Then
                model.RaiseCellValueChanged(New CellValueChangeEventArgs(oldCell, newCell))
            End If

        End Sub

        Public Function Add(key As ColumnKey, value As CellValueBase) As Cell
            ' Casting Nothing to String selects the overload whose third parameter is a String.
            Return Add(key, value, DirectCast(Nothing, String))
        End Function

#End Region

    End Class

End Namespace
