Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.ComponentModel
Imports System.Globalization

Namespace DataModel.CellValues
  ''' <summary>
  ''' Represents a list of keys or identifications.<br/>
  ''' </summary>
  <DebuggerDisplay("{DebuggerDisplayValue}")>
  Partial Public NotInheritable Class ReferenceValueList
    Inherits CellValueList
    Implements IEnumerable(Of ReferenceValue)



#Region "Fields"

    Private Const THRESHOLD As Short = 20

#End Region

#Region "MemberVars"

#Region "Data Storage Vars"

    Private _listState As LISTSTATE

    'Deflated container
    Private _deflatedList As List(Of Long)

    'Inflated container
    Private _inflatedIds As HashSet(Of Long)

#End Region

#Region "Connection Related Vars"

    ''' <summary>
    ''' IsConnected checks only _row, yet notification code also uses _column. Connect and
    ''' Disconnect must therefore always set both fields together.
    ''' </summary>
    Private _row As Row
    Private _column As ColumnBase
    Private _isReadOnly As Boolean
    Private IsEnforcingUniqueness As Boolean

#End Region

#End Region


#Region "Enums"

    Private Enum LISTSTATE As Short
      Empty
      Deflated
      Inflated
    End Enum

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReferenceValueList"/> class.
    ''' </summary>
    Public Sub New()
      Me.New(0, False)
    End Sub
    ''' <inheritdoc cref="New"/>
    Public Sub New(enforceUnique As Boolean)
      Me.New(0, enforceUnique)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReferenceValueList"/> class.<br/>
    ''' Stores the items in the internal list with the specified initial capacity.
    ''' </summary>
    ''' <param name="capacity">Specifies how much space will be reserved for internal data.</param>
    Public Sub New(capacity As Integer)
      Me.New(capacity, False)
    End Sub
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ReferenceValueList"/> class.<br/>
    ''' Stores the items in the internal list with the specified initial capacity.
    ''' </summary>
    ''' <param name="tableKeyValue">Specifies the table key for all elements in the list.</param>
    ''' <param name="rowKeyValues">The row keys to be added to the list.</param>
    ''' <param name="count">Specifies how much space will be reserved for internal data.</param>
    Friend Sub New(tableKeyValue As Integer, rowKeyValues As IEnumerable(Of Integer), count As Integer)
      ' Passes True for enforceUnique, unlike the capacity-only constructor.
      Me.New(count, True)
      Dim rkv As Integer
      Dim table As Table = Nothing
      For Each rkv In rowKeyValues
        Me.AddValueAndTable(ReferenceValue.NewReferenceValue(tableKeyValue, rkv), table)
      Next
      table = Nothing
    End Sub

#End Region


#Region "Public Methods"

#Region "Helper"

    ''' <summary>
    ''' Releases unused memory of the internal containers.<br/>
    ''' An inflated list holding fewer than THRESHOLD (20) items is deflated.
    ''' </summary>
    Public Sub TrimExcess()
      Select Case _listState
        Case LISTSTATE.Deflated
          If _deflatedList.Capacity > _deflatedList.Count Then _deflatedList.TrimExcess()
        Case LISTSTATE.Inflated
          ' A hash set below THRESHOLD is copied into a list of exact size. Otherwise only its
          ' spare capacity is released.
          If _inflatedIds.Count < THRESHOLD Then
            _listState = LISTSTATE.Deflated
            _deflatedList = New List(Of Long)(_inflatedIds.Count)
            For Each id As Long In _inflatedIds
              _deflatedList.Add(id)
            Next
            _inflatedIds = Nothing
          Else
            _inflatedIds.TrimExcess()
          End If
        Case LISTSTATE.Empty
      End Select
    End Sub


    ''' <summary>
    ''' Initializes connection-related members for the reference value list.<br/>
    ''' Called by the row.
    ''' </summary>
    ''' <param name="row">The row associated with the reference value list.</param>
    ''' <param name="column">The column associated with the reference value list.</param>
    Friend Sub Connect(row As Row, column As ColumnBase)
      _row = row
      _column = column
    End Sub

#End Region


#Region "Properties"

    Public Overrides ReadOnly Property DataType As DataCube.DataModel.Columns.ColumnType
      Get
        Return ColumnType.Reference
      End Get
    End Property


    ''' <summary>
    ''' Gets a value indicating whether the list is connected to a row.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
      Get
        Return _row IsNot Nothing
      End Get
    End Property


    ''' <summary>
    ''' De-initializes connection-related members.<br/>
    ''' Called by the row.
    ''' </summary>
    Friend Sub Disconnect()
      _row = Nothing
      _column = Nothing
    End Sub


    ''' <summary>
    ''' Sets a value indicating whether the list was set from a source column. 
    ''' Such list is read-only.
    ''' </summary>
    Friend Sub SetIsReadOnly(isReadOnly As Boolean)
      _isReadOnly = isReadOnly
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the list was set from a source column. 
    ''' Such list is read-only.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean
      Get
        Return _isReadOnly
      End Get
    End Property


    ''' <summary>
    ''' Gets a value indicating whether the list was enforcing unique items moment at creation.
    ''' </summary>
    Public ReadOnly Property IsUniqueEnforced As Boolean
      Get
        Return Me.IsEnforcingUniqueness
      End Get
    End Property



    Friend Sub AddValueAndTable(tableKeyValue As Integer, rowKeyValue As Integer)
      Me.AddValueAndTable(ReferenceValue.NewReferenceValue(tableKeyValue, rowKeyValue))
    End Sub

    ''' <summary>
    ''' Adds the specified item to the end of the list.<br/>
    ''' If list is read-only as defined by the column, then an exception will be thrown. <br/>
    ''' To determine if the list is read-only, use the <see cref="IsReadOnly"/> property.
    ''' </summary>
    ''' <param name="tableKey">
    ''' Specifies the table key to the item that will be added.
    ''' </param>
    ''' <param name="rowKey">
    ''' Specifies the row key to the item that will be added.
    ''' </param>
    Public Sub Add(tableKey As TableKey, rowKey As RowKey)
      Me.AddValueAndTable(tableKey.Value, rowKey.Value)
    End Sub

    ''' <summary>
    ''' Adds the specified item to the end of the list.<br/>
    ''' If list is read-only as defined by the column, then an exception will be thrown. <br/>
    ''' To determine if the list is read-only, use the <see cref="IsReadOnly"/> property.
    ''' </summary>
    ''' <param name="item">
    ''' Specifies the scalar value list item that will be added.
    ''' </param>
    Public Sub Add(item As ReferenceValue)
      If item Is Nothing Then Throw New ArgumentNullException("item", "Cannot add null item to list.")

      ' The reference is passed on as its packed Long, and the read-only check happens in
      ' AddValueAndTable.
      Me.AddValueAndTable(item.GetValueAndTable())
    End Sub


    Friend Sub AddValueAndTable(valAndTable As Long)
      Me.AddValueAndTable(valAndTable, Nothing)
    End Sub
    Friend Sub AddValueAndTable(valAndTable As Long, table As Table)
      If Me.IsReadOnly Then
        Throw New NotSupportedException("Adding item is not allowed by the column, as the list is set as read-only.")
      End If

      ' For a unique list, a duplicate returns here before any state change or model notification,
      ' so each reference is announced to the model once.
      If Me.IsEnforcingUniqueness Then
        If Me.Contains(valAndTable) Then Return
      End If

      Select Case Me._listState
        Case LISTSTATE.Empty
          'Initialize list in list state deflate
          Me._listState = LISTSTATE.Deflated
          Me._deflatedList = New List(Of Long)
          'Add first (and only) item.
          Me._deflatedList.Add(valAndTable)

        Case LISTSTATE.Deflated
          'Add to list in deflated list state.
          If Me.IsEnforcingUniqueness AndAlso Me._deflatedList.Count = THRESHOLD Then
            Me._listState = LISTSTATE.Inflated
            Me._inflatedIds = New HashSet(Of Long)
            For Each id In Me._deflatedList
              Me._inflatedIds.Add(id)
            Next
            Me._inflatedIds.Add(valAndTable)
            ' Releases spare slots right after the copy of 21 items, the 20 old ones plus the new
            ' one.
            Me._inflatedIds.TrimExcess()
            Me._deflatedList = Nothing
          Else
            Me._deflatedList.Add(valAndTable) 'not sorted
          End If

        Case LISTSTATE.Inflated
          'Add to list in inflated list state.
          Me._inflatedIds.Add(valAndTable)

      End Select

      ' The model is told only after storage is updated. The packed Long is split back into the
      ' referenced row key and table key, which come first. They are followed by the key values of
      ' the owning table, column and row.
      If Me.IsConnected Then
        Me._row.Model.NotifyValueAdded(ReferenceValue.GetRowKeyValue(valAndTable), ReferenceValue.GetTableKeyValue(valAndTable), Me._row.Table.GetKeyValue(), Me._column.GetKeyValue(), Me._row.KeyValue, table)
      End If
    End Sub


    ''' <summary>
    ''' Gets a value indicating whether the values are empty or null.<br/>
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty As Boolean
      Get
        Return Me._listState = LISTSTATE.Empty
      End Get
    End Property


    Public Overrides ReadOnly Property Count As Integer
      Get
        Select Case Me._listState
          Case LISTSTATE.Empty
            Return 0
          Case LISTSTATE.Deflated
            Return Me._deflatedList.Count
          Case LISTSTATE.Inflated
            Return Me._inflatedIds.Count
        End Select
      End Get
    End Property


    ''' <summary>
    ''' Gets a value indicating whether the list contains the given item.<br/>
    ''' Uses the default means of comparison, <c>Object.Equals</c>.
    ''' </summary>
    ''' <param name="item">The object to locate in the list.</param>
    ''' <returns>True if the item is found in the list.</returns>
    ''' <exception cref="ArgumentNullException">item is null.</exception>
    Default Public ReadOnly Property Contains(item As ReferenceValue) As Boolean
      Get
        Return Me.Contains(item.GetValueAndTable())
      End Get
    End Property

    ''' <summary>
    ''' A deflated lookup is a linear scan, bounded by 20 items only for unique lists. Inflated
    ''' lookups use the hash set.
    ''' </summary>
    Default Friend ReadOnly Property Contains(item As Long) As Boolean
      Get
        Select Case Me._listState
          Case LISTSTATE.Empty
            Return False
          Case LISTSTATE.Deflated
            Return Me._deflatedList.Contains(item)
          Case LISTSTATE.Inflated
            Return Me._inflatedIds.Contains(item)
        End Select
      End Get
    End Property


    ''' <summary>
    ''' Gets a value indicating whether all of the given items are contained in this one keyListValue list.<br/>
    ''' Uses the default means of comparison, <c>Object.Equals</c>.
    ''' </summary>
    ''' <param name="items">The auch items to test if this list contains all of them.</param>
    ''' <returns>True if all the items are found in the list.</returns>
    ''' <exception cref="ArgumentNullException">item is null.</exception>
    Public ReadOnly Property ContainsAll(items As IEnumerable(Of ReferenceValue)) As Boolean
      Get
        For Each item In items
          If Not Me.Contains(item) Then Return False
        Next
        Return True
      End Get
    End Property
    ''' <summary>
    ''' Gets a value indicating whether at least one of the items are contained in this one keyListValue list.<br/>
    ''' Uses the default means of comparison, <c>Object.Equals</c>.
    ''' </summary>
    ''' <param name="items">The auch items to test if this list contains at least one of them.</param>
    ''' <returns>True if at least one of the items is found in the list.</returns>
    ''' <exception cref="ArgumentNullException">item is null.</exception>
    Public ReadOnly Property ContainsAny(items As IEnumerable(Of ReferenceValue)) As Boolean
      Get
        For Each item In items
          If Me.Contains(item) Then Return True
        Next
        Return False
      End Get
    End Property
    ''' <summary>
    ''' Gets a value indicating whether none of the items are contained in this one keyListValue list.<br/>
    ''' Uses the default means of comparison, <c>Object.Equals</c>.
    ''' </summary>
    ''' <param name="items">The list of items to test if this list is containing one of them.</param>
    ''' <returns>True if none of the items are found in the list.</returns>
    ''' <exception cref="ArgumentNullException">item is null.</exception>
    Public ReadOnly Property ContainsNone(items As IEnumerable(Of ReferenceValue)) As Boolean
      Get
        For Each item In items
          If Me.Contains(item) Then Return False
        Next
        Return True
      End Get
    End Property


    Public Function Rows(model As Model) As ReferenceValueListRows
      Return New ReferenceValueListRows(Me, model)
    End Function


#Region "Set Operations"

    ''' <summary>
    ''' Merge this list with another list and create a set union.<br/>
    ''' </summary>
    Public Sub Merge(otherList As IEnumerable(Of ReferenceValue))
      If Me._isReadOnly Then
        Throw New NotSupportedException("Setting merged data is not allowed by the column, as the list is set as read-only.")
      End If

      If otherList Is Nothing Then Return

      ' Add throws on a null entry. In a list allowing duplicates it also appends items already
      ' present, so the result is a set union only when uniqueness is enforced.
      For Each item In otherList
        Me.Add(item)
      Next

    End Sub


    ''' <summary>
    ''' Subtracts another list with this list and all equal elements from this list.
    ''' </summary>
    Public Sub Subtract(otherList As IEnumerable(Of ReferenceValue))
      If Me._isReadOnly Then
        Throw New NotSupportedException("Values are not allowed by the column to subract or change, as the list is set as read-only.")
      End If

      If otherList Is Nothing Then Return

      ' Each entry removes only its first occurrence, and Remove throws on a null entry.
      For Each item In otherList
        Me.Remove(item)
      Next

    End Sub


    ''' <summary>
    ''' Intersects another list with this list and removes all unequal elements from this list.
    ''' </summary>
    Public Sub Intersect(otherList As IEnumerable(Of ReferenceValue))
      If Me._isReadOnly Then
        Throw New NotSupportedException("Values are not allowed by the column to intesect or change, as the list is set as read-only.")
      End If

      If otherList Is Nothing Then Return

      ' Only items of otherList that this list already holds are kept. An empty otherList
      ' therefore clears the list, while Nothing leaves it unchanged.
      Dim commonSet = New List(Of ReferenceValue)
      For Each item In otherList
        If Me.Contains(item) Then
          commonSet.Add(item)
        End If
      Next

      Me.ReplaceItemsWith(commonSet)

    End Sub


    ''' <summary>
    ''' Clones the list and returns a shallow copy.
    ''' </summary>
    ''' <returns>The cloned object instance.</returns>
    Public Function Clone() As ReferenceValueList
      Dim val As ReferenceValue
      ' The copy takes this list's count as capacity and its uniqueness setting. The read-only
      ' flag and the row and column connection are not copied.
      Dim clonedList As New ReferenceValueList(Me.Count, Me.IsUniqueEnforced)
      For Each val In Me
        clonedList.Add(val)
      Next

      Return clonedList
    End Function

#End Region


    ''' <summary>
    ''' Removes the first occurrence of a specific object from the 
    ''' <see cref="ReferenceValueList"></see> keyListValue list.<br/>
    ''' If the object occurs multiple times and <paramref name="onlyFirstOccurrence"/>
    ''' is false, all occurances will be removed.<br/>
    ''' If list is read-only as defined by the column, then an exception will be thrown.
    ''' </summary>
    ''' <param name="item">The <see cref="ReferenceValue"/> to remove from the <see cref="ReferenceValueList"></see>.</param>
    ''' <param name="onlyFirstOccurrence">Specifies whether all occurance or only the first one will be removed.</param>
    ''' <returns>true if item was successfully removed; otherwise, false. This method also returns false if item is not found in the original <see cref="ReferenceValueList"></see>.</returns>
    Public Function Remove(item As ReferenceValue, Optional onlyFirstOccurrence As Boolean = True) As Boolean
      If item Is Nothing Then Throw New ArgumentNullException(NameOf(item), "Values are not allowed by the column to remove or change, as the list is set as read-only.")
      If Me._isReadOnly Then Throw New NotSupportedException("Removing item is not allowed by the column, as the list is set as read-only.")

      Dim listHasChanged As Boolean
      Select Case Me._listState
        Case LISTSTATE.Empty
          Return False
        Case LISTSTATE.Deflated
          If onlyFirstOccurrence Then
            listHasChanged = Me._deflatedList.Remove(item.GetValueAndTable())
          Else
            listHasChanged = False
            While Me._deflatedList.Contains(item.GetValueAndTable())
              Me._deflatedList.Remove(item.GetValueAndTable())
              listHasChanged = True
            End While
          End If

          ' The Empty state must never keep an empty container, because IsEmpty reads only the
          ' state. The Inflated branch needs no zero check because it deflates at 20.
          If listHasChanged AndAlso Me._deflatedList.Count = 0 Then
            Me._listState = LISTSTATE.Empty
            Me._deflatedList = Nothing
          End If
        Case LISTSTATE.Inflated
          listHasChanged = Me._inflatedIds.Remove(item.GetValueAndTable())

          ' Falling to exactly THRESHOLD on removal deflates again. An inflated list therefore
          ' always holds more than 20 items and a deflated unique list at most 20; 21 items minus
          ' one gives a 20-item list.
          If listHasChanged AndAlso Me._inflatedIds.Count = THRESHOLD Then
            Me._listState = LISTSTATE.Deflated
            Me._deflatedList = New List(Of Long)(Me._inflatedIds.Count)
            For Each id As Long In Me._inflatedIds
              Me._deflatedList.Add(id)
            Next
            Me._inflatedIds = Nothing
          End If
      End Select

      ' Only one removal notice is sent, even when several occurrences were removed with
      ' onlyFirstOccurrence set to false.
      If listHasChanged AndAlso Me.IsConnected Then
        Dim table As Table = Nothing
        Me._row.Model.NotifyValueRemoved(item, Me._row.Table.GetKeyValue(), Me._column.GetKeyValue(), Me._row.KeyValue, table)
      End If

      Return listHasChanged
    End Function


    ''' <summary>
    ''' Removes all elements from the list.<br/>
    ''' If list is read-only as defined by the column, then an exception will be thrown.
    ''' </summary>
    ''' <exception cref="NotSupportedException">Removing item is not allowed by the column, as the list is set as read-only.</exception>
    Public Sub Clear()
      If Me._isReadOnly Then
        Throw New NotSupportedException("Removing items is not allowed by the column, as the list is set as read-only.")
      End If

      ' Every stored reference is announced as removed before the containers are dropped, since
      ' the notices enumerate them. A disconnected or empty list is just reset.
      If Me.IsConnected AndAlso Me._listState <> LISTSTATE.Empty Then
        Dim tableKeyValue = Me._row.Table.GetKeyValue()
        Dim columnKeyValue = Me._column.GetKeyValue()
        Dim rowKeyValue = Me._row.KeyValue
        Dim table As Table
        Select Case Me._listState
          Case LISTSTATE.Deflated
            For Each id As Long In Me._deflatedList
              table = Nothing
              Me._row.Model.NotifyValueRemoved(New ReferenceValue(id), tableKeyValue, columnKeyValue, rowKeyValue, table)
            Next

          Case LISTSTATE.Inflated
            For Each id As Long In Me._inflatedIds
              table = Nothing
              Me._row.Model.NotifyValueRemoved(New ReferenceValue(id), tableKeyValue, columnKeyValue, rowKeyValue, table)
            Next
        End Select
      End If

      Me._listState = LISTSTATE.Empty
      Me._deflatedList = Nothing
      Me._inflatedIds = Nothing
    End Sub


    ''' <summary>
    ''' Replaces all items in the list with a new list of items.<br/>
    ''' If the list has a column set, that column will be updated. <br/>
    ''' The datamodel will raise the corresponding events.<br/>
    ''' If list is read-only as defined by the column, then an exception will be thrown.
    ''' </summary>
    ''' <param name="newItems">
    ''' Specifies the new items to be stored in the keyListValue.<br/>
    ''' If <paramref name="newItems"/> is empty, then the keyListValue will just be cleared.
    ''' </param>
    Public Sub ReplaceItemsWith(newItems As IEnumerable(Of ReferenceValue))
      If newItems Is Nothing Then
        Throw New ArgumentNullException("newItems", "Cannot replace items with items from nothing.")
      End If

      If Me._isReadOnly Then
        Throw New NotSupportedException("Values are not allowed by the column to change, as the list is set as read-only.")
      End If

      Dim containsNewItem As Boolean
      'Find out the common count
      Dim commonSet As New List(Of ReferenceValue)
      ' Items to remove are gathered first and removed after the loop, so this list is not changed
      ' while it is being enumerated. newItems is enumerated once per current item and once more
      ' below, so it must allow repeated enumeration. The cost grows with the product of both
      ' counts.
      For Each item As ReferenceValue In Me
        'count common
        containsNewItem = False
        For Each newItemLoop In newItems
          If newItemLoop = item Then
            containsNewItem = True
            Exit For
          End If
        Next

        'If none common, remove the oldItem
        If Not containsNewItem Then
          commonSet.Add(item) 'This item is to be removed
        End If
      Next

      For Each item In commonSet
        Me.Remove(item)
      Next

      'replace each item with new item
      For Each itemNew In newItems
        If itemNew IsNot Nothing AndAlso Not Me.Contains(itemNew) Then
          Me.Add(itemNew)
        End If
      Next
    End Sub


#End Region

#End Region

#Region "Properties"


    ''' <summary>
    ''' Gets the items of <see cref="ReferenceValueList"/> list as <see cref="ChainedReadOnlyCollection(Of ReferenceValue)"></see>.
    ''' If the list is empty, then <see cref="ChainedReadOnlyCollection(Of ReferenceValue)"/> will be empty.
    ''' </summary>
    Public ReadOnly Property Items As ChainedReadOnlyCollection(Of ReferenceValue)
      Get
        Return New ChainedReadOnlyCollection(Of ReferenceValue)(Me, Me.Count, Me.First)
      End Get
    End Property


    ''' <summary>
    ''' Gets the first rowKey of a <see cref="ReferenceValueList"/> list.<br/>
    ''' If there is no any item stored in the list, then Nothing will be returned.
    ''' </summary>
    Public ReadOnly Property First As ReferenceValue
      Get
        ' In the Inflated state this is the hash set's first enumerated item, not necessarily the
        ' first one added. It returns Nothing when the list is empty.
        Select Case Me._listState
          Case LISTSTATE.Empty
            Return Nothing
          Case LISTSTATE.Deflated
            Return New ReferenceValue(Me._deflatedList.First)
          Case LISTSTATE.Inflated
            Return New ReferenceValue(Me._inflatedIds.First)
        End Select
        Return Nothing
      End Get
    End Property

    Public Overrides Function ToString() As String
      Return String.Format(CultureInfo.CurrentCulture, "Reference List: {0}", Count)
    End Function

#End Region


#Region "CellValueBase"

    Public Overrides ReadOnly Property Type As String
      Get
        Return "Reference"
      End Get
    End Property


    ''' <summary>
    ''' Announces every stored reference to the model as added without changing storage, and FoldUp
    ''' is its counterpart. Nothing happens when the list is disconnected or empty.
    ''' </summary>
    Friend Sub Unfold()
      Dim tableKey As Table = Nothing
      If Me.IsConnected AndAlso Me._listState <> LISTSTATE.Empty Then
        Dim tableKeyValue = Me._row.Table.GetKeyValue()
        Dim columnKeyValue = Me._column.GetKeyValue()
        Dim rowKeyValue = Me._row.KeyValue
        For Each id As ReferenceValue In Me
          Me._row.Model.NotifyValueAdded(id.RKV, id.TKV, tableKeyValue, columnKeyValue, rowKeyValue, tableKey)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Announces every stored reference as removed, undoing Unfold, and leaves storage intact.
    ''' </summary>
    Friend Sub FoldUp()
      Dim tableKey As Table = Nothing
      If Me.IsConnected AndAlso Me._listState <> LISTSTATE.Empty Then
        Dim tableKeyValue = Me._row.Table.GetKeyValue()
        Dim columnKeyValue = Me._column.GetKeyValue()
        Dim rowKeyValue = Me._row.KeyValue
        For Each valueKey As ReferenceValue In Me
          Me._row.Model.NotifyValueRemoved(valueKey, tableKeyValue, columnKeyValue, rowKeyValue, tableKey)
        Next
      End If
    End Sub


    Public Overrides Function GetHashCode() As Integer
      ' An empty list hashes to 0.
      If Me.Count = 0 Then
        Return 0
      Else
        Dim hash As Integer = Me.Count
        Dim ids As IEnumerable(Of Long) = If(Me._listState = LISTSTATE.Inflated, Me._inflatedIds, Me._deflatedList.Distinct())
        For Each id As Long In ids
          hash = hash Xor id.GetHashCode()
        Next
        Return hash
      End If
    End Function

    ''' <summary>
    ''' Lists are equal when their counts match and each item here is found in the other. Storage
    ''' state and order are ignored.
    ''' </summary>
    Public Overrides Function Equals(other As CellValueBase) As Boolean
      Dim otherList = TryCast(other, ReferenceValueList)
      If otherList Is Nothing Then Return False

      If Me.Count = otherList.Count Then
        Dim rowkey As ReferenceValue
        For Each rowkey In Me
          If Not otherList.Contains(rowkey) Then
            Return False
          End If
        Next
      Else
        Return False
      End If

      Return True
    End Function

    ''' <summary>
    ''' The layout is an optional field code byte 10, an Int32 count, then count Int64 packed
    ''' references. Three items with the prefix take 1 + 4 + 3 × 8 = 29 bytes. An empty list writes
    ''' 5 bytes, or 4 without the prefix.
    ''' </summary>
    Friend Overrides Sub AppendToStreamSection(writer As StreamSectionWriter, Optional prefixWithFieldCode As Boolean = True)
      If prefixWithFieldCode Then
        writer.WriteByte(10)
      End If
      writer.WriteInt32(Me.Count)

      Select Case Me._listState
        Case LISTSTATE.Empty
        Case LISTSTATE.Deflated
          For Each id In Me._deflatedList
            writer.WriteInt64(id)
          Next
        ' Hash set items are written in the set's enumeration order, which need not be the order
        ' in which they were added.
        Case LISTSTATE.Inflated
          For Each id In Me._inflatedIds
            writer.WriteInt64(id)
          Next
      End Select
    End Sub

    ''' <summary>
    ''' Writes the <see cref="ReferenceValueList"/> to a <see cref="ContiguousMemoryStream"/>.
    ''' </summary>
    ''' <param name="stream">The stream ti which this cell value will be written.</param>
    ''' <param name="prefixWithFieldCode">Specifies whether the value will be prefixed with the field code. 
    ''' If the field code is not used for the data is null or empty
    ''' and if for all objects the same values are used, the specifying of this parameter as <c>false</c>would be very reasonable.</param>
    Friend Overrides Sub AppendToStream(stream As ContiguousMemoryStream, prefixWithFieldCode As Boolean)
      ' This uses the same layout as AppendToStreamSection, so the two must change together.
      If prefixWithFieldCode Then
        stream.WriteByte(10)
      End If
      stream.WriteInt32(Me.Count)

      Select Case Me._listState
        Case LISTSTATE.Empty
        Case LISTSTATE.Deflated
          For Each item In Me._deflatedList
            stream.WriteInt64(item)
          Next
        Case LISTSTATE.Inflated
          For Each item In Me._inflatedIds
            stream.WriteInt64(item)
          Next
      End Select

    End Sub


    Friend Overrides ReadOnly Property ValueInternal As Object
      Get
        Return Me.Items
      End Get
    End Property

#End Region


#Region "IEnumerator"

    Public Function GetEnumerator() As IEnumerator(Of ReferenceValue) Implements IEnumerable(Of ReferenceValue).GetEnumerator
      Return New ReferenceValueEnumerator(Me)
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return Me.GetEnumerator()
    End Function

    Friend Function GetIdEnumerator() As IEnumerator(Of Long)
      ' An empty list yields an enumerator over a fresh empty list, so callers get a usable
      ' enumerator in every state.
      Select Case Me._listState
        Case LISTSTATE.Empty
          Dim empty = New List(Of Long)
          Return empty.GetEnumerator()
        Case LISTSTATE.Deflated
          Return Me._deflatedList.GetEnumerator()
        Case LISTSTATE.Inflated
          Return Me._inflatedIds.GetEnumerator()
      End Select
      Return Nothing
    End Function

#End Region

#Region "Debugging"

    <EditorBrowsable(EditorBrowsableState.[Never])>
    Public ReadOnly Property DebuggerDisplayValue As String
      Get
        ' Exceptions are caught so the debugger shows their message instead of failing to display.
        Try
          Dim debuggerDisplayText As String = "ReferenceValueList: " & CStr(Me.Count)
          If Me.IsConnected Then
            debuggerDisplayText &= " (connected"
          Else
            debuggerDisplayText &= " (disconnected"
          End If
          If Me.IsReadOnly Then
            debuggerDisplayText &= ", ro"
          Else
            debuggerDisplayText &= ", rw"
          End If
          If Me.IsUniqueEnforced Then
            debuggerDisplayText &= ", unique)"
          Else
            debuggerDisplayText &= ", dup)"
          End If
          Return debuggerDisplayText
        Catch ex As Exception
          Return ex.Message
        End Try
      End Get
    End Property

#End Region



    ''' <summary>
    ''' Deflating reuses TrimExcess, which may also switch an inflated list back to list storage.
    ''' </summary>
    Friend Overrides Sub Deflate()
      Me.TrimExcess()
    End Sub


  End Class


End Namespace
