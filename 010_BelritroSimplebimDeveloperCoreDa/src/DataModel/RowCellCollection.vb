' Holds the cells of one row and keeps the model consistent when a cell is set. SetCell swaps a
' cell in, adjusts the columns' value counts, relinks reference values with the model and then
' reports the change through the model. The indexers resolve a column from a name, identity key,
' column object or cell key and funnel into a lookup by column key. They return an empty cell
' bound to the row instead of Nothing when the column is Nothing or the row does not match. The
' owning row and its model are captured once at construction and shared by the members.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace DataModel
    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

        Private _parent As Row
        ''' <summary>
        ''' Read through the parent row's table at construction, so a row must already belong to a
        ''' table when the collection is created.
        ''' </summary>
        Private _model As Model
        Private _disposed As Boolean

        Friend Sub New(parent As Row)
            Me._parent = parent
            Me._model = parent.Table.Model
        End Sub

        Protected ReadOnly Property Parent() As Row
            Get
                Return Me._parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the column only when it exists in the row's table and is of the ReferencedBy
        ''' type; any other column type, or an unknown key, yields Nothing.
        ''' </summary>
        Protected Function GetReferencedByColumn(ByVal columnKeyValue As Integer) As ColumnBase
            Dim column As ColumnBase = Me.Parent.Table.Columns(columnKeyValue)
            If column IsNot Nothing Then
                If column.ColumnType = Columns.ColumnType.ReferencedBy Then
                    Return column
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Resolves the column a new cell would belong to; an unknown key throws ArgumentException
        ''' whose message ends with the table name. Overrides can add further checks before the cell
        ''' is stored.
        ''' </summary>
        Protected Overridable Function PreCheckAddCell(ByVal columnKeyValue As Integer) As ColumnBase
            Dim singleCellColumn As ColumnBase = Nothing
            CheckDisposed()
            If Not Me.Parent.Table.TryGetColumnByKeyValue(columnKeyValue, singleCellColumn) Then
                Throw New ArgumentException(My.Resources.ResourceManager.GetString("NoColumnWithKey") & Me.Parent.Table.Name)
            End If
            Return singleCellColumn
        End Function

        ''' <summary>
        ''' Stores cell in this row, optionally replacing the cell already held for the same column.
        ''' A Nothing cell or one whose status is Unavailable is rejected before anything changes,
        ''' so a failed call leaves counts and links untouched.
        ''' </summary>
        Private Sub SetCell(ByVal cell As Cell, ByVal replaceExisting As Boolean)
            Dim existingCell As Cell = Nothing
            If cell Is Nothing Then
                Throw New ArgumentNullException("e", My.Resources.ResourceManager.GetString("ArgumentNullException"))
            End If
            If cell.Status = CellStatus.Unavailable Then
                Throw New ArgumentNullException("e", My.Resources.ResourceManager.GetString("MissingPropertyOldValue"))
            End If
            Dim rowKey As Integer = Me.Parent.KeyValue
            Dim tableKey As Integer = Me.Parent.Table.KeyValue
            Dim columnKeyValue As Integer = cell.Column.KeyValue
            Dim removedReferences As Table = Nothing
            ' Without replaceExisting the old cell is not looked up, so no count is decreased and
            ' no old reference is unlinked.
            If replaceExisting Then
                existingCell = Me.Item(columnKeyValue)
            End If
            ' An existing cell with no value is not removed here; AddCell replaces it.
            If existingCell IsNot Nothing AndAlso existingCell.HasValue Then
                Me.RemoveCell(existingCell)
                existingCell.Column.DecreaseValueCount()
            End If
            ' The column's value count only goes up when the new cell holds a value, matching the
            ' decrement above.
            If cell.Status <> CellStatus.Unavailable Then
                Me.AddCell(cell)
                If cell.HasValue Then cell.Column.IncreaseValueCount()
            End If
            ' A single reference is handled when either the new or the old value is a
            ' ReferenceValue: the old target is unlinked before the new one is linked, and both
            ' calls receive the same removedReferences variable.
            If TypeOf cell.Value Is ReferenceValue OrElse (existingCell IsNot Nothing AndAlso existingCell.HasValue AndAlso TypeOf existingCell.Value Is ReferenceValue) Then
                removedReferences = Nothing
                If existingCell IsNot Nothing AndAlso existingCell.HasValue Then
                    Dim oldReference As ReferenceValue = DirectCast(existingCell.Value, ReferenceValue)
                    Me._model.UnlinkReference(oldReference, tableKey, columnKeyValue, rowKey, False, removedReferences)
                End If
                If cell.HasValue Then
                    Dim newReference As ReferenceValue = DirectCast(cell.Value, ReferenceValue)
                    Me._model.LinkReference(newReference, tableKey, columnKeyValue, rowKey, removedReferences)
                End If
            ElseIf TypeOf cell.Value Is ReferenceValueList OrElse (existingCell IsNot Nothing AndAlso existingCell.HasValue AndAlso TypeOf existingCell.Value Is ReferenceValueList) Then
                ' With no previous value, every item of the new list is linked; with the new cell
                ' empty, every old item is unlinked.
                If existingCell Is Nothing OrElse Not existingCell.HasValue Then
                    DirectCast(cell.Value, ReferenceValueList).LinkListItemsWithModel()
                ElseIf cell Is Nothing OrElse Not cell.HasValue Then
                    DirectCast(existingCell.Value, ReferenceValueList).UnlinkListItemsWithModel()
                Else
                    ' Both lists hold values, so only the difference is applied: for old {A, B}
                    ' and new {B, C}, A is unlinked, C is linked and B keeps its existing link.
                    Dim oldList As ReferenceValueList = DirectCast(existingCell.Value, ReferenceValueList)
                    Dim newList As ReferenceValueList = DirectCast(cell.Value, ReferenceValueList)
                    removedReferences = Nothing
                    For Each oldReference As ReferenceValue In oldList
                        If Not newList.Contains(oldReference) Then
                            Me._model.UnlinkReference(oldReference, tableKey, columnKeyValue, rowKey, False, removedReferences)
                        End If
                    Next
                    For Each newReference As ReferenceValue In newList
                        If Not oldList.Contains(newReference) Then
                            Me._model.LinkReference(newReference, tableKey, columnKeyValue, rowKey, removedReferences)
                        End If
                    Next
                End If
            End If
            ' While the model's events are suspended, OnCellValueChanged records the change instead.
            ' existingCell is Nothing when replaceExisting is False.
            Me._model.OnCellValueChanged(New CellValueChangeEventArgs(existingCell, cell))
        End Sub

        Default Public ReadOnly Property Item(ByVal columnIdentityKey As String) As Cell
            Get
                CheckDisposed()
                ' Resolves the column by its identity key string in the row's table and defers to
                ' the column-based indexer, which turns a Nothing column into an empty cell.
                Dim column As ColumnBase = Me.Parent.Table.Columns(columnIdentityKey)
                Return Me.Item(column)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal columnIdentityKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.IdentityKey) As Cell
            Get
                CheckDisposed()
                Dim column As ColumnBase = Me.Parent.Table.Columns(columnIdentityKey)
                Return Me.Item(column)
            End Get
        End Property

        ''' <summary>
        ''' A Nothing column gives a new cell bound to this row rather than Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal column As ColumnBase) As Cell
            Get
                Dim result As Cell
                CheckDisposed()
                If column IsNot Nothing Then
                    result = Me.Item(column.Key)
                Else
                    result = New Cell(Me.Parent)
                End If
                Return result
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As Belritro.Simplebim.Developer.Core.DataCube.Identification.CellKey) As Cell
            Get
                Dim result As Cell
                CheckDisposed()
                ' The cell key must name this row; a key for another row yields an empty cell
                ' bound to this row, not a lookup in the other row.
                If Me.Parent.KeyValue = key.RowKeyValue Then
                    result = Me.Item(key.ColumnKeyValue)
                Else
                    result = New Cell(Me.Parent)
                End If
                Return result
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal key As Belritro.Simplebim.Developer.Core.DataCube.Identification.CellKey) As Boolean
            Get
                Dim result As Boolean
                CheckDisposed()
                ' A key for a different row is reported as not contained, even if this row has a
                ' cell in the same column.
                If Me.Parent.KeyValue = key.RowKeyValue Then
                    result = Me.Contains(key.ColumnKey)
                Else
                    result = False
                End If
                Return result
            End Get
        End Property

        Public Function Add(ByVal key As Belritro.Simplebim.Developer.Core.DataCube.Identification.ColumnKey, ByVal value As CellValueBase) As Cell
            ' Forwards with a Nothing string as the third argument; CStr fixes which overload is
            ' chosen.
            Return Me.Add(key, value, CStr(Nothing))
        End Function

    End Class
End Namespace
