Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel.CellValues

    ''' <summary>
    ''' List of cell values. A list that can contain zero or more references to rows.
    ''' </summary>
    ''' <remarks>Use <see cref="ReferenceValueList"/> to store values for columns of type <see cref="ColumnType.Reference"/>.
    ''' </remarks>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class ReferenceValueList
        Inherits CellValueList
        Implements IEnumerable(Of ReferenceValue), IComparable(Of ReferenceValueList)

        ''' <summary>
        ''' Byte keeps the per-list state flag small.
        ''' </summary>
        Private Enum ListItemBehaviour As Byte

            ' empty list, no storage allocated
            [Empty] = 0

            ' items are stored in lstRows
            [List] = 1

            ' items are stored in hsetRows
            [HashSet] = 2

        End Enum


        ' how the items are currently stored
        Private lstItemBh As ListItemBehaviour


        ' zoznam rows, ktore su v cell v tomto liste
        Private lstRows As List(Of Long)
        ''' <summary>
        ''' lstRows is used only in the List state and hsetRows only in the HashSet state.
        ''' </summary>
        Private hsetRows As HashSet(Of Long)


        ' backlink to the parent row / column
        Private rowBack As Row
        Private colBack As ColumnBase

        ''' <summary>
        ''' Initialize resets this flag to False.
        ''' </summary>
        Private MakeReadOnly As Boolean

        Private _ltp As ListType

#Region " Lifecycle "

        ''' <summary>
        ''' Creates a new instance of <see cref="ReferenceValueList"/>.
        ''' </summary>
        Public Sub New()

            Me.New(0, False)

        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="ReferenceValueList"/>.
        ''' </summary>
        ''' <param name="capacity">Initial list capacity.</param>
        Public Sub New(ByVal capacity As Integer)

            Me.New(capacity, False)

        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="ReferenceValueList"/>.
        ''' </summary>
        ''' <param name="tableKeyValue">Table key.</param>
        ''' <param name="rowKeyValues">Row keys.</param>
        ''' <param name="count">Number of row keys.</param>
        Friend Sub New(ByVal tableKeyValue As Integer, ByVal rowKeyValues As IEnumerable(Of Integer), ByVal count As Integer)

            Me.New(count, True)

            Dim tmp As Table = Nothing

            ' Rows are added in the order given. tmp is shared across all of them.
            For Each rowKey As Integer In rowKeyValues

                ' vytvor novy ReferenceValue z rowKey
                Me.AddInternal(ReferenceValue.ComputeFullKey(tableKeyValue, rowKey), tmp)

            Next

            tmp = Nothing

        End Sub


        ''' <summary>
        ''' An empty list of the given type and capacity.
        ''' </summary>
        Friend Sub New(ByVal capacity As Integer, ByVal lstType As ListType)
            Me.Initialize(capacity, lstType)
        End Sub

        ''' <summary>
        ''' An empty list that rejects duplicates (UniqueList) or keeps them (List).
        ''' </summary>
        Private Sub New(ByVal capacity As Integer, ByVal uniqueEnforced As Boolean)
            Me.New(capacity, If(uniqueEnforced, ListType.UniqueList, ListType.List))
        End Sub

        ''' <summary>
        ''' Resets the type and read-only flag. A capacity of 0 or less leaves both stores Nothing
        ''' in the Empty state whatever the type; the first add then creates a list.
        ''' </summary>
        Private Sub Initialize(ByVal capacity As Integer, ByVal ltype As ListType)

            ' reset
            Me._ltp = ltype
            Me.MakeReadOnly = False

            ' Ak mame s istotou, ze list bude prazdny, je zbytocne zaoberat sa cimkolvek 
            ' co by sa malo v liste nachadzat 
            If (capacity <= 0) Then

                Me.lstItemBh = ReferenceValueList.ListItemBehaviour.Empty
                Return

            End If

            ' set-up
            Select Case (Me._ltp)

                Case ListType.[Unknown], ListType.UniqueList, ListType.List

                    Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List
                    Me.lstRows = New List(Of Long)(capacity)

                Case ListType.[Array]

                    ' poradove pole referenci (moze mat duplikaty)
                    Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List
                    Me.lstRows = New List(Of Long)(capacity)

                Case ListType.[Bag]

                    ' neporadove pole referenci, moze mat duplikaty
                    Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List
                    Me.lstRows = New List(Of Long)(capacity)

                Case ListType.[Set]

                    ' neporadova mnozina unikatnych referenci 
                    Me.lstItemBh = ReferenceValueList.ListItemBehaviour.HashSet
                    ' A Set starts straight in a hash set, with no preset capacity.
                    Me.hsetRows = New HashSet(Of Long)()

            End Select

        End Sub

#End Region

#Region " Memory "

        ''' <summary>
        ''' Optimizes memory usage for the list.
        ''' </summary>
        ''' <remarks>Trims the underlying storage to the number of items. A hash set with fewer than 20 items is turned back into a list.</remarks>
        Public Sub TrimExcess()

            ' ktory typ listu?
            Select Case (lstItemBh)

                Case ReferenceValueList.ListItemBehaviour.List

                    ' Returns early so a list already at its size is not reallocated.
                    If (lstRows.Capacity = lstRows.Count) Then Return

                    ' zmensit velkost
                    lstRows.TrimExcess()

                Case ReferenceValueList.ListItemBehaviour.HashSet

                    ' Below 20 items the hash set becomes a plain list again. The values keep the
                    ' hash set's enumeration order.
                    If (hsetRows.Count < 20) Then

                        ' zmenime typ
                        lstItemBh = ReferenceValueList.ListItemBehaviour.List

                        ' teraz presunme obsah hash-setu do obyc listu
                        lstRows = New List(Of Long)(hsetRows)

                        hsetRows = Nothing

                    Else

                        hsetRows.TrimExcess()

                    End If

            End Select

        End Sub

#End Region


#Region " Backlinks "

        ''' <summary>
        ''' Connects list to the model.
        ''' </summary>
        Friend Sub AssignBacklinks(ByVal row As Row, ByVal column As ColumnBase)

            rowBack = row
            colBack = column

        End Sub


        ''' <summary>
        ''' Gets the Data type of this List's items
        ''' </summary>
        Public Overrides ReadOnly Property DataType As ColumnType

            Get
                Return ColumnType.Reference

            End Get

        End Property


        ''' <summary>
        ''' Is the list connected?
        ''' </summary>
        Public ReadOnly Property IsConnected As Boolean

            Get
                ' Only rowBack is tested. AddInternal, Remove and Clear also use colBack when
                ' connected, so AssignBacklinks must set both.
                Return (Me.rowBack IsNot Nothing)

            End Get

        End Property

        ''' <summary>
        ''' Disconnects list from model
        ''' </summary>
        Friend Sub DisconnectFromModel()

            ' Clears the backlinks only. Call UnlinkListItemsWithModel first, while rowBack is
            ' still set, or the model keeps the links.
            rowBack = Nothing
            colBack = Nothing

        End Sub

#End Region


        Friend Sub SetReadOnlyBehaviour(ByVal [readOnly] As Boolean)

            ' Add, Remove, Clear, Merge, Subtract, Intersect and ReplaceItemsWith all throw
            ' NotSupportedException while this flag is set.
            MakeReadOnly = [readOnly]

        End Sub


        ''' <summary>
        ''' Gets whether the list is read-only.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As Boolean

            Get
                Return MakeReadOnly

            End Get

        End Property

        Public ReadOnly Property IsUniqueEnforced As Boolean

            Get
                ' Only Set and UniqueList reject duplicates and may move into the hash set.
                Return (_ltp = ListType.[Set] OrElse _ltp = ListType.[UniqueList])

            End Get

        End Property

        Public ReadOnly Property ValueCanBeEmpty As Boolean

            Get
                ' True only for the Array type.
                Return (_ltp = ListType.[Array])

            End Get

        End Property


        ''' <summary>
        ''' Gets the type of the list.
        ''' </summary>
        Public Overrides ReadOnly Property ListType As ListType

            Get
                Return _ltp

            End Get

        End Property


        ''' <summary>
        ''' Adds a new item to the list.
        ''' </summary>
        Public Sub Add(ByVal tableKey As TableKey, ByVal rowKey As RowKey)

            Me.AddInternal(ReferenceValue.ComputeFullKey(tableKey.Value, rowKey.Value), Nothing)

        End Sub


        ''' <summary>
        ''' Adds a new item to the list.
        ''' </summary>
        Public Sub Add(ByVal item As ReferenceValue)

            If (item Is Nothing) Then

                Throw New ArgumentNullException(My.Resources.Strings.ERR_STR_NULL_VALUE, My.Resources.Strings.ERR_VAL_NULL_VALUE)

            End If

            'add me!
            Me.AddInternal(item.FullValue, Nothing)

        End Sub


        ''' <summary>
        ''' Adds an item to the list.
        ''' </summary>
        ''' <param name="tableKeyValue">The table key value.</param>
        ''' <param name="rowKeyValue">The row key value.</param>
        Friend Sub AddInternal(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer)

            ' vytvor novy ReferenceValue z rowKey
            Me.AddInternal(ReferenceValue.ComputeFullKey(tableKeyValue, rowKeyValue), Nothing)

        End Sub


        Friend Sub AddInternal(ByVal item As Long)

            Me.AddInternal(item, Nothing)

        End Sub


        ''' <summary>
        ''' Order matters: read-only check, duplicate check, snapshot of the old value, store, then
        ''' link and event. A rejected duplicate therefore neither links nor raises an event. tmp is
        ''' passed on to LinkReference, so a caller can share it across several adds.
        ''' </summary>
        Friend Sub AddInternal(ByVal item As Long, ByVal tmp As Table)

            Dim m As Model = Nothing
            Dim cellStatusOfData As CellStatus

            ' value before the change, sent with the change event
            Dim valueBefore As ReferenceValueList = Nothing


            ' ak je ReadOnly
            If (Me.MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If


            ' co ak je to uniqueList?
            If (Me.IsUniqueEnforced) Then

                ' ak uz je v liste, potom tam uz nepridavaj
                If (Me.Contains(item)) Then Return

            End If


            If (Me.IsConnected) Then

                m = Me.rowBack.Model

                ' The snapshot is taken only when an event can go out, meaning events are not
                ' suspended or are being collected. It must be taken before the store so it holds
                ' the value before the change.
                If Not (m.IsSuspendedEvents) OrElse (m.IsCollectingEvents) Then

                    valueBefore = Me.Clone()

                End If

            End If


            ' was the list already holding items?
            If (Me.AddRowKey(item)) Then

                ' Old status is Unavailable when the list was empty before this add, Available
                ' otherwise. The new status sent below is always Available.
                cellStatusOfData = CellStatus.Available

            Else

                cellStatusOfData = CellStatus.Unavailable

            End If


            'is model connected? if not just add it to the list
            If Not (Me.IsConnected) Then

                ' A disconnected list only stores the value; the model is not told.
                Return

            End If


            ' link the referenced row in the model
            m.LinkReference(New ReferenceValue(item),
                            rowBack.TableKeyValue,
                            colBack.KeyValue,
                            rowBack.KeyValue,
                            tmp)

            If Not (m.IsSuspendedEvents) OrElse (m.IsCollectingEvents) Then

                m.OnCellValueChanged(New CellValueChangeEventArgs(Me.rowBack.TableKeyValue,
                                                                     Me.rowBack.KeyValue,
                                                                     Me.colBack.KeyValue,
                                                                     cellStatusOfData,
                                                                     CellStatus.Available,
                                                                     valueBefore,
                                                                     Me))

            End If

        End Sub


        ''' <summary>
        ''' Stores the row key. Returns <c>True</c> if the list already held items.
        ''' </summary>
        Private Function AddRowKey(ByVal item As Long) As Boolean

            ' Stores the value and tells the caller whether the list held items before.
            ' AddInternal turns that into the old cell status.
            Select Case (Me.lstItemBh)

                Case ReferenceValueList.ListItemBehaviour.Empty

                    ' Storage is created on the first add and is always a plain list, even for a
                    ' Set. A unique list moves to a hash set only once it grows past 20.
                    Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List
                    Me.lstRows = New List(Of Long)()
                    Me.lstRows.Add(item)

                    Return False

                Case ReferenceValueList.ListItemBehaviour.List

                    ' unikatny list s vela prvkami presunieme do hash-setu
                    If (Me.IsUniqueEnforced) AndAlso (Me.lstRows.Count = 20) Then

                        Me.lstItemBh = ReferenceValueList.ListItemBehaviour.HashSet
                        Me.hsetRows = New HashSet(Of Long)()

                        For Each rowKey As Long In Me.lstRows

                            Me.hsetRows.Add(rowKey)

                        Next

                        Me.hsetRows.Add(item)
                        Me.hsetRows.TrimExcess()
                        Me.lstRows = Nothing

                        Return True

                    End If

                    Me.lstRows.Add(item)

                    Return True

                Case ReferenceValueList.ListItemBehaviour.HashSet

                    Me.hsetRows.Add(item)

                    Return True

                Case Else

                    Return False

            End Select

        End Function

        ''' <summary>
        '''  Is the List Empty?
        ''' </summary>
        Public Overrides ReadOnly Property IsEmpty As Boolean

            Get
                Return (Me.lstItemBh = ReferenceValueList.ListItemBehaviour.Empty)

            End Get

        End Property


        ''' <summary>
        ''' Gets the number of items in the list.
        ''' </summary>
        Public Overrides ReadOnly Property Count As Integer

            Get
                Dim px As Integer

                Select Case (Me.lstItemBh)

                    Case ReferenceValueList.ListItemBehaviour.Empty

                        px = 0

                    Case ReferenceValueList.ListItemBehaviour.List

                        px = Me.lstRows.Count

                    Case ReferenceValueList.ListItemBehaviour.HashSet

                        px = Me.hsetRows.Count

                End Select

                Return px
            End Get

        End Property


        ''' <summary>
        ''' Gets whether the List contains the item.
        ''' </summary>
        Default Public ReadOnly Property Contains(ByVal item As ReferenceValue) As Boolean

            Get
                ' item must not be Nothing; reading Raw on Nothing throws NullReferenceException.
                Return Contains(item.FullValue)

            End Get

        End Property


        ''' <summary>
        ''' Gets whether the List contains the item.
        ''' </summary>
        Default Friend ReadOnly Property Contains(ByVal item As Long) As Boolean

            Get

                Select Case (Me.lstItemBh)

                    Case ReferenceValueList.ListItemBehaviour.Empty

                        Return False

                    Case ReferenceValueList.ListItemBehaviour.List

                        Return Me.lstRows.Contains(item)

                    Case ReferenceValueList.ListItemBehaviour.HashSet

                        Return Me.hsetRows.Contains(item)

                    Case Else

                        Return False

                End Select

            End Get

        End Property


        ''' <summary>
        ''' Are all the items contained within?
        ''' </summary>
        Public ReadOnly Property ContainsAll(ByVal items As IEnumerable(Of ReferenceValue)) As Boolean

            Get

                'is each found?
                For Each value As ReferenceValue In items

                    If Not Contains(value) Then

                        Return False

                    End If

                Next

                ' An empty items sequence gives True.
                Return True

            End Get

        End Property

        ''' <summary>
        ''' Are any of the items contained within?
        ''' </summary>
        Public ReadOnly Property ContainsAny(ByVal items As IEnumerable(Of ReferenceValue)) As Boolean

            Get

                'is any given item found on the list?
                For Each value As ReferenceValue In items

                    If Contains(value) Then

                        Return True

                    End If

                Next

                ' An empty items sequence gives False.
                Return False

            End Get

        End Property


        ''' <summary>
        ''' Are none of the items contained within?
        ''' </summary>
        Public ReadOnly Property ContainsNone(ByVal items As IEnumerable(Of ReferenceValue)) As Boolean

            Get

                For Each value As ReferenceValue In items

                    'was it found!
                    If (Contains(value)) Then

                        Return False

                    End If

                Next

                ' An empty items sequence gives True.
                Return True

            End Get

        End Property


        Public Function Rows(ByVal model As Model) As ReferenceValueListRows

            Return New ReferenceValueListRows(Me, model)

        End Function


        ''' <summary>
        ''' Adds all items of <paramref name="otherList"/> to this list.
        ''' </summary>
        ''' <param name="otherList">The list to merge with.</param>
        ''' <remarks>
        ''' Method throws an exception if the list is ReadOnly.
        ''' </remarks>
        Public Sub Merge(ByVal otherList As IEnumerable(Of ReferenceValue))

            If (Me.MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If

            ' A Nothing otherList changes nothing. Each value goes through Add, which throws on a
            ' Nothing value; values added before that throw stay in the list.
            If (otherList IsNot Nothing) Then

                For Each value As ReferenceValue In otherList

                    Me.Add(value)

                Next

            End If

        End Sub


        ''' <summary>
        ''' Subtracts <paramref name="otherList"/> from this list.
        ''' </summary>
        ''' <param name="otherList">Values to be removed from the list.</param>
        ''' <remarks>
        ''' Method throws an exception if the list is ReadOnly.
        ''' </remarks>
        Public Sub Subtract(ByVal otherList As IEnumerable(Of ReferenceValue))

            If (Me.MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If

            If (otherList IsNot Nothing) Then

                For Each value As ReferenceValue In otherList

                    ' Removes one occurrence per listed value. A value listed twice removes two
                    ' copies from an array or bag.
                    Me.Remove(value, True)

                Next

            End If

        End Sub


        ''' <summary>
        ''' Intersects <paramref name="otherList"/> against this list.
        ''' </summary>
        ''' <param name="otherList">Values to keep.</param>
        ''' <remarks>
        ''' Method throws an exception if the list is ReadOnly.
        ''' </remarks>
        Public Sub Intersect(ByVal otherList As IEnumerable(Of ReferenceValue))

            If (Me.MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If

            If (otherList IsNot Nothing) Then

                ' Keeps the values of otherList that this list holds, and ReplaceItemsWith removes
                ' the rest. A Nothing otherList leaves the list unchanged.
                Dim common As New List(Of ReferenceValue)()

                For Each value As ReferenceValue In otherList

                    If (Contains(value)) Then

                        common.Add(value)

                    End If

                Next

                Me.ReplaceItemsWith(common)

            End If

        End Sub


        ''' <summary>
        ''' Returns a deep copy of this list.
        ''' </summary>
        Public Function Clone() As ReferenceValueList

            ' create a new list of references
            Dim newList As ReferenceValueList

            Dim item As ReferenceValue
            Dim i As Integer

            newList = New ReferenceValueList(Me.Count, Me.IsUniqueEnforced)

            Select Case (Me.lstItemBh)

                Case ReferenceValueList.ListItemBehaviour.List

                    Dim maxKeyIndex As Integer

                    maxKeyIndex = (Me.lstRows.Count - 1)

                    ' List storage is copied by index to keep order and duplicates. Hash set
                    ' storage goes through the enumerator and Add.
                    For i = 0 To maxKeyIndex

                        newList.AddInternal(Me.lstRows(i))

                    Next

                Case Else

                    For Each item In Me

                        newList.Add(item)

                    Next

            End Select

            Return newList

        End Function


        ''' <summary>
        ''' Returns a deep copy of this list.
        ''' </summary>
        Public Function Clone(ByVal lstType As ListType) As ReferenceValueList

            ' create a new list of references
            Dim newList As ReferenceValueList

            Dim item As ReferenceValue
            Dim i As Integer

            ' If lstType enforces uniqueness, duplicates in this list collapse into one, because
            ' AddInternal skips values already held.
            newList = New ReferenceValueList(Me.Count, lstType)

            Select Case (Me.lstItemBh)

                Case ReferenceValueList.ListItemBehaviour.List

                    Dim maxKeyIndex As Integer

                    maxKeyIndex = (Me.lstRows.Count - 1)

                    For i = 0 To maxKeyIndex

                        newList.AddInternal(Me.lstRows(i))

                    Next

                Case Else

                    For Each item In Me

                        newList.Add(item)

                    Next

            End Select

            Return newList

        End Function

        ''' <summary>
        ''' Removes an item.
        ''' </summary>
        ''' <param name="item">The item to remove.</param>
        ''' <param name="onlyFirstOccurrence">When <c>False</c> all occurrences of the item are removed.</param>
        Public Function Remove(ByVal item As ReferenceValue, Optional ByVal onlyFirstOccurrence As Boolean = True) As Boolean

            Dim flagRemoved As Boolean
            Dim cX As Long

            Dim objModel As Model = Nothing
            Dim cellStatusOfData As CellStatus
            Dim valueBefore As ReferenceValueList = Nothing
            Dim tmp As Table = Nothing


            If (item Is Nothing) Then

                Throw New ArgumentNullException(My.Resources.Strings.ERR_STR_NULL_VALUE, My.Resources.Strings.ERR_VAL_NULL_VALUE)

            End If

            If (Me.MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If


            ' Same rule as in AddInternal: snapshot only when an event can go out, and before
            ' anything is removed.
            If (IsConnected) Then

                objModel = rowBack.Model

                If Not (objModel.IsSuspendedEvents) OrElse (objModel.IsCollectingEvents) Then

                    valueBefore = Me.Clone()

                End If

            End If


            Select Case (Me.lstItemBh)

                Case ReferenceValueList.ListItemBehaviour.Empty

                    flagRemoved = False

                Case ReferenceValueList.ListItemBehaviour.List

                    ' With onlyFirstOccurrence False the loop repeats until no copy is left. The
                    ' same flag goes to UnlinkReference, so the model can drop all matching links.
                    If (onlyFirstOccurrence) Then

                        flagRemoved = Me.lstRows.Remove(item.FullValue)

                    Else

                        flagRemoved = False

                        Do While Me.lstRows.Remove(item.FullValue)

                            flagRemoved = True

                        Loop

                    End If

                    ' if the list is now empty, release it
                    If (flagRemoved) AndAlso (Me.lstRows.Count = 0) Then

                        ' An emptied list releases its storage and returns to Empty, so IsEmpty
                        ' becomes True and the new cell status is Unavailable.
                        lstItemBh = ReferenceValueList.ListItemBehaviour.Empty
                        lstRows = Nothing
                        cellStatusOfData = CellStatus.Unavailable

                    Else

                        cellStatusOfData = CellStatus.Available

                    End If

                Case ReferenceValueList.ListItemBehaviour.HashSet

                    flagRemoved = Me.hsetRows.Remove(item.FullValue)
                    cellStatusOfData = CellStatus.Available

                    ' hash-set s malo prvkami presunieme spat do listu
                    If (flagRemoved) AndAlso (Me.hsetRows.Count = 20) Then

                        ' Back to a list at exactly 20 items, the size from which AddRowKey moved
                        ' it into the hash set on the next add. Example: 21 items, one removed, 20
                        ' left, stored as a list again.
                        Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List
                        Me.lstRows = New List(Of Long)(Me.hsetRows.Count)

                        For Each cX In Me.hsetRows

                            Me.lstRows.Add(cX)

                        Next

                        hsetRows = Nothing

                    End If

            End Select


            ' The model is told only when something was actually removed. The event goes from
            ' Available to the status set above.
            If (flagRemoved) AndAlso (IsConnected) Then

                ' unlink the referenced row in the model
                rowBack.Model.UnlinkReference(item, rowBack.TableKeyValue, colBack.KeyValue, rowBack.KeyValue, Not onlyFirstOccurrence, tmp)

                If Not (objModel.IsSuspendedEvents) OrElse (objModel.IsCollectingEvents) Then

                    objModel.OnCellValueChanged(New CellValueChangeEventArgs(Me.rowBack.TableKeyValue,
                                                                                Me.rowBack.KeyValue,
                                                                                Me.colBack.KeyValue,
                                                                                CellStatus.Available,
                                                                                cellStatusOfData,
                                                                                valueBefore,
                                                                                Me))

                End If

            End If

            Return flagRemoved

        End Function

        ''' <summary>
        ''' Removes all items from the list.
        ''' </summary>
        Public Sub Clear()

            Dim item As Long
            Dim tableKeyValue As Integer
            Dim columnKeyValue As Integer
            Dim rowKeyValue As Integer
            Dim tmp As Table


            If (Me.MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If


            ' Every item is unlinked before the storage is dropped. Clear raises no cell change
            ' event.
            If (Me.IsConnected) AndAlso (Me.lstItemBh <> ReferenceValueList.ListItemBehaviour.Empty) Then

                tableKeyValue = Me.rowBack.TableKeyValue
                columnKeyValue = Me.colBack.KeyValue
                rowKeyValue = Me.rowBack.KeyValue

                If (Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List) Then

                    For Each item In Me.lstRows

                        ' unlink each referenced row
                        tmp = Nothing
                        ' tmp is cleared before each call, so nothing from the previous unlink is
                        ' passed on.
                        rowBack.Model.UnlinkReference(New ReferenceValue(item), tableKeyValue, columnKeyValue, rowKeyValue, False, tmp)

                    Next

                ElseIf (Me.lstItemBh = ReferenceValueList.ListItemBehaviour.HashSet) Then

                    For Each item In Me.hsetRows

                        ' unlink each referenced row
                        tmp = Nothing
                        rowBack.Model.UnlinkReference(New ReferenceValue(item), tableKeyValue, columnKeyValue, rowKeyValue, False, tmp)

                    Next

                End If

            End If


            ' Storage is released even when disconnected. A connected list was already unlinked
            ' above.
            Me.lstItemBh = ReferenceValueList.ListItemBehaviour.Empty
            Me.lstRows = Nothing
            Me.hsetRows = Nothing

        End Sub

        ''' <summary>
        ''' Replaces all items present in <paramref name="newItems"/>.
        ''' </summary>
        ''' <param name="newItems">New items.</param>
        ''' <remarks>Removes all items missing from <paramref name="newItems"/> and adds the new ones.</remarks>
        Public Sub ReplaceItemsWith(ByVal newItems As IEnumerable(Of ReferenceValue))

            If (newItems Is Nothing) Then

                Throw New ArgumentNullException(My.Resources.Strings.ERR_STR_NULL_VALUE, My.Resources.Strings.ERR_VAL_NULL_VALUE)

            End If


            If (MakeReadOnly) Then

                Throw New NotSupportedException(My.Resources.Strings.ERR_STR_READONLY)

            End If

            Dim newItemf As ReferenceValue

            ' Items to drop are collected first and removed afterwards. Removing inside the For
            ' Each over Me would change the collection being enumerated.
            Dim removedList As New List(Of ReferenceValue)()


            ' collect items that are missing from the new items
            For Each gItem As ReferenceValue In Me

                Dim isFound As Boolean = False

                ' newItems is enumerated once for every current item and once more below, so it
                ' must be a sequence that can be enumerated repeatedly. The check costs current
                ' count times new count.
                For Each newItemf In newItems

                    If (newItemf = gItem) Then

                        isFound = True
                        Exit For

                    End If

                Next


                If Not (isFound) Then

                    removedList.Add(gItem)

                End If

            Next


            Dim rmv As ReferenceValue

            For Each rmv In removedList

                Me.Remove(rmv, True)

            Next


            ' prejdi vsetky objekty ktore sa nachadzaju v prichadzajucom liste
            For Each newItemf In newItems

                ' Nothing entries are skipped because Add throws on Nothing, and values already
                ' held are skipped so that kept values are not stored twice.
                If (newItemf Is Nothing) OrElse Contains(newItemf) Then

                    Continue For

                End If

                Me.Add(newItemf)

            Next

        End Sub


#Region " Items "

        ''' <summary>
        ''' Returns the values in the list as a <see cref="ReadOnlyCollection(Of T)"/>.
        ''' </summary>
        Public ReadOnly Property Items As ReadOnlyCollection(Of ReferenceValue)

            Get
                ' A new collection is built on each call, so later changes to the list do not show
                ' in a returned one.
                Return New ReadOnlyCollection(Of ReferenceValue)(Me.ToList())

            End Get

        End Property


        ''' <summary>
        ''' Returns the first item in the list.
        ''' </summary>
        Public ReadOnly Property First As ReferenceValue

            Get

                Select Case (Me.lstItemBh)

                    Case ReferenceValueList.ListItemBehaviour.List

                        Return New ReferenceValue(Me.lstRows.First())

                    Case ReferenceValueList.ListItemBehaviour.HashSet

                        Return New ReferenceValue(Me.hsetRows.First())

                    Case Else

                        ' An empty list returns Nothing.
                        Return Nothing

                End Select

            End Get

        End Property


#End Region

        ''' <summary>
        ''' Returns a string that represents the current object.
        ''' </summary>
        ''' <returns>A string that represents the current object.</returns>
        ''' <filterpriority>2</filterpriority>
        Public Overrides Function ToString() As String

            Return String.Format(System.Globalization.CultureInfo.CurrentCulture, My.Resources.Strings.LBL_STR_LIST_OF_COUNTITEMS, Count)

        End Function


        ''' <summary>
        ''' Value type
        ''' </summary>
        Public Overrides ReadOnly Property Type As String

            Get
                Return My.Resources.Strings.TBL_HDR_COL_VAL
            End Get

        End Property

#Region " Link list's rows to the model "

        ''' <summary>
        ''' Links the list's referenced rows in the model.
        ''' </summary>
        Friend Sub LinkListItemsWithModel()

            Dim refValue As ReferenceValue
            Dim tableKeyValue As Integer
            Dim columnKeyValue As Integer
            Dim rowKeyValue As Integer

            ' we need to tmp store previously used Table...
            Dim mTable As Table = Nothing

            ' mTable is shared across all items, so LinkReference can reuse the table from the
            ' previous item.
            If (Me.IsConnected) AndAlso (Me.lstItemBh <> ReferenceValueList.ListItemBehaviour.Empty) Then

                tableKeyValue = Me.rowBack.TableKeyValue
                columnKeyValue = Me.colBack.KeyValue
                rowKeyValue = Me.rowBack.KeyValue

                For Each refValue In Me

                    Me.rowBack.Model.LinkReference(refValue, tableKeyValue, columnKeyValue, rowKeyValue, mTable)

                Next

            End If

        End Sub

        ''' <summary>
        ''' Unlinks the list's referenced rows in the model.
        ''' </summary>
        Friend Sub UnlinkListItemsWithModel()

            Dim tableKeyValue As Integer
            Dim columnKeyValue As Integer
            Dim rowKeyValue As Integer

            Dim mTable As Table = Nothing

            ' Does nothing for an empty or disconnected list.
            If (Me.IsConnected) AndAlso (Me.lstItemBh <> ReferenceValueList.ListItemBehaviour.Empty) Then

                tableKeyValue = Me.rowBack.TableKeyValue
                columnKeyValue = Me.colBack.KeyValue
                rowKeyValue = Me.rowBack.KeyValue

                For Each element As ReferenceValue In Me

                    Me.rowBack.Model.UnlinkReference(element, tableKeyValue, columnKeyValue, rowKeyValue, False, mTable)

                Next

            End If

        End Sub

#End Region


#Region " Overriding Object methods "

        ''' <summary>
        ''' Gets the hash code of the list. Two equal lists must have the same hash code.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer

            ' An empty list hashes to 0. Otherwise the hash is the count xor the hashes of the
            ' distinct items, so order and repeats do not change it, as in Equals.
            If (Me.Count = 0) Then

                Return 0

            End If

            Dim hash As Integer = Me.Count
            For Each refValue As ReferenceValue In Me.Distinct()
                hash = hash Xor refValue.GetHashCode()
            Next
            Return hash

        End Function

        Public Overrides Function Equals(ByVal other As CellValueBase) As Boolean

            Dim otherAsList As ReferenceValueList

            If (TypeOf (other) IsNot ReferenceValueList) Then

                Return False

            End If

            otherAsList = CType(other, ReferenceValueList)

            If (Me.Count <> otherAsList.Count) Then

                Return False

            End If

            ' Order is ignored: the counts must match and every value of this list must be found
            ' in the other.
            For Each refValue As ReferenceValue In Me

                If (Not otherAsList.Contains(refValue)) Then

                    Return (False)

                End If

            Next

            Return (True)

        End Function

#End Region

#Region " Serialization "

        ''' <summary>
        ''' Appends string representation of this value to <see cref="StreamSectionWriter" />.
        ''' </summary>
        ''' <param name="writer">
        ''' A <see cref="StreamSectionWriter" /> object representing the target section in the target
        ''' stream.
        ''' </param>
        ''' <param name="prefixWithFieldCode">
        ''' When set to <c>true</c> the content is prefixed with the appropriate value 
        ''' indicator.
        ''' </param>
        Friend Overrides Sub AppendToStreamSection(ByVal writer As StreamSectionWriter, Optional ByVal prefixWithFieldCode As Boolean = True)

            ' Field code 10 comes first when asked for, then the count, then one 64-bit raw value
            ' per item in storage order. An Empty list writes only a count of 0.
            If (prefixWithFieldCode) Then writer.WriteByte(StreamFieldTypeCode.ReferenceList)

            ' pocet prvkov
            writer.WriteInt32(Me.Count)

            Select Case Me.lstItemBh

                Case ReferenceValueList.ListItemBehaviour.List

                    Dim tmpRowKey As Long

                    For Each tmpRowKey In Me.lstRows

                        ' zapis hodnot...
                        writer.WriteInt64(tmpRowKey)

                    Next

                Case ReferenceValueList.ListItemBehaviour.HashSet

                    Dim tmpRowKey As Long

                    For Each tmpRowKey In Me.hsetRows

                        ' zapis hodnot...
                        writer.WriteInt64(tmpRowKey)

                    Next

            End Select

        End Sub


        Friend Overrides Sub AppendToStream(ByVal stream As ContiguousMemoryStream, ByVal prefixWithFieldCode As Boolean)

            ' Writes the same layout as AppendToStreamSection; keep both in step.
            If (prefixWithFieldCode) Then stream.WriteByte(StreamFieldTypeCode.ReferenceList)

            ' pocet prvkov
            stream.WriteInt32(Me.Count)

            Select Case (Me.lstItemBh)

                Case ReferenceValueList.ListItemBehaviour.List

                    Dim rowKey As Long

                    For Each rowKey In Me.lstRows

                        ' zapis hodnot...
                        stream.WriteInt64(rowKey)

                    Next

                Case ReferenceValueList.ListItemBehaviour.HashSet

                    Dim rowKey As Long

                    For Each rowKey In Me.hsetRows

                        ' zapis hodnot...
                        stream.WriteInt64(rowKey)

                    Next

            End Select

        End Sub

        Friend Overrides ReadOnly Property ValueInternal As Object

            Get
                Return Me.Items
            End Get

        End Property

        Friend Overrides Sub Deflate()

            ' release unused memory
            Me.TrimExcess()

        End Sub

#End Region

        ''' <summary>
        ''' Packs a list of lists into this one list: the outer count first, then each inner list's
        ''' length followed by its items. Example: {{a, b}, {c}} is stored as 2, 2, a, b, 1, c.
        ''' Storage is written directly, so there is no uniqueness check, no model link and no
        ''' change event, and the storage stays a plain list whatever the list type.
        ''' </summary>
        Public Sub FromListOfList(ByVal items As IEnumerable(Of IEnumerable(Of ReferenceValue)))

            Dim i As Integer = 0

            ' Throws on a read-only list and, when connected, unlinks the previous items before
            ' the storage is replaced.
            Me.Clear()

            Me.lstRows = New List(Of Long)
            Me.lstItemBh = ReferenceValueList.ListItemBehaviour.List


            ' first item holds the number of inner lists
            Me.lstRows.Add(i)

            For Each itml As IEnumerable(Of ReferenceValue) In items

                i += 1

                Dim itemCount As Integer = 0
                ' Remembers the slot of the length placeholder so it can be filled in once the
                ' inner items have been counted.
                Dim indx As Integer = Me.lstRows.Count

                ' placeholder for the inner list length
                Me.lstRows.Add(itemCount)

                For Each h As ReferenceValue In itml

                    itemCount += 1
                    Me.lstRows.Add(h.FullValue)

                Next

                Me.lstRows(indx) = itemCount

            Next

            ' The outer count is only known after the loop, so slot 0 is patched last.
            Me.lstRows(0) = i

        End Sub


        ''' <summary>
        ''' Returns the list as a list of lists stored by <see cref="FromListOfList"/>.
        ''' </summary>
        Public Function AsListOfList() As List(Of List(Of ReferenceValue))

            ' Reads back the layout written by FromListOfList. A list not in that layout throws,
            ' and the exception is reported and turned into an empty result. An empty list ends up
            ' there too, because slot 0 does not exist.
            Try

                Dim listItems As New List(Of ReferenceValue)(Me.Count)

                For Each tp As ReferenceValue In Me

                    listItems.Add(tp)

                Next


                ' prvy udaj hovori kolko je vnutornych zoznamov
                Dim pos As Integer = 0
                ' Counts are stored as raw row values, so they are narrowed back to Integer here.
                ' A raw value outside Integer range throws OverflowException and ends in the
                ' catch.
                Dim outerCount As Integer = CInt(listItems(pos).FullValue)


                Dim retList As New List(Of List(Of ReferenceValue))(outerCount)


                For i As Integer = 1 To outerCount

                    pos = pos + 1

                    Dim internalCount As Integer = CInt(listItems(pos).FullValue)
                    Dim lst As New List(Of ReferenceValue)(internalCount)

                    retList.Add(lst)

                    For j As Integer = 1 To internalCount

                        pos = pos + 1
                        lst.Add(listItems(pos))

                    Next

                Next


                Return retList


            Catch ex As Exception

                ' report error
                Application.ReportError(My.Resources.Strings.ERR_STR_ERROR_DURING_EXPORT, ex)

                ' return an empty list
                Return New List(Of List(Of ReferenceValue))()

            End Try

        End Function


        ''' <summary>
        ''' Returns an enumerator that iterates through the row keys.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ReferenceValue) Implements IEnumerable(Of ReferenceValue).GetEnumerator

            Return New ReferenceValueEnumerator(Me)

        End Function


        ''' <summary>
        ''' Returns an enumerator that iterates through the collection.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

            Return (Me.GetEnumerator())

        End Function


        Friend Function GetRowKeyEnumerator() As IEnumerator(Of Long)

            Select Case (Me.lstItemBh)

                ' Returns an enumerator over an empty list rather than Nothing, so callers need no
                ' null check.
                Case ReferenceValueList.ListItemBehaviour.Empty

                    Dim tmpResult As New List(Of Long)()

                    Return tmpResult.GetEnumerator()

                Case ReferenceValueList.ListItemBehaviour.List

                    Return Me.lstRows.GetEnumerator()

                Case ReferenceValueList.ListItemBehaviour.HashSet

                    Return Me.hsetRows.GetEnumerator()

                Case Else

                    Return Nothing

            End Select

        End Function

        ''' <summary>
        ''' Handles debugger visualizer formatting.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue As String

            Get

                ' Any exception is returned as text so the debugger display never throws.
                Try

                    Dim rv As String
                    rv = "Reference List Value: " + CStr(Me.Count)

                    If (Me.IsConnected) Then

                        rv += " [CONNECTED]"

                    Else

                        rv += " [DISCONNECTED]"

                    End If


                    If (Me.IsReadOnly) Then

                        rv += " [READONLY]"

                    Else

                        rv += " [EDITABLE]"

                    End If


                    'label the value..
                    If (Me.IsUniqueEnforced) Then

                        rv += " [UNIQUE]"

                    Else

                        rv += " [LIST]"

                    End If


                    Return rv

                Catch ex As Exception

                    Return ex.Message

                End Try

            End Get

        End Property

        Public Function CompareTo(ByVal other As ReferenceValueList) As Integer Implements IComparable(Of ReferenceValueList).CompareTo

            Return Me.CompareToInternal(other)

        End Function

        Public Overrides Function CompareToInternal(ByVal other As CellValueBase) As Integer

            ' other must be a ReferenceValueList; the CType calls below throw InvalidCastException
            ' otherwise.
            Dim rv As Integer
            Dim lst1 As ReadOnlyCollection(Of ReferenceValue)
            Dim lst2 As ReadOnlyCollection(Of ReferenceValue)

            Dim c1 As Integer, i As Integer

            ' najprv porovnaj pocet prvkov
            rv = Me.Count.CompareTo(CType(other, ReferenceValueList).Count)

            ' The count decides first. With equal counts the items are compared pairwise in
            ' storage order, and the first difference decides.
            If (rv = 0) Then

                lst1 = Me.Items
                lst2 = CType(other, ReferenceValueList).Items

                c1 = (Me.Count - 1)

                ' porovnaj obsah
                For i = 0 To c1

                    rv = lst1(i).CompareTo(lst2(i))

                    If (rv <> 0) Then

                        Exit For

                    End If

                Next

            End If

            Return rv

        End Function

    End Class

End Namespace
