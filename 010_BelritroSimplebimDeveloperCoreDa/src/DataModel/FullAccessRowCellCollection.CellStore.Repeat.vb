' Keeps a row's cells in one of three modes: no storage (Closed), a list kept in the order cells
' were added, or a dictionary keyed by column key value. AddCellToStorage is the only place that
' moves from Closed to list and from list to dictionary. Count, Contains, removal, lookup and
' enumeration all branch on the current mode, and only the field that matches that mode holds
' data. The indexer returns a stored cell when there is one; otherwise it builds a new cell that
' is not stored. Clear and DisposeAll release both fields and return the collection to Closed.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>
    ''' Provides free access to the elements of the collection.
    ''' </summary>
    Public NotInheritable Class FullAccessRowCellCollection
        Inherits RowCellCollection

#Region "Private Fields"
        ''' <summary>
        ''' Holds data only in InOrder mode. Cells are appended, so their order is the order in
        ''' which they were added.
        ''' </summary>
        Private _cachedCellsInOrder As List(Of Cell) 'always contains the cells in the same order as are they in the row
        ''' <summary>
        ''' Holds data only in ByKey mode, keyed by Cell.Key.Value.
        ''' </summary>
        Private _cachedCellsByColumnKey As Dictionary(Of Integer, Cell) 'cache conitaning the cells, where the columnkeyvalue is the key of the dictionary

        ''' <summary>
        ''' Starts as Closed, because Closed is the enum's zero value, so no storage exists until
        ''' the first cell is added.
        ''' </summary>
        Private _managementStrategy As StorageKind
#End Region

#Region "Constructor"
        Friend Sub New(parent As Row)
            MyBase.New(parent)
        End Sub
#End Region

#Region "Public Properties"
        Public Overrides ReadOnly Property Count As Integer
            Get
                ' In Closed mode both fields are Nothing, so the count is 0.
                Select Case _managementStrategy
                    Case StorageKind.InOrder
                        Return _cachedCellsInOrder.Count
                    Case StorageKind.ByKey
                        Return _cachedCellsByColumnKey.Count
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Public Overrides ReadOnly Property Contains(key As ColumnKey) As Boolean
            Get
                CheckDisposed()

                ' Also true for a referenced-by column that has no stored cell, because the
                ' indexer builds that cell on demand.
                Return StoredCell(key.Value) IsNot Nothing OrElse GetReferencedByColumn(key.Value) IsNot Nothing
            End Get
        End Property
#End Region

#Region "Friend Methods"
        ''' <inheritdoc />
        Friend Overrides Function TryRemoveCellFromInternalStorage(item As Cell) As Boolean
            'Notice: Not calling the normal form of this method, just changing the storage (no need to call the base class' method), because this one is used only by the base class.
            Select Case _managementStrategy
                Case StorageKind.InOrder
                    Return _cachedCellsInOrder.Remove(item)
                Case StorageKind.ByKey
                    ' In ByKey mode this removes whatever cell is stored under item's column key
                    ' value, not a specific instance.
                    Return _cachedCellsByColumnKey.Remove(item.Key.Value)
                Case Else
                    Return False
            End Select
        End Function
#End Region

#Region "Public Methods"
        Public Overrides Sub Clear()
            CheckDisposed()

            ' The cells are copied into a separate list first, so the disposal loop does not
            ' enumerate the storage fields while cells are being disposed.
            Dim allCells As New List(Of Cell)

            Select Case _managementStrategy
                Case StorageKind.InOrder
                    For Each existingCell In _cachedCellsInOrder
                        allCells.Add(existingCell)
                    Next
                Case StorageKind.ByKey
                    For Each keyValuePair In _cachedCellsByColumnKey
                        allCells.Add(keyValuePair.Value)
                    Next
            End Select

            For Each existingCell In allCells
                If Not existingCell.IsDisposed Then
                    existingCell.Dispose()
                End If
            Next

            ' Dropping both fields and setting the mode to Closed means the next AddCellToStorage
            ' starts over with a new list.
            _cachedCellsInOrder = Nothing
            _cachedCellsByColumnKey = Nothing
            _managementStrategy = StorageKind.Closed
        End Sub
#End Region

#Region "Protected Methods"
        Protected Overrides Function TryAddCellToInternalStorage(newItem As Cell, oldItem As Cell) As Boolean
            ' Adding always goes through AddCellToStorage, which may also switch the storage mode.
            Return AddCellToStorage(newItem, oldItem)
        End Function

        Protected Friend Overrides Function TryRemoveCellFromInternalStorage(ByVal key As ColumnKey, ByRef removedCell As Cell) As Boolean

            ' Only stored cells are checked here. Unlike the indexer, no cell is created on
            ' demand, so a referenced-by column with nothing stored returns False.
            Dim existingCell = StoredCell(key.Value)

            If existingCell Is Nothing Then
                removedCell = Nothing
                Return False
            Else
                removedCell = existingCell
                ' Removal goes through the Cell overload, which applies the current mode's removal
                ' rule.
                TryRemoveCellFromInternalStorage(existingCell)
                Return True
            End If
        End Function
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Disposes the cell collection and releases all its resources, included its storage as well. <see cref="IDisposable.Dispose"/>.
        ''' </summary>
        Friend Overrides Sub DisposeAll()
            ' The base class is disposed first; after that the storage is released and the mode
            ' reset.
            MyBase.DisposeAll()

            _cachedCellsInOrder = Nothing
            _cachedCellsByColumnKey = Nothing
            _managementStrategy = StorageKind.Closed
        End Sub
#End Region

#Region "Indexer(s)"
        ''' <summary>
        ''' Cells are resolved in this order: a stored cell, then a newly built cell for a
        ''' referenced-by column, then an Unavailable cell for any other column in the table, and
        ''' finally a cell with only the parent row. None of the built cells is added to storage, so
        ''' each call returns a new instance.
        ''' </summary>
        Friend Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
            Get
                CheckDisposed()

                Dim existingCell As Cell = StoredCell(columnKeyValue)

                If existingCell IsNot Nothing Then
                    Return existingCell
                End If

                Dim columnBase As ColumnBase = GetReferencedByColumn(columnKeyValue)

                If columnBase IsNot Nothing Then 'referenced by column (referencevaluelist needs to be constructed)
                    ' The row's indexer for the referenced-by column supplies the value, which is
                    ' cast to ReferenceValueList and wrapped as the cell's value.
                    Dim referencedValues As ReferenceValueList = CType(CType(Parent, Row)(CType(columnBase, ReferencedByColumn)), ReferenceValueList)
                    Return New Cell(CType(referencedValues, CellValueBase), Parent, columnBase)
                End If

                columnBase = Parent.Table.Columns.TryGetColumn(columnKeyValue)

                If columnBase IsNot Nothing Then
                    ' The column exists in the table, but no cell is stored for it in this row.
                    Return New Cell(CellStatus.Unavailable, Parent, columnBase)
                End If

                Return New Cell(Parent)
            End Get
        End Property

        Public Overrides ReadOnly Property Item(key As ColumnKey) As Cell
            Get
                ' Forwards to the integer indexer, so both overloads share the same fallback
                ' rules.
                Return Item(key.Value)
            End Get
        End Property
#End Region

#Region "Strategy"
        Private Enum StorageKind
            Closed = 0
            InOrder = 1
            ByKey = 2
        End Enum
#End Region

#Region "Enumerators"
        ''' <inheritdoc />
        Public Overrides Function GetEnumerator() As IEnumerator(Of Cell)
            ' In ByKey mode the cells come out in the dictionary's value order, not in the order
            ' they were added.
            Select Case _managementStrategy
                Case StorageKind.InOrder
                    Return _cachedCellsInOrder.GetEnumerator
                Case StorageKind.ByKey
                    Return _cachedCellsByColumnKey.Values.GetEnumerator()
            End Select

            ' Closed mode has no storage, so an empty list's enumerator is returned.
            Dim emptyStorage As New List(Of Cell)
            Return emptyStorage.GetEnumerator
        End Function
#End Region

#Region "Private Functions"
        ''' <summary>
        ''' In InOrder mode this is a linear scan; in ByKey mode it is a hash lookup. It returns
        ''' Nothing when no cell is found or the mode is Closed.
        ''' </summary>
        Private ReadOnly Property StoredCell(ByVal columnKeyValue As Integer) As Cell
            Get
                Dim foundCell As Cell = Nothing

                Select Case _managementStrategy

                    Case StorageKind.InOrder

                        For i = 0 To _cachedCellsInOrder.Count - 1
                            foundCell = _cachedCellsInOrder(i)
                            If foundCell.Key.Value = columnKeyValue Then
                                Return foundCell
                            End If
                        Next

                        Return Nothing

                    Case StorageKind.ByKey

                        If _cachedCellsByColumnKey.TryGetValue(columnKeyValue, foundCell) Then
                            Return foundCell
                        End If

                        Return Nothing

                End Select

                Return Nothing
            End Get
        End Property

        Friend Function AddCellToStorage(newCell As Cell, oldCell As Cell) As Boolean
            ' When an existing cell that is not Unavailable is being replaced, the new cell is
            ' added with no size check, so the list can grow past ten. In Closed mode nothing is
            ' stored, yet True is returned. Dictionary.Add throws on a duplicate key, so the old
            ' cell's entry must already be removed before this call.
            If oldCell IsNot Nothing AndAlso oldCell.Status <> CellStatus.Unavailable Then
                Select Case _managementStrategy
                    Case StorageKind.InOrder
                        _cachedCellsInOrder.Add(newCell)
                    Case StorageKind.ByKey
                        _cachedCellsByColumnKey.Add(newCell.Key.Value, newCell)
                End Select
                Return True
            End If

            Select Case _managementStrategy
                Case StorageKind.InOrder
                    ' When the list already holds 10 cells, adding the 11th moves all ten into a
                    ' dictionary with capacity 11, then adds the new cell, leaving 11 entries in
                    ' ByKey mode.
                    If _cachedCellsInOrder.Count = 10 Then
                        _cachedCellsByColumnKey = New Dictionary(Of Integer, Cell)(_cachedCellsInOrder.Count + 1)
                        _managementStrategy = StorageKind.ByKey

                        For i = 0 To _cachedCellsInOrder.Count - 1
                            Dim existingCell = _cachedCellsInOrder(i)
                            _cachedCellsByColumnKey.Add(existingCell.Key.Value, existingCell)
                        Next

                        ' From this point only the dictionary is valid.
                        _cachedCellsInOrder = Nothing
                        _cachedCellsByColumnKey.Add(newCell.Key.Value, newCell)
                    Else
                        _cachedCellsInOrder.Add(newCell)
                    End If
                    Return True
                Case StorageKind.ByKey
                    _cachedCellsByColumnKey.Add(newCell.Key.Value, newCell)
                    Return True
                Case StorageKind.Closed
                    ' The first cell added allocates the list.
                    _cachedCellsInOrder = New List(Of Cell)
                    _managementStrategy = StorageKind.InOrder
                    _cachedCellsInOrder.Add(newCell)
                    Return True
            End Select
            ' Reached only for a mode value outside the three StorageKind members.
            Return False
        End Function
#End Region

#Region "Friend Method"
        ''' <summary>
        ''' Compacts the storage: the dictionary is rebuilt at exactly its current size, the list's
        ''' spare capacity is trimmed, and then every non-empty CellValueList value is deflated.
        ''' </summary>
        Friend Sub ConvertStorage()
            Select Case _managementStrategy
                Case StorageKind.ByKey
                    Dim newDictionary = New Dictionary(Of Integer, Cell)(_cachedCellsByColumnKey.Count)

                    For Each keyValuePair In _cachedCellsByColumnKey
                        newDictionary.Add(keyValuePair.Key, keyValuePair.Value)
                    Next
                    _cachedCellsByColumnKey = newDictionary
                Case StorageKind.InOrder
                    If _cachedCellsInOrder.Capacity <> _cachedCellsInOrder.Count Then _cachedCellsInOrder.TrimExcess()
            End Select

            ' Enumerates through GetEnumerator, so the cells visited come from whichever storage
            ' is now active.
            For Each currentCell In Me
                If currentCell.HasNonEmptyValue AndAlso TypeOf currentCell.Value Is CellValueList Then
                    CType(currentCell.Value, CellValueList).Deflate()
                End If
            Next
        End Sub

#End Region

#Region "Hiding_interface"
        ''' <summary>
        ''' The non-generic enumerator returns the generic one, so both follow the same storage
        ''' mode.
        ''' </summary>
        Public Overrides Function GetEnumerator1() As IEnumerator
            Return Me.GetEnumerator
        End Function
#End Region
    End Class
End Namespace
