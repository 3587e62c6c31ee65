' Stores the cells of one row, keyed by the integer value of each cell's column key. Cells are
' held in no container at first, then in a list, then in a dictionary once an eleventh distinct
' column is added. CellByColumnKeyValue is the lookup used by the read, add and remove-by-key
' paths. When no stored cell exists, Item builds a cell from a referenced-by column or from the
' table's columns. Removing and clearing dispose cells, RemoveCell takes a cell out of storage,
' Clear and DisposeAll return to the empty starting mode, and Compact shrinks storage and deflates
' list values.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModel

    ''' <summary>Represents a full access row cell collection.</summary>
    Public NotInheritable Class FullAccessRowCellCollection
        Inherits RowCellCollection

#Region "Constructor and Private Fields"

        ''' <summary>
        ''' Uninitialized is zero, so a new collection starts in it with both containers Nothing.
        ''' The mode decides which of mCellsList or mCellsDictionary is live, and at most one of
        ''' them is non-Nothing at a time.
        ''' </summary>
        Private Enum CollectionMode
            Uninitialized = 0
            CellList = 1
            CellDictionary = 2
        End Enum

        'Number of cells kept in the list before switching to the dictionary
        Private Const ListToDictionaryThreshold As Integer = 10

        ''' <summary>
        ''' Used only in CellDictionary mode and keyed by ColumnKeyValue, so a column maps to at
        ''' most one cell.
        ''' </summary>
        Private mCellsDictionary As Dictionary(Of Integer, Cell)
        ''' <summary>
        ''' Used only in CellList mode. It holds at most ListToDictionaryThreshold cells and is
        ''' searched linearly.
        ''' </summary>
        Private mCellsList As List(Of Cell)

        ''' <summary>
        ''' Once CellDictionary is reached, the mode stays there through removals. Only Clear and
        ''' DisposeAll move it back to Uninitialized.
        ''' </summary>
        Private mMode As CollectionMode

        ''' <summary>
        ''' No storage is allocated here; the first AddCellInternal call creates the list.
        ''' </summary>
        Friend Sub New(ByVal parent As Row)
            MyBase.New(parent)
        End Sub

#End Region

#Region "Properties"

        '#################################################################################################
        ' COUNT - O(1)
        '#################################################################################################
        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Each mode reads its own container, so Uninitialized reports 0 without touching
                ' the Nothing fields.
                Select Case Me.mMode
                    Case CollectionMode.Uninitialized
                        Return 0
                    Case CollectionMode.CellList
                        Return Me.mCellsList.Count
                    Case CollectionMode.CellDictionary
                        Return Me.mCellsDictionary.Count
                End Select
            End Get
        End Property
#End Region

#Region "IRowCellCollection Methods - GetItem / Contains / Remove"

        '#################################################################################################
        ' CONTAINS - O(n)
        '#################################################################################################
        Public Overrides ReadOnly Property Contains(ByVal key As ColumnKey) As Boolean
            Get
                Me.CheckDisposed()

                ' A stored cell wins. A referenced-by column is consulted only when none exists,
                ' so Contains can be True for a column that has no stored cell.
                If Me.CellByColumnKeyValue(key.Value) IsNot Nothing Then
                    Return True
                End If

                'The cell is treated as contained in collection if there is a
                'referenced by column for the key.
                Dim refColumn As ColumnBase = Me.GetReferencedByColumn(key.Value)
                If refColumn Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        '#################################################################################################
        ' GET ITEM / OVERRIDES (BY COLUMN KEY) - O(n)
        '#################################################################################################
        Friend Overrides ReadOnly Property Item(ByVal columnKeyValue As Integer) As Cell
            Get

                Me.CheckDisposed()

                'Find the cell having the given key.
                Dim cell As Cell = Me.CellByColumnKeyValue(columnKeyValue)
                If cell IsNot Nothing Then
                    Return cell
                End If

                'If cell = Nothing, check whether there is a matching referenced column instead of a cell.
                Dim refColumn As ColumnBase = Me.GetReferencedByColumn(columnKeyValue)

                ' Such cells are built on each call from the parent row's ReferencedBy values and
                ' are not stored in this collection.
                If refColumn IsNot Nothing Then
                    'Yes, we have a referenced by column. Get the cell values of source column, which is
                    'referenced by referencedByColumn. Then create "cell" object based on its values.
                    Dim refValues As ReferenceValueList = Me.Parent.ReferencedBy(DirectCast(refColumn, ReferencedByColumn))
                    Return New Cell(refValues, Me.Parent, refColumn)
                End If

                'No cell and no referenced by column. Look up the column in the table.
                refColumn = Me.Parent.Table.Columns.ItemByKeyValue(columnKeyValue)
                ' Example: for key value 7 with no cell and no referenced-by column, a table
                ' column with value 7 yields a cell marked Unavailable for that column. An unknown
                ' value yields a cell tied only to the row.
                If refColumn Is Nothing Then
                    Return New Cell(Me.Parent)
                End If
                Return New Cell(CellStatus.Unavailable, Me.Parent, refColumn)
            End Get
        End Property

        '#################################################################################################
        ' GET ITEM (BY KEY) - O(n)
        '#################################################################################################
        Public Overrides ReadOnly Property Item(ByVal key As ColumnKey) As Cell
            Get
                ' The ColumnKey overload unwraps the key, so both overloads share one lookup and
                ' fallback chain.
                Return Me.Item(key.Value)
            End Get
        End Property

#Region "Add / Remove / Clear / Dispose"

        '#################################################################################################
        ' ADD (BY KEY) - O(n)
        '#################################################################################################
        Protected Overrides Sub AddCell(ByVal item As Cell)

            ' All adding, including replacement and the list-to-dictionary switch, is done by
            ' AddCellInternal.
            Me.AddCellInternal(item)

        End Sub

        '#################################################################################################
        ' REMOVE (INTERNAL - BY KEY) - O(n)
        '#################################################################################################
        Protected Friend Overrides Function RemoveInternal(ByVal key As CellKey) As Boolean
            Me.CheckDisposed()

            'Try to remove the key only if it matches the row
            If Me.Parent.Key = key.RowKey Then
                ' A key from another row returns False without touching this row's cells.
                Return Me.RemoveInternal(key.ColumnKey)
            Else
                Return False
            End If
        End Function

        '#################################################################################################
        ' REMOVE (BY COLUMNKEY) - O(n)
        '#################################################################################################
        Protected Friend Overrides Function RemoveInternal(ByVal key As ColumnKey) As Boolean
            Me.CheckDisposed()

            'Get the cell referenced by key
            Dim sourceCell As Cell = Me.CellByColumnKeyValue(key.Value)
            ' No stored cell means nothing to remove, and cells synthesized from referenced-by
            ' columns are never removed through this path.
            If sourceCell Is Nothing Then
                Return False
            End If

            'Disposing the cell removes it from the list.
            If sourceCell.HasNonEmptyValue Then
                ' The result is True only when the removed cell held a non-empty value. A cell
                ' with an empty value is still disposed but reports False.
                sourceCell.Dispose()
                Return True
            Else
                sourceCell.Dispose()
                Return False
            End If
        End Function


        '#################################################################################################
        ' REMOVE (CELL) - O(n)
        '#################################################################################################
        Friend Overrides Sub RemoveCell(item As Cell)
            'Remove the cell only if present (the column's value count and the cell's references are
            'handled by the callers, RowCellCollection.SetCell and Remove)
            Dim removeSuccess As Boolean = False
            ' The dictionary removes by column key value and the list by matching the cell itself;
            ' in Uninitialized there is nothing to remove. The mode is not changed here even when
            ' the last cell goes.
            Select Case Me.mMode
                Case CollectionMode.Uninitialized
                Case CollectionMode.CellDictionary
                    removeSuccess = Me.mCellsDictionary.Remove(item.Key.ColumnKeyValue)
                Case CollectionMode.CellList
                    removeSuccess = Me.mCellsList.Remove(item)
            End Select
        End Sub

        '#################################################################################################
        ' CLEAR - O(n)
        '#################################################################################################
        Public Overrides Sub Clear()
            Me.CheckDisposed()

            'Copy the cells first, because disposing a cell removes it from the collection.
            Dim cells As New List(Of Cell)
            Dim otherCell As Cell
            ' The copy is required because changing the list or dictionary while its own
            ' enumerator is running makes that enumerator throw.
            Select Case Me.mMode
                Case CollectionMode.CellList
                    For Each otherCell In Me.mCellsList
                        cells.Add(otherCell)
                    Next
                Case CollectionMode.CellDictionary
                    For Each pair As KeyValuePair(Of Integer, Cell) In Me.mCellsDictionary
                        cells.Add(pair.Value)
                    Next
            End Select

            For Each otherCell In cells
                ' A cell already disposed, earlier or by an earlier iteration of this loop, is
                ' skipped so Dispose is not repeated.
                If Not otherCell.IsDisposed Then
                    otherCell.Dispose()
                End If
            Next

            ' Resetting both fields and the mode makes the next add start a fresh list, even if a
            ' disposal left cells behind.
            Me.mCellsList = Nothing
            Me.mCellsDictionary = Nothing
            Me.mMode = CollectionMode.Uninitialized

        End Sub


        '#################################################################################################
        ' DISPOSE - O(n)
        '#################################################################################################
        Friend Overrides Sub DisposeAll()

            ' The base disposal runs first while the storage is still in place. Only then are both
            ' containers dropped and the mode reset.
            MyBase.DisposeAll()

            Me.mCellsList = Nothing
            Me.mCellsDictionary = Nothing
            Me.mMode = CollectionMode.Uninitialized
        End Sub

#End Region



#Region "Custom Enrichments"

        '#################################################################################################
        ' GET BY COLUMN KEY VALUE
        '#################################################################################################
        Private ReadOnly Property CellByColumnKeyValue(ByVal columnKeyValue As Integer) As Cell
            Get
                Dim i As Integer
                Dim cell As Cell = Nothing
                Dim limit As Integer
                ' List mode compares each cell's ColumnKeyValue in order and returns the first
                ' match. Dictionary mode is a hash lookup, and Uninitialized falls through to the
                ' final Nothing.
                Select Case Me.mMode
                    Case CollectionMode.CellList
                        limit = Me.mCellsList.Count - 1
                        For i = 0 To limit
                            cell = Me.mCellsList.Item(i)
                            If cell.Key.ColumnKeyValue = columnKeyValue Then
                                Return cell
                            End If
                        Next
                        Return Nothing
                    Case CollectionMode.CellDictionary
                        ' The local cell variable is reused as the TryGetValue output.
                        If Me.mCellsDictionary.TryGetValue(columnKeyValue, cell) Then
                            Return cell
                        End If
                        Return Nothing
                End Select
                Return Nothing
            End Get
        End Property


        '#################################################################################################
        ' ADD / ADD AS LAST
        '#################################################################################################
        Friend Sub AddCellInternal(ByVal item As Cell)
            Dim otherCell As Cell
            Dim i, limit As Integer

            'Replace an existing cell of the same column
            otherCell = Me.CellByColumnKeyValue(item.Key.ColumnKeyValue)
            ' Replacing leaves the count unchanged, so no threshold check is needed. In list mode
            ' the new cell goes to the end, which changes enumeration order. The replaced cell is
            ' taken out of storage but not disposed here.
            If otherCell IsNot Nothing Then
                Me.RemoveCell(otherCell)
                Select Case Me.mMode
                    Case CollectionMode.CellList
                        Me.mCellsList.Add(item)
                    Case CollectionMode.CellDictionary
                        Me.mCellsDictionary.Add(item.Key.ColumnKeyValue, item)
                End Select
            Else
                Select Case Me.mMode
                    Case CollectionMode.CellDictionary
                        Me.mCellsDictionary.Add(item.Key.ColumnKeyValue, item)
                    Case CollectionMode.Uninitialized
                        'Create the list
                        Me.mCellsList = New List(Of Cell)
                        Me.mMode = CollectionMode.CellList
                        Me.mCellsList.Add(item)
                    Case CollectionMode.CellList
                        ' Example: with 10 cells in the list, an 11th column creates a dictionary
                        ' sized 11, copies the 10 cells, drops the list and adds the new cell.
                        ' When the list held 9, the 10th cell still goes into the list.
                        If Me.mCellsList.Count = ListToDictionaryThreshold Then
                            'Convert mode to dictionary
                            Me.mCellsDictionary = New Dictionary(Of Integer, Cell)(Me.mCellsList.Count + 1)
                            Me.mMode = CollectionMode.CellDictionary
                            limit = Me.mCellsList.Count - 1
                            For i = 0 To limit
                                otherCell = Me.mCellsList(i)
                                ' Dictionary Add throws on a repeated key. The list never holds
                                ' two cells of one column, because AddCellInternal checks for an
                                ' existing cell before every add.
                                Me.mCellsDictionary.Add(otherCell.Key.ColumnKeyValue, otherCell)
                            Next
                            Me.mCellsList = Nothing
                            Me.mCellsDictionary.Add(item.Key.ColumnKeyValue, item)
                        Else
                            Me.mCellsList.Add(item)
                        End If
                End Select
            End If

        End Sub

        '#################################################################################################
        ' COMPACT STORAGE
        '#################################################################################################
        Friend Sub Compact()

            Select Case Me.mMode
                Case CollectionMode.CellList
                    ' TrimExcess is called only when capacity exceeds count, lowering capacity to
                    ' the count.
                    If Me.mCellsList.Capacity <> Me.mCellsList.Count Then
                        Me.mCellsList.TrimExcess()
                    End If
                Case CollectionMode.CellDictionary
                    ' The dictionary is rebuilt at exactly its current count, releasing capacity
                    ' left over from growth or removals. The old dictionary is replaced as a
                    ' whole.
                    Dim compacted As New Dictionary(Of Integer, Cell)(Me.mCellsDictionary.Count)
                    For Each pair As KeyValuePair(Of Integer, Cell) In Me.mCellsDictionary
                        compacted.Add(pair.Key, pair.Value)
                    Next
                    Me.mCellsDictionary = compacted
            End Select

            ' Enumerates through GetEnumerator, so an Uninitialized collection runs no iterations.
            ' Only non-empty values of type CellValueList are deflated.
            For Each cell As Cell In Me
                If cell.HasNonEmptyValue Then
                    If TypeOf cell.Value Is CellValueList Then
                        DirectCast(cell.Value, CellValueList).Deflate()
                    End If
                End If
            Next

        End Sub


#End Region


#Region "Enumerator"

        '#################################################################################################
        ' GET ENUMERATOR
        '#################################################################################################
        Public Overrides Function GetEnumerator1() As IEnumerator
            ' The non-generic enumerator delegates to the generic one, so both see the same
            ' mode-dependent source.
            Return Me.GetEnumerator()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator(Of Cell)
            ' The live container's own enumerator is returned, so adding or removing cells while
            ' enumerating throws. Dictionary mode yields cells in the dictionary's order, which is
            ' not necessarily the order they were added.
            Select Case Me.mMode
                Case CollectionMode.CellList
                    Return Me.mCellsList.GetEnumerator()
                Case CollectionMode.CellDictionary
                    Return Me.mCellsDictionary.Values.GetEnumerator()
                Case Else
                    ' Uninitialized returns an empty enumerator rather than Nothing, so callers
                    ' can enumerate without checking the mode.
                    Dim emptyList As New List(Of Cell)
                    Return emptyList.GetEnumerator()
            End Select
        End Function

#End Region

#End Region

    End Class

End Namespace
