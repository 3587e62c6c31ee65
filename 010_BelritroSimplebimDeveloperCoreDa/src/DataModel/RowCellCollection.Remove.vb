' Removes cells from a row's cell collection and resolves reference targets. Removing by cell key
' first checks that the key belongs to the owning row. Removing by column key then takes the cell
' out of internal storage, unlinks any reference values it held from the model, lowers the
' column's value count and raises a cell-value-changed event carrying the removed value.
' TryGetReferenceValue maps a table and row key either through the owning cube or through the
' model's tables, with optional validation. DisposeAll disposes every cell and drops the parent
' and model links.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
    Partial Public MustInherit Class RowCellCollection
        Implements IEnumerable(Of Cell)

        ''' <summary>
        ''' Builds a ReferenceValue from the given keys, using -1 to mark a target that failed
        ''' validation. If either part is -1, the function returns False and leaves value unset.
        ''' With validate off, the model path takes the keys as given and the cube path looks them
        ''' up without checking.
        ''' </summary>
        Private Function TryGetReferenceValue(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByVal resolveThroughCube As Boolean, ByVal validate As Boolean, ByVal ignoreInvalid As Boolean, ByRef value As ReferenceValue) As Boolean
            Dim targetTableKeyValue As Integer
            Dim targetRowKeyValue As Integer
            Dim targetTable As Table = Nothing
            Dim targetRow As Row = Nothing

            If resolveThroughCube Then
                Dim ownerCube As Cube = Me.Parent.Table.Cube
                If validate Then
                    If ownerCube.TryGetTableKeyValue(tableKeyValue, targetTableKeyValue) Then
                        If ownerCube.TryGetRow(tableKeyValue, rowKeyValue, targetRow) Then
                            targetRowKeyValue = targetRow.KeyValue
                        Else
                            ' With ignoreInvalid set, a missing row is only traced and the
                            ' function returns False instead of throwing.
                            If Not ignoreInvalid Then
                                Throw New Exception(String.Format("", tableKeyValue, rowKeyValue))
                            End If
                            Trace.WriteLine(String.Format("", tableKeyValue, rowKeyValue))
                            targetRowKeyValue = -1
                        End If
                    Else
                        If Not ignoreInvalid Then
                            Throw New Exception(String.Format("", tableKeyValue))
                        End If
                        Trace.WriteLine(String.Format("", tableKeyValue))
                        targetTableKeyValue = -1
                    End If
                Else
                    targetTableKeyValue = ownerCube.GetTableKeyValue(tableKeyValue)
                    targetRow = ownerCube.GetRow(tableKeyValue, rowKeyValue)
                    targetRowKeyValue = targetRow.Key.Value
                End If
            Else
                If validate Then
                    If Me.Parent.Model.Tables.TryGetTable(tableKeyValue, targetTable) Then
                        targetTableKeyValue = tableKeyValue
                        If targetTable.Rows.Contains(New RowKey(rowKeyValue)) Then
                            targetRowKeyValue = rowKeyValue
                        Else
                            If Not ignoreInvalid Then
                                Throw New Exception(String.Format("", targetTable.Name, rowKeyValue))
                            End If
                            Trace.WriteLine(String.Format("", targetTable.Name, rowKeyValue))
                            targetRowKeyValue = -1
                        End If
                    Else
                        If Not ignoreInvalid Then
                            Throw New Exception(String.Format("", tableKeyValue))
                        End If
                        Trace.WriteLine(String.Format("", tableKeyValue))
                        targetTableKeyValue = -1
                    End If
                Else
                    targetTableKeyValue = tableKeyValue
                    targetRowKeyValue = rowKeyValue
                End If
            End If

            ' Or evaluates both sides, and a failure in either part rejects the whole reference.
            If targetTableKeyValue = -1 Or targetRowKeyValue = -1 Then
                Return False
            End If

            value = New ReferenceValue(targetTableKeyValue, targetRowKeyValue)
            Return True
        End Function

        Public Function Remove(ByVal key As CellKey) As Boolean
            ' A cell key for another row can't match a cell here, so the call returns False
            ' without touching storage.
            If key.RowKeyValue = Me.Parent.KeyValue Then
                Return Remove(key.ColumnKey)
            End If
            Return False
        End Function

        Public Function Remove(ByVal key As ColumnKey) As Boolean
            Dim removedCell As Cell = Nothing
            Dim value As ReferenceValue
            Dim modifiedTable As Table = Nothing
            If Not TryRemoveCellFromInternalStorage(key, removedCell) Then
                Return False
            End If
            If TypeOf removedCell.Value Is ReferenceValue Then
                value = DirectCast(removedCell.Value, ReferenceValue)
                ' Each removed reference is unlinked from its target, passing this row's table
                ' key, the column key and this row's key as the source, and a list unlinks every
                ' entry.
                _model.UnlinkReference(value, Me.Parent.TableKeyValue, key.Value, Me.Parent.KeyValue, False, modifiedTable)
            ElseIf TypeOf removedCell.Value Is ReferenceValueList Then
                For Each value In DirectCast(removedCell.Value, ReferenceValueList)
                    _model.UnlinkReference(value, Me.Parent.TableKeyValue, key.Value, Me.Parent.KeyValue, False, modifiedTable)
                Next
            End If
            ' The column's value count counted this cell (the cube's string table keeps its texts).
            If removedCell.HasValue Then removedCell.Column.DecreaseValueCount()
            ' The event fires when events aren't suspended, or while suspended events are being
            ' collected, and it reports the cell's old value.
            If Not _model.IsSuspendedEvents OrElse _model.IsCollectingEvents Then
                _model.OnCellValueChanged(New CellValueChangeEventArgs(Me.Parent.TableKeyValue, Me.Parent.KeyValue, key.Value, removedCell.Column.ColumnType, removedCell.Column.KeyValue, removedCell.Value))
            End If
            Return True
        End Function


        Friend Overridable Sub DisposeAll()
            ' Iterates a copy of the collection, so the loop never enumerates the live collection
            ' while its cells are being disposed.
            For Each value As Cell In New List(Of Cell)(Me)
                value.Dispose()
            Next

            ' Clearing the parent and model links leaves the collection unusable for members that
            ' reach them, such as Remove.
            Me._parent = Nothing

            Me._model = Nothing

            Me._disposed = True
        End Sub


    End Class

End Namespace
