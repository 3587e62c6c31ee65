Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.Pointer
Imports Belritro.Simplebim.Developer.Core.DataCube.Events
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.Collections
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Exceptions

Namespace DataModel

    Partial Public MustInherit Class RowCellCollection

        ' #### item by column key

        ''' <summary>
        ''' Tries to remove the cell from the collection.
        ''' </summary>
        ''' <param name="key">Key of the cell.</param>
        ''' <returns>True if the key was found and removed, false if the key was not found.</returns>
        Public Function Remove(ByVal key As Identification.CellKey) As Boolean

            ' Only the row key value is compared. A key for another row returns False without
            ' touching storage.
            If key.GetRowKeyValue() <> GetRowKeyValue(Parent) Then
                Return False
            End If

            Return Remove(key.ColumnKey)
        End Function


        ''' <summary>
        ''' Tries to remove the cell from the collection.
        ''' </summary>
        ''' <param name="key">Key of the column.</param>
        ''' <returns>True if the column key value was found and cell removed, false if the key was not found.</returns>
        Public Function Remove(ByVal key As ColumnKey) As Boolean
            Dim removedCell As Cell = Nothing
            Dim refValue As ReferenceValue
            Dim refTable As Table = Nothing

            ' Storage removal comes first. If the column has no cell, nothing is unregistered and
            ' no event is raised. If a later step throws, the cell stays removed.
            If Not TryRemoveCellFromInternalStorage(key, removedCell) Then
                Return False
            End If

            If TypeOf removedCell.Value Is ReferenceValue Then
                refValue = CType(removedCell.Value, ReferenceValue)
                ' The same refTable variable is passed on every call, including each element of a
                ' list.
                model.UnregisterReference(refValue, GetRowTableKeyValue(Parent), key.Value, GetRowKeyValue(Parent), False, refTable)
            ElseIf TypeOf removedCell.Value Is ReferenceValueList Then
                For Each refValue In CType(removedCell.Value, ReferenceValueList)
                    model.UnregisterReference(refValue, GetRowTableKeyValue(Parent), key.Value, GetRowKeyValue(Parent), False, refTable)
                Next
            End If

            ReleaseColumn(GetCellColumn(removedCell))

            If TypeOf removedCell.Value Is StringValue Then
                CType(GetRawCollection(GetCubeItems(GetCube(GetRowTable(Parent)))), CellUpdates.CellRemover).RemoveCell(removedCell)
            End If

            ' The event is raised when events are not suspended, and also while they are suspended
            ' if they are being collected.
            If Not AreEventsSuspended(model) OrElse AreEventsCollecting(model) Then
                RaiseCellValueChanged(model, New CellValueChangeEventArgs(GetRowTableKeyValue(Parent), GetRowKeyValue(Parent), key.Value, GetColumnType(GetCellColumn(removedCell)), GetColumnDataType(GetCellColumn(removedCell))))
            End If

            Return True

        End Function

    End Class

End Namespace
