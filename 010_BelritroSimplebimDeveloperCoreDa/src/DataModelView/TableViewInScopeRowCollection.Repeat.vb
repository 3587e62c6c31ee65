Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView
    ''' <summary>
    '''     Represents the collection of rows of a TableViewCollection.
    ''' </summary>
    Public Class TableViewInScopeRowCollection
        Implements IEnumerable(Of RowView)

        ''' <summary>
        ''' Only this assembly creates the collection. The parent's key value and the starting
        ''' capacity go to the backing set; lookups by row key use that set.
        ''' </summary>
        Friend Sub New(parent As TableView, ByVal capacity As Integer)
            _Parent = parent
            _Set = New InScopeRowSet(parent.KeyValue, capacity)
        End Sub

        Friend Sub AddInScopeRow(ByVal row As RowView)
            _Set.AddInScopeOnly(row)
        End Sub

        Friend Function ContainsInScopeRow(ByVal row As RowView) As Boolean
            Return _Set.ContainsInScopeOnly(row)
        End Function

        ''' <summary>
        '''     Gets the number of rows contained in the TableViewInScopeRowCollection.
        ''' </summary>
        ''' <returns>
        '''     The number of rows contained in the TableViewInScopeRowCollection.
        ''' </returns>
        Public ReadOnly Property Count As Integer
            Get
                Return _Set.Count
            End Get
        End Property

        Public Sub TrimExcess()
            _Set.TrimExcess()
        End Sub

        ''' <summary>
        ''' A new list is built on every call in enumeration order, so callers can change it without
        ''' touching this collection. An empty collection gives an empty list.
        ''' </summary>
        Public Function GetRowReferences() As ReferenceValueList
            Dim list As New ReferenceValueList(True)

            For Each row In Me
                list.Add(row.Reference)
            Next

            Return list
        End Function

        ''' <summary>
        '''     Gets the row for the specified model row.
        ''' </summary>
        ''' <param name="modelRow"></param>
        ''' <returns>
        '''     The element with the specified key, or nothing if it is not found.
        ''' </returns>
        Default Public ReadOnly Property Item(ByVal modelRow As Row) As RowView
            Get
                ' The model row is reduced to its KeyValue, so it must not be Nothing.
                Return Item(modelRow.KeyValue)
            End Get
        End Property

        ''' <summary>
        '''     Gets the row with the specified RowKey.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns>
        '''     The element with the specified key, or nothing if it is not found.
        ''' </returns>
        Default Public ReadOnly Property Item(ByVal key As RowKey) As RowView
            Get
                Return Item(key.Value)
            End Get
        End Property

        Default Friend ReadOnly Property Item(rowKeyValue As Integer) As RowView
            Get
                ' Every Item overload ends here, so a missing row yields Nothing rather than an
                ' exception.
                Dim row As RowView = Nothing
                If _Set.TryGet(rowKeyValue, row) = False Then
                    Return Nothing
                End If

                Return row
            End Get
        End Property

        ''' <summary>
        '''     Gets a value indicating whether the TableViewInScopeRowCollection contains
        '''     a row for the specified model row.
        ''' </summary>
        ''' <param name="modelRow"></param>
        ''' <returns>
        '''     True if the TableViewInScopeRowCollection contains an element with the specified key;
        '''     otherwise, false.
        ''' </returns>
        Public ReadOnly Property Contains(ByVal modelRow As Row) As Boolean
            Get
                Return Contains(modelRow.KeyValue)
            End Get
        End Property

        ''' <summary>
        '''     Gets a value indicating whether the TableViewInScopeRowCollection contains
        '''     a row for the specified RowKey.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns>
        '''     True if the TableViewInScopeRowCollection contains an element with the specified key;
        '''     otherwise, false.
        ''' </returns>
        Public ReadOnly Property Contains(ByVal key As RowKey) As Boolean
            Get
                Return Contains(key.Value)
            End Get
        End Property

        Friend ReadOnly Property Contains(ByVal rowKeyValue As Integer) As Boolean
            Get
                Return _Set.Contains(rowKeyValue) = True
            End Get
        End Property

        ''' <summary>
        '''     Gets the row associated with the specified modelRow.
        ''' </summary>
        ''' <param name="modelRow"></param>
        ''' <param name="row"></param>
        ''' <returns>
        '''     true if TableViewInScopeRowCollection contains an element with the specified key; otherwise,
        '''     false.
        ''' </returns>
        Public Function TryGetRow(ByVal modelRow As Row, ByRef row As RowView) As Boolean
            ' Unlike Item, this reports a missing row through the return value and leaves the
            ' result to the set's TryGet.
            Return _Set.TryGet(modelRow.KeyValue, row)
        End Function

        ''' <summary>
        '''     Gets the row associated with the specified key.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="row"></param>
        ''' <returns>
        '''     true if TableViewInScopeRowCollection contains an element with the specified key; otherwise,
        '''     false.
        ''' </returns>
        Public Function TryGetRow(ByVal key As RowKey, ByRef row As RowView) As Boolean
            Return _Set.TryGet(key.Value, row)
        End Function

        Friend Function TryGetRowView(ByVal rowKeyValue As Integer, ByRef row As RowView) As Boolean
            Return _Set.TryGet(rowKeyValue, row)
        End Function

        ''' <summary>
        ''' Rows are enumerated straight from the backing set, in the set's order.
        ''' </summary>
        Public Function GetEnumerator() As Generic.IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
            Return _Set.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' This is one-way: _Set stays Nothing afterwards, so callers should check IsDisposed
        ''' before using the collection again.
        ''' </summary>
        Friend Sub MarkAllRemovedFromScope()
            If IsDisposed = True Then
                Return
            End If

            ' Rows are notified first, because this is the last point where the set still
            ' references them.
            For Each row In _Set
                row.MarkRemovedFromScope()
            Next

            ' Remove references to in scope rows.
            _Set.MarkForClear()

            ' Clearing both fields drops this collection's references to the rows and the parent
            ' table. Because IsDisposed is then True, a second call returns at the top.
            _Set = Nothing
            _Parent = Nothing
            _IsDisposed = True
        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property

        Private Sub EnsureNotDisposed()
            If IsDisposed = True Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

        Private _Parent As TableView
        Private _Set As InScopeRowSet
        Private _IsDisposed As Boolean
    End Class
End Namespace
