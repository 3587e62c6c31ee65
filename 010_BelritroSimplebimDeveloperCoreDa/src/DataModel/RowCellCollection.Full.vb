Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel
Public NotInheritable Class FullAccessRowCellCollection
    Inherits RowCellCollection

#Region "Private variables"

    ''' <summary>
    ''' None means no storage is allocated and both the list and the dictionary are Nothing; Small
    ''' uses only the list and Large uses only the dictionary.
    ''' </summary>
    Private Enum StorageMode
        None = 0
        Small = 1
        Large = 2
    End Enum

    ''' <summary>
    ''' The list holds at most this many cells. Adding a new column to a full list moves every cell
    ''' into the dictionary, so the 11th distinct cell switches the row to Large.
    ''' </summary>
    Private Const MaxSmallCount As Integer = 10

    Private _mode As StorageMode

    Private _cellList As List(Of Cell)

    Private _cellDictionary As ChainedDictionary(Of Integer, Cell)


#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the number of elements actually contained in the <see cref="RowCellCollection"/>.
    ''' </summary>
    ''' <value>The number of element actually contained in the <see cref="RowCellCollection"/>.</value>
    Public Overrides ReadOnly Property Count As Integer
        Get
            ' With no storage allocated the count is 0, not an error.
            Select Case _mode
                Case StorageMode.None
                    Return 0
                Case StorageMode.Small
                    Return _cellList.Count
                Case StorageMode.Large
                    Return _cellDictionary.Count
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Gets the value whether a <see cref="Cell"/> in a <see cref="RowCellCollection"/> 
    ''' for the specified <see cref="Belritro.simplebim.Developer.Core.DataCube.Identification.ColumnKey"/> value 
    ''' exists or not.
    ''' </summary>
    ''' <value>Returns true if a <see cref="Cell"/> in a <see cref="RowCellCollection"/> for the specified key exists, 
    ''' false otherwise.</value>
    Public Overrides ReadOnly Property Contains(ByVal key As ColumnKey) As Boolean
        Get
            CheckDisposed()
            ' A stored cell or a referenced-by column counts as present. A plain table column with
            ' no stored cell gives False, even though Item returns a placeholder for it.
            If Not TryGetCell(key.Value) Is Nothing Then Return True
            Dim col As ColumnBase = DirectCast(GetReferencedByColumn(key.Value), ColumnBase)
            If Not col Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Gets the <see cref="Cell"/> with the specified key.
    ''' </summary>
    ''' <value>Contains the Cell in a table's row in the specified column.</value>
    Default Friend Overloads Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
        Get
            CheckDisposed()
            'first check if it is already there, then just return it, otherwise built it up
            Dim cll As Cell = TryGetCell(columnKeyValue)
            If Not cll Is Nothing Then Return cll

            'check whether the column is referenced by another table
            Dim column As ColumnBase = DirectCast(GetReferencedByColumn(columnKeyValue), ColumnBase)
            ' Lookup order is stored cell, then referenced-by column, then table column. Cells
            ' built here are returned without being stored in this collection.
            If column Is Nothing Then
                'retrieve the corresponding table column
                column = DirectCast(Parent.Table.Columns.ace(columnKeyValue), ColumnBase)
                If Not column Is Nothing Then
                    ' This is a placeholder for a table column that has no stored cell.
                    Return New Cell(CellStatus.Unavailable, Parent, column)
                End If
                ' The key matches no column, so the cell gets only the parent row.
                Return New Cell(Parent)
            End If

            Dim reference As ReferenceValueList = Parent(DirectCast(column, ReferencedByColumn))
            cll = New Cell(reference, Parent, column)
            Return cll 'always return the new created cell
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Cell"/> with the specified key.
    ''' </summary>
    ''' <value>Contains the Cell in a table's row in the column with the specified key obtained from the specified key.</value>
    Default Public Overloads Overrides ReadOnly Property Item(ByVal key As ColumnKey) As Cell
        Get
            Return Me.Item(key.Value)
        End Get
    End Property


#End Region

#Region "Add"

    ''' <summary>
    ''' Adds the specified cell, replacing an existing cell for the same column.
    ''' </summary>
    ''' <param name="item"></param>
    Protected Overrides Sub AddCell(ByVal item As Cell)
        InsertCell(item)
    End Sub

#End Region

#Region "Remove"

    ''' <summary>
    ''' Removes the cell with the specified key if it belongs to this row.
    ''' </summary>
    ''' <param name="key">The key of the relevant cell.</param>
    ''' <returns>True if a cell holding a value has been removed from the collection, false otherwise.</returns>
    Protected Friend Overrides Function RemoveInternal(ByVal key As CellKey) As Boolean
        CheckDisposed()
        ' A key for another row is ignored, even if its column matches.
        If Not Parent.Key = key.RowKey Then Return False
        Return RemoveInternal(key.ColumnKey)
    End Function

    ''' <summary>
    ''' Removes the <see cref="Cell"/> for the specified key.
    ''' </summary>
    ''' <param name="key">The key of the cell for the specific column.</param>
    Protected Friend Overrides Function RemoveInternal(ByVal key As ColumnKey) As Boolean
        CheckDisposed()
        Dim c As Cell = TryGetCell(key.Value)
        If c Is Nothing Then Return False
        ' The cell is disposed either way. The result only tells whether it held a non-empty
        ' value, so an empty cell reports False.
        If Not c.HasNonEmptyValue Then
            c.Dispose()
            Return False
        End If
        c.Dispose()
        Return True
    End Function

    Friend Overrides Sub RemoveCell(ByVal item As Cell)
        Dim flag As Boolean = False
        Select Case _mode
            Case StorageMode.None
            Case StorageMode.Small
                flag = _cellList.Remove(item)
            Case StorageMode.Large
                flag = _cellDictionary.Remove(item.Key.UJwc7RUJZ())
            Case Else
        End Select
        ' The cell is released only if it was actually found in the current storage.
        If Not flag Then Return
        ReleaseCell(item)
    End Sub

#End Region

#Region "Others"

    ''' <summary>
    ''' Disposes all cells and empties the collection.
    ''' </summary>
    Public Overrides Sub Clear()
        CheckDisposed()
        ' Cells are copied out first so the list or dictionary is not enumerated while cells are
        ' disposed.
        Dim s As New List(Of Cell)
        Select Case _mode
            Case StorageMode.Small
                For Each ce As Cell In _cellList
                    s.Add(ce)
                Next
            Case StorageMode.Large
                For Each ce As KeyValuePair(Of Integer, Cell) In _cellDictionary
                    s.Add(ce.Value)
                Next
        End Select
        For Each e As Cell In s
            If Not e.IsDisposed Then e.Dispose()
        Next

        ' Clearing drops both stores and returns to None, so the next insert starts again with a
        ' small list.
        _cellList = Nothing
        _cellDictionary = Nothing
        _mode = StorageMode.None
    End Sub

    ''' <summary>
    ''' Disposes all allocated <see cref="Cell"/> including the collection itself and its allocations.
    ''' </summary>
    Friend Overrides Sub DisposeAll()
        ' The base cleanup runs before the storage references are dropped.
        MyBase.DisposeAll()
        If Not _cellList Is Nothing Then
            _cellList = Nothing
        End If

        If Not _cellDictionary Is Nothing Then
            _cellDictionary = Nothing
        End If
        _mode = StorageMode.None
    End Sub

#End Region

#Region "TryGetCell"

    Private Function TryGetCell(ByVal columnKeyValue As Integer) As Cell
        Dim cell As Cell = Nothing

        Select Case _mode
            Case StorageMode.Small
                ' This is a linear scan, which stays cheap because Small mode never holds more
                ' than MaxSmallCount cells.
                For i As Integer = 0 To _cellList.Count - 1
                    cell = _cellList(i)
                    If cell.Key.UJwc7RUJZ() = columnKeyValue Then Return cell
                Next
            Case StorageMode.Large
                If Not _cellDictionary.TryGetValue(columnKeyValue, cell) Then Return Nothing
                Return cell
        End Select

        ' None mode holds nothing, so every lookup misses.
        Return Nothing
    End Function

#End Region

#Region "AddCell"

    Friend Sub InsertCell(ByVal c As Cell)
        Dim existing As Cell = TryGetCell(c.Key.UJwc7RUJZ())
        ' Replacing keeps the count unchanged, so it never triggers the switch to the dictionary.
        If Not existing Is Nothing Then
            RemoveCell(existing)
            Select Case _mode
                Case StorageMode.Small
                    _cellList.Add(c)
                Case StorageMode.Large
                    _cellDictionary.Add(c.Key.UJwc7RUJZ(), c)
            End Select
        Else
            Select Case _mode
                Case StorageMode.None
                    _cellList = New List(Of Cell)
                    _mode = StorageMode.Small
                    _cellList.Add(c)
                Case StorageMode.Small
                    ' The list is only converted once it is full, so the switch happens once.
                    ' Nothing converts Large back to Small.
                    If _cellList.Count <> MaxSmallCount Then
                        _cellList.Add(c)
                    Else
                        _cellDictionary = New ChainedDictionary(Of Integer, Cell)
                        _mode = StorageMode.Large
                        For i As Integer = 0 To _cellList.Count - 1
                            Dim cll As Cell = _cellList(i)
                            _cellDictionary.Add(cll.Key.UJwc7RUJZ(), cll)
                        Next
                        ' The list is dropped after copying because Large mode reads only the
                        ' dictionary.
                        _cellList = Nothing
                        _cellDictionary.Add(c.Key.UJwc7RUJZ(), c)
                    End If
                Case StorageMode.Large
                    _cellDictionary.Add(c.Key.UJwc7RUJZ(), c)
            End Select
        End If
        c.Column.NCcP9MfxK()
    End Sub

#End Region

#Region "IEnumerable"

    ''' <summary>
    ''' Gets an enumerator that iterates through the <see cref="RowCellCollection"/>.
    ''' </summary>
    ''' <returns>IEnumerator, an enumerator for this collection.</returns>
    Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
        Return GetEnumerator()
    End Function

    ''' <summary>
    ''' Gets an enumerator that iterates through the <see cref="RowCellCollection"/>.
    ''' </summary>
    ''' <returns>IEnumerator, an enumerator for this collection.</returns>
    Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Cell)
        Select Case _mode
            Case StorageMode.Small
                Return _cellList.GetEnumerator()
            Case StorageMode.Large
                Return _cellDictionary.Values.GetEnumerator()
            Case Else
                ' With no storage, this returns an empty enumerator instead of Nothing.
                Dim l As New List(Of Cell)
                Return l.GetEnumerator()
        End Select
    End Function

#End Region

End Class
End Namespace
