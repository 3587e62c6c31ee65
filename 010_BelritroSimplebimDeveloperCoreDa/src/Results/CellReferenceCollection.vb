' Keeps the row references of one table column in one of three storage shapes, chosen by size, and
' answers lookups over them against a data model. Add turns a single reference into a list at the
' second reference, and turns the list into a set once it already holds ten. Remove, Close and
' Deflate act on whichever shape is current. The table and column keys are read from the storage
' itself, so most members need storage to be present, while Count reports 0 when it is not. The
' RowReferences overloads, IdentityRowReferences, AvailableCells and CellReferences filter by
' those keys, or by the model's classifications and identities, before copying row ids out.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    ''' <summary>
    ''' Contains the row references of a single column of a table.
    ''' </summary>
    ''' <remarks>The storage grows from a single reference to a list, and from a list of ten references to a set.</remarks>
    Friend Class CellReferenceCollection
        Inherits CellReferenceCollectionBase

        ''' <summary>
        ''' Holds a SingleRowReference, RowReferenceList or RowReferenceSet, or Nothing after the
        ''' last reference is removed or after Close; every read casts it to
        ''' RowReferenceCollectionBase.
        ''' </summary>
        Private mStorage As Object

        ''' <summary>
        ''' Gets the key of the referenced table.
        ''' </summary>
        Friend ReadOnly Property TableKey As Int32
            Get
                ' Delegates to the storage, so this throws when storage is Nothing.
                Return DirectCast(Me.mStorage, RowReferenceCollectionBase).TableKey
            End Get
        End Property

        ''' <summary>
        ''' Gets the key of the referenced column.
        ''' </summary>
        Friend ReadOnly Property ColumnKey As Int32
            Get
                Return DirectCast(Me.mStorage, RowReferenceCollectionBase).ColumnKey
            End Get
        End Property

        ''' <summary>
        ''' Adds a row reference, growing the storage when needed.
        ''' </summary>
        Friend Sub Add(ByVal rowId As Int32)
            ' Growth steps: a single reference becomes a two-item list, and ten list items plus
            ' the new one become an eleven-item set; when storage is Nothing no branch matches and
            ' rowId is not stored.
            Dim singleReference As SingleRowReference
            Dim referenceList As RowReferenceList
            Dim referenceSet As RowReferenceSet
            If TypeOf Me.mStorage Is SingleRowReference Then
                singleReference = DirectCast(Me.mStorage, SingleRowReference)
                ' The new list is seeded from the existing single reference, so that reference is
                ' kept, and it must be stored back into mStorage to take effect.
                referenceList = New RowReferenceList(singleReference)
                referenceList.Add(rowId)
                Me.mStorage = referenceList
            ElseIf TypeOf Me.mStorage Is RowReferenceList Then
                ' The switch happens before the add, so a list never grows past ten; for example,
                ' the eleventh Add builds the set from ten references and then adds the new one.
                If DirectCast(Me.mStorage, RowReferenceCollectionBase).Count = 10 Then
                    referenceList = DirectCast(Me.mStorage, RowReferenceList)
                    ' The set is built from the full list, so no reference is lost in the move.
                    referenceSet = New RowReferenceSet(referenceList)
                    referenceSet.Add(rowId)
                    Me.mStorage = referenceSet
                Else
                    DirectCast(Me.mStorage, RowReferenceCollectionBase).Add(rowId)
                End If
            ElseIf TypeOf Me.mStorage Is RowReferenceSet Then
                DirectCast(Me.mStorage, RowReferenceCollectionBase).Add(rowId)
            End If
        End Sub

        ''' <summary>
        ''' Gets the underlying storage of the row references.
        ''' </summary>
        Friend ReadOnly Property Storage As RowReferenceCollectionBase
            Get
                Return DirectCast(Me.mStorage, RowReferenceCollectionBase)
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of row references.
        ''' </summary>
        Friend Overrides ReadOnly Property Count As Int32
            Get
                Dim result As Int32
                ' Unlike the other members, Count checks for Nothing, so it stays usable after
                ' Close or after the only single reference is removed.
                If Me.mStorage IsNot Nothing Then
                    result = DirectCast(Me.mStorage, RowReferenceCollectionBase).Count
                Else
                    result = 0
                End If
                Return result
            End Get
        End Property

        Friend Overrides Function Contains(ByVal tableId As Int32, ByVal columnId As Int32, ByVal rowId As Int32) As Boolean
            Dim result As Boolean
            ' Only the column key is compared here; tableId takes no part in the result.
            If Me.ColumnKey = columnId Then
                result = DirectCast(Me.mStorage, RowReferenceCollectionBase).Contains(columnId, rowId)
            Else
                result = False
            End If
            Return result
        End Function

        Friend Function Remove(ByVal columnId As Int32, ByVal rowId As Int32, ByVal compact As Boolean) As Boolean
            Dim result As Boolean
            ' A single reference cannot shrink into a smaller shape, so removing it clears the
            ' storage and Count drops to 0.
            If TypeOf Me.mStorage Is SingleRowReference Then
                If DirectCast(Me.mStorage, SingleRowReference).Contains(columnId, rowId) Then
                    Me.mStorage = Nothing
                    result = True
                Else
                    result = False
                End If
            Else
                ' Lists and sets handle their own removal and receive the compact flag; this
                ' method does not move the storage back to a smaller shape.
                result = DirectCast(Me.mStorage, RowReferenceCollectionBase).Remove(columnId, rowId, compact)
            End If
            Return result
        End Function

        Friend Overrides Sub Close()
            ' The storage is closed first and then dropped, so later calls other than Count and
            ' Add fail or do nothing.
            DirectCast(Me.mStorage, RowReferenceCollectionBase).Close()
            Me.mStorage = Nothing
        End Sub

        Friend Overrides Sub Deflate()
            DirectCast(Me.mStorage, RowReferenceCollectionBase).Deflate()
        End Sub

        ''' <summary>
        ''' Gets all row references.
        ''' </summary>
        Friend Overrides ReadOnly Property RowReferences As ReferenceValueList
            Get
                ' Each call returns a new list, so callers may change it without affecting this
                ' collection.
                Dim references As New ReferenceValueList(True)
                DirectCast(Me.mStorage, RowReferenceCollectionBase).AppendToRowReferenceList(references)
                Return references
            End Get
        End Property

        ''' <summary>
        ''' Gets the row references if they belong to the specified table.
        ''' </summary>
        Friend Overrides ReadOnly Property RowReferences(ByVal tableId As Int32) As ReferenceValueList
            Get
                Dim references As ReferenceValueList
                references = New ReferenceValueList(True)
                ' When the table key differs, the result is an empty list rather than Nothing.
                If DirectCast(Me.mStorage, RowReferenceCollectionBase).TableKey = tableId Then
                    DirectCast(Me.mStorage, RowReferenceCollectionBase).AppendToRowReferenceList(references)
                End If
                Return references
            End Get
        End Property

        ''' <summary>
        ''' Gets the row references if they belong to the specified column.
        ''' </summary>
        Friend Overrides ReadOnly Property RowReferences(ByVal tableId As Int32, ByVal columnId As Int32) As ReferenceValueList
            Get
                Dim references As ReferenceValueList
                references = New ReferenceValueList(True)
                ' Only the column key is compared; tableId is not used.
                If DirectCast(Me.mStorage, RowReferenceCollectionBase).ColumnKey = columnId Then
                    DirectCast(Me.mStorage, RowReferenceCollectionBase).AppendToRowReferenceList(references)
                End If
                Return references
            End Get
        End Property

        ''' <summary>
        ''' Gets the row references if the table has the specified classification and the column has the specified identity.
        ''' </summary>
        Friend Overrides ReadOnly Property RowReferences(ByVal classification As ClassificationBase, ByVal identity As IdentityBase, ByVal dataModel As Model) As ReferenceValueList
            Get
                Dim references As ReferenceValueList
                Dim modelTable As Table
                references = New ReferenceValueList(True)
                ' The table is fetched by the key held in storage, and the classification and then
                ' the column identity must both match before any row ids are copied.
                modelTable = dataModel.Tables.GetTable(DirectCast(Me.mStorage, RowReferenceCollectionBase).TableKey)
                If modelTable.Classifications.Contains(classification.Key) Then
                    If modelTable.Columns.GetColumn(DirectCast(Me.mStorage, RowReferenceCollectionBase).ColumnKey).Identities.Contains(identity) Then
                        DirectCast(Me.mStorage, RowReferenceCollectionBase).AppendToRowReferenceList(references)
                    End If
                End If
                Return references
            End Get
        End Property

        ''' <summary>
        ''' Gets the row references if the column has the specified identity.
        ''' </summary>
        Friend Overrides ReadOnly Property IdentityRowReferences(ByVal identity As IdentityBase, ByVal dataModel As Model) As ReferenceValueList
            Get
                Dim references As ReferenceValueList
                Dim modelTable As Table = Nothing
                Dim column As ColumnBase = Nothing
                references = New ReferenceValueList(True)
                ' The Try lookups make a table or column that is absent from the model give an
                ' empty list.
                If dataModel.Tables.TryGetTable(DirectCast(Me.mStorage, RowReferenceCollectionBase).TableKey, modelTable) Then
                    If modelTable.Columns.TryGetColumn(DirectCast(Me.mStorage, RowReferenceCollectionBase).ColumnKey, column) Then
                        If column.Identities.Contains(identity) Then
                            DirectCast(Me.mStorage, RowReferenceCollectionBase).AppendToRowReferenceList(references)
                        End If
                    End If
                End If
                Return references
            End Get
        End Property

        ''' <summary>
        ''' Gets the available cells of the referenced rows.
        ''' </summary>
        Friend Overrides ReadOnly Property AvailableCells(ByVal dataModel As Model) As List(Of Cell)
            Get
                Dim cells As List(Of Cell)
                Dim modelTable As Table = Nothing
                Dim tableRow As Row = Nothing
                cells = New List(Of Cell)
                ' The table comes through dataModel.Helper, and TableKey is read before
                ' enumerating, so storage must be present here.
                If dataModel.Helper.TryGetTable(Me.TableKey, modelTable) Then
                    For Each rowId As Int32 In DirectCast(Me.mStorage, RowReferenceCollectionBase)
                        ' Row ids that no longer resolve to a row in the table are skipped.
                        If modelTable.TryGetRow(rowId, tableRow) Then
                            Dim rowCell As Cell = tableRow.Cells(Me.ColumnKey)
                            ' Cells whose status is not Available are left out, so the result can
                            ' be shorter than Count.
                            If rowCell.Status = CellStatus.Available Then
                                cells.Add(rowCell)
                            End If
                        End If
                    Next
                End If
                Return cells
            End Get
        End Property

        ''' <summary>
        ''' Gets the references of the cells of the referenced rows.
        ''' </summary>
        Friend Overrides ReadOnly Property CellReferences(ByVal dataModel As Model) As List(Of CellReference)
            Get
                Dim references As New List(Of CellReference)
                ' Both keys are read once before the loop, so the storage is not cast again for
                ' every row; no model lookup is done, so the row ids are not checked against the
                ' table.
                Dim tableKeyValue As Int32 = Me.TableKey
                Dim columnKeyValue As Int32 = Me.ColumnKey
                For Each rowId As Int32 In DirectCast(Me.mStorage, RowReferenceCollectionBase)
                    references.Add(New CellReference(tableKeyValue, columnKeyValue, rowId))
                Next
                Return references
            End Get
        End Property

    End Class

End Namespace
