' Implements a table's row collection on top of one row store keyed by the integer row key value.
' Lookups, enumeration, count, first row and the read-only view all delegate to that store. New
' rows are built as FullAccessRow objects and added to the store; the AddInternal overloads also
' pass the new row to the owner table's DataCubeSaveChanges. Remove only disposes a row, while
' RemoveRowFromInternalCollection and Clear are what drop entries from the store. The store must
' be set up while empty, and it is set to Nothing when the collection is disposed.
Namespace DataModel


  ''' <summary>
  ''' Provides access also for disposed rows as required by the undo/redo manager
  ''' </summary>
  Partial Public NotInheritable Class FullAccessTableRowCollection
    Inherits TableRowCollection

#Region "processing"

    ''' <summary>
    ''' Replaces the store only while it holds no rows and returns False otherwise, so rows already
    ''' loaded are never discarded. The new store is built from the owner table's Id and e.
    ''' </summary>
    Friend Function TryInitializeStore(ByVal e As Integer) As Boolean
      'this should only be invoked initially, before adding rows by reading the database
      If _idxNrRowColl.RowCount > 0 Then Return False
      _idxNrRowColl = New RowStorage.IRowStore(Me.GetOwnerTable().Id, e)

      Return True
    End Function
#End Region


#Region "reading"

    Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
      Return Me.GetEnumerator()
    End Function

    Public Overrides Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Row)
      Return _idxNrRowColl.GetEnumerator
    End Function


    ''' <summary>
    ''' A key that is not present yields Nothing instead of an exception.
    ''' </summary>
    Default Friend Overrides ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row
      Get
        Dim tmpRowRef As Row = Nothing
        If _idxNrRowColl.TryGetValue(rowKeyValue, tmpRowRef) Then
          Return tmpRowRef
        End If
        Return Nothing
      End Get
    End Property

    Default Public Overrides Overloads ReadOnly Property Item(ByVal key As Identification.RowKey) As Row
      Get
        Return Me.Item(key.Value)
      End Get
    End Property

    Public Overrides Function First() As Row
      Return _idxNrRowColl.First()
    End Function

    Public Overrides Overloads ReadOnly Property Contains(ByVal key As Identification.RowKey) As Boolean
      Get
        Return _idxNrRowColl.ContainsKey(key.Value)
      End Get
    End Property

    Friend Function TryGetRow(ByVal e As Integer, ByRef rOwnRow As Row) As Boolean
      Return _idxNrRowColl.TryGetValue(e, rOwnRow)
    End Function

    Public Overrides ReadOnly Property AsReadOnly() As Collections.ChainedReadOnlyCollection(Of Row)
      Get
        Return _idxNrRowColl.AsReadOnlyChained
      End Get
    End Property

    Public Overrides ReadOnly Property Count() As Integer
      Get
        Return Me._idxNrRowColl.RowCount
      End Get
    End Property

#End Region

#Region "creating"
    Protected Overrides Function AddInternal() As Row
      Return Me.AddInternal(-1)
    End Function

    Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row
      Me.CheckDisposed()
      ' The three AddInternal overloads differ only in what the FullAccessRow constructor
      ' receives: a key value, an actor key or a source row.
      Dim newRow As New FullAccessRow(Me.GetOwnerTable(), keyValue)
      _idxNrRowColl.Add(newRow)
      Me.GetOwnerTable().DataCubeSaveChanges(newRow)
      Return newRow
    End Function

    Protected Overrides Function AddInternal(ByRef actorKey As Identification.ActorKey) As Row
      Me.CheckDisposed()
      Dim newRow As New FullAccessRow(Me.GetOwnerTable(), actorKey)
      _idxNrRowColl.Add(newRow)
      Me.GetOwnerTable().DataCubeSaveChanges(newRow)
      Return newRow
    End Function


    Protected Overrides Function AddInternal(sourceRow As Row) As Row
      Me.CheckDisposed()
      Dim newRow As New FullAccessRow(Me.GetOwnerTable(), sourceRow)
      _idxNrRowColl.Add(newRow)
      Me.GetOwnerTable().DataCubeSaveChanges(newRow)
      Return newRow
    End Function

    ''' <summary>
    ''' Unlike AddInternal, this skips DataCubeSaveChanges. The CType cast throws
    ''' InvalidCastException if the owner table is not a FullAccessTable.
    ''' </summary>
    Friend Sub AppendRow(ByVal sourceRow As Row)
      Me.CheckDisposed()
      Dim newRow As New FullAccessRow(CType(Me.GetOwnerTable(), FullAccessTable), sourceRow)
      _idxNrRowColl.Add(newRow)
    End Sub

#End Region

#Region "deleting"
    ''' <summary>
    ''' Returns True once the row is found and disposed. The store entry is not removed here.
    ''' </summary>
    Public Overrides Function Remove(ByVal key As Identification.RowKey) As Boolean
      Dim row As Row = Nothing
      If _idxNrRowColl.TryGetValue(key.Value, row) Then
        row.Dispose()
      Else
        Return False
      End If
      Return True
    End Function

    Friend Overrides Sub RemoveRowFromInternalCollection(ByVal item As Row)
      Me._idxNrRowColl.Remove(item.KeyValue)
    End Sub

    ''' <summary>
    ''' Deletes all rows of table
    ''' </summary>
    Public Overrides Sub Clear()
      ' Rows are copied to a list first, so the store is not being enumerated while Dispose runs.
      ' The store is then emptied whatever Dispose did.
      Dim tmpOldRows As List(Of Row) = New List(Of Row)()
      Dim tmpRow As Row
      For Each tmpRow In _idxNrRowColl
        tmpOldRows.Add(tmpRow)
      Next

      For Each tmpRow In tmpOldRows
        tmpRow.Dispose()
      Next

      _idxNrRowColl.Clear()
    End Sub

    Friend Overrides Sub SetDisposed()
      ' The guard makes repeated calls harmless. Clear runs before the store is released because
      ' it still needs the store.
      If Me.IsDisposed Then Return
      Me.Clear()
      Me._idxNrRowColl = Nothing
      MyBase.SetDisposed()
    End Sub

    Friend Overloads Overrides Sub DisposeAll()
      ' Unlike SetDisposed, this does not clear the rows here. The store is released only after
      ' the base call returns.
      MyBase.DisposeAll()
      Me._idxNrRowColl = Nothing
    End Sub

#End Region
  End Class
End Namespace
