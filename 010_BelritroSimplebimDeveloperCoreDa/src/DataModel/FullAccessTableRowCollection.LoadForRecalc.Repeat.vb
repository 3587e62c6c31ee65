' Keeps a table's rows in a keyed row list and exposes them for enumeration, lookup by integer key
' or row key, counting and read-only access. Rows are created through the AddInternal overloads,
' which append to the list and then insert into the table, while Add only appends. TryAdd swaps in
' a fresh list sized by capacity, but only while the current one is empty. Clear, SetDisposed and
' DisposeAll tear the rows and list down, leaving RowList Nothing after either disposal path.
Imports System.Collections.Generic

Namespace DataModel
Partial Public NotInheritable Class FullAccessTableRowCollection
    Inherits TableRowCollection


    Friend Function TryAdd(ByVal capacity As Integer) As Boolean
        ' Returns False without touching the list when it already holds rows, so existing rows are
        ' never discarded.
        If RowList.Count > 0 Then Return False
        RowList = New Collections.RowList(Table.KeyMap, capacity)
        Return True
    End Function

    Public Overrides Function GetEnumerator1() As System.Collections.IEnumerator
        Return GetEnumerator()
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator(Of Row)
        Return RowList.GetEnumerator
    End Function

    Friend Overrides ReadOnly Property Item(ByVal rowKeyValue As Integer) As Row
        Get
            Dim ret As Row = Nothing
            ' A key that is not in the list yields Nothing rather than an exception.
            If RowList.TryGetValue(rowKeyValue, ret) Then Return ret
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Item(ByVal key As Identification.RowKey) As Row
        Get
            ' Delegates to the integer-key Item through the key's Value, so both lookups share the
            ' same not-found behavior.
            Return CType(Me(key.Value), Row)
        End Get
    End Property

    Public Overrides Function [First]() As Row
        Return CType(RowList.First, Row)
    End Function

    Public Overrides ReadOnly Property Contains(ByVal key As Identification.RowKey) As Boolean
        Get
            Return RowList.ContainsKey(key.Value)
        End Get
    End Property

    Friend Function TryGetRow(ByVal keyValue As Integer, ByRef r As Row) As Boolean
        Return RowList.TryGetValue(keyValue, r)
    End Function


    Public Overrides ReadOnly Property AsReadOnly As Collections.ChainedReadOnlyCollection(Of Row)
        Get
            Return RowList.AsReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property Count As Integer
        Get
            Return RowList.Count
        End Get
    End Property

#Region "Adding"

    Protected Overrides Function AddInternal() As Row
        ' Passes -1 as the key value, so keyless additions run through the keyed overload.
        Return AddInternal(-1)
    End Function


    Protected Overrides Function AddInternal(ByVal keyValue As Integer) As Row
        CheckDisposed()

        Dim r = New FullAccessRow(Table, keyValue)

        ' The row is added to the list before the table receives it through Table.Insert.
        RowList.Add(r)

        Table.Insert(r)
        Return r
    End Function

    Protected Overrides Function AddInternal(ByRef actorKey As Identification.ActorKey) As Row
        CheckDisposed()

        Dim r = New FullAccessRow(Table, actorKey)

        RowList.Add(r)
        Table.Insert(r)

        Return r
    End Function

    Protected Overrides Function AddInternal(ByVal sourceRow As Row) As Row
        CheckDisposed()

        Dim r As FullAccessRow

        r = New FullAccessRow(Table, sourceRow)

        RowList.Add(r)

        Table.Insert(r)
        Return r
    End Function

    Friend Sub Add(ByVal sourceRow As Row)
        Dim r As FullAccessRow
        CheckDisposed()

        ' Unlike the AddInternal overloads, this adds the row only to the list and not to the
        ' table; the CType throws if Table is not a FullAccessTable.
        r = New FullAccessRow(CType(Table, FullAccessTable), sourceRow)
        RowList.Add(r)
    End Sub

#End Region

    Friend Overrides Function RemoveInternal(ByVal key As Identification.RowKey) As Boolean
        ' Reports success without changing the list; the list entry is removed by
        ' RemoveRowFromInternalCollection.
        Return True
    End Function

    Friend Overrides Sub RemoveRowFromInternalCollection(ByVal item As Row)
        RowList.Remove(item.KeyValue)
    End Sub

    Public Overrides Sub Clear()
        ' Snapshots the rows so that RowList is not being enumerated while each row is disposed.
        Dim rs As List(Of Row) = New List(Of Row)
        For Each r As Row In RowList
            rs.Add(r)
        Next

        For Each r As Row In rs
            r.Dispose()
        Next

        RowList.Clear()
    End Sub

    Friend Sub LoadForRecalc()
        ' The list is prepared first, then each row loads its own state in enumeration order.
        RowList.LoadForRecalc()
        For Each r As FullAccessRow In Me
            r.LoadForRecalc()
        Next
    End Sub

    Friend Overrides Sub SetDisposed()
        ' The guard makes every call after the first do nothing, so Clear and the base disposal
        ' run once.
        If Not IsDisposed Then
            Clear()

            RowList = Nothing

            MyBase.SetDisposed()
        End If
    End Sub

    Friend Overrides Sub DisposeAll()
        MyBase.DisposeAll()
        RowList = Nothing
    End Sub

#Region "Changes"

#Region "Clear changes"

    ''' <summary>
    ''' Shared and uses no collection state; it only forwards to Row.ClearChanges.
    ''' </summary>
    Friend Shared Sub ClearChanges()
        Row.ClearChanges()
    End Sub

#End Region


#End Region

End Class
End Namespace
