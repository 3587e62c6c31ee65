' Exposes only those of a TableView's in-scope rows that the TableView reports as filtered in, as
' a collection that can be searched and enumerated. Key lookups go to the in-scope collection
' captured at construction, and each hit is then checked with the parent's IsFilteredIn.
' Enumeration instead builds a FilteredInRowEnumerator from the parent. IsEmpty, Count, First and
' GetRowReferences are all computed through that enumeration. After Dispose, the key lookups throw
' ObjectDisposedException.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    Public Class TableViewFilteredInRowCollection

        Implements IEnumerable(Of RowView)

        ''' <summary>
        ''' The in-scope row collection is read once here and reused by every key lookup until
        ''' Dispose.
        ''' </summary>
        Friend Sub New(parent As TableView)
            _parent = parent
            _originalCollection = parent.InScopeRows
        End Sub

        ' // =========== STATE ===========


        Public ReadOnly Property IsEmpty As Boolean

            Get
                ' IsEmpty relies on First, so it stops at the first filtered-in row instead of
                ' counting them all.
                Return First Is Nothing

            End Get

        End Property

        Public ReadOnly Property Count As Integer

            Get

                ' The count is not cached, so every read walks the whole filtered enumeration.
                Dim r = 0

                For Each row As RowView In Me
                    r += 1
                Next

                Return r
            End Get

        End Property

        Public ReadOnly Property First As RowView
            Get
                ' Yields the first row the enumerator produces, or Nothing when no in-scope row
                ' passes the filter.
                For Each row In Me
                    Return row
                Next
                Return Nothing
            End Get
        End Property

        Public Function GetRowReferences() As ReferenceValueList

            ' References are added in the order the filtered enumeration yields the rows.
            Dim r = New ReferenceValueList(True)
            For Each row In Me
                r.Add(row.Reference)
            Next
            Return r

        End Function

        ' // =========== INDEXER ===========

        Default Public ReadOnly Property Item(modelRow As Row) As RowView
            Get
                Return Me(modelRow.KeyValue)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As RowKey) As RowView
            Get
                Return Me(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Gives Nothing in two cases: the key is absent from the in-scope rows, or the row is
        ''' present but the parent's filter rejects it. Callers cannot tell these cases apart.
        ''' </summary>
        Default Friend ReadOnly Property Item(rowKeyValue As Integer) As RowView
            Get

                Dim candidate As RowView = Nothing

                CheckDisposed()

                If _originalCollection.TryGetRow(rowKeyValue, candidate) Then

                    If _parent.IsFilteredIn(candidate) Then
                        Return candidate
                    End If

                    Return Nothing

                End If

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Contains(modelRow As Row) As Boolean
            Get
                Return Contains(modelRow.KeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(row As RowView) As Boolean
            Get
                Return Contains(row.KeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(key As RowKey) As Boolean
            Get
                Return Contains(key.Value)
            End Get
        End Property

        Friend ReadOnly Property Contains(rowKeyValue As Integer) As Boolean
            Get
                ' Contains is true exactly when this indexer finds a filtered-in row, so it makes
                ' the same in-scope lookup and filter check.
                Return Item(rowKeyValue) IsNot Nothing
            End Get
        End Property

        ' // =========== TRY GET ===========

        Public Function TryGetRow( _
            modelRow As Row, ByRef row As RowView) As Boolean
            Return TryGetRow(modelRow.KeyValue, row)
        End Function

        Public Function TryGetRow(key As RowKey, ByRef row As RowView) As Boolean
            Return TryGetRow(key.Value, row)
        End Function

        Friend Function TryGetRow( _
            rowKeyValue As Integer, ByRef row As RowView) As Boolean

            ' The ByRef row argument is written only on success, so when the function returns
            ' False the caller's variable keeps its previous value.
            Dim candidate As RowView = Nothing

            CheckDisposed()

            If _originalCollection.TryGetRow(rowKeyValue, candidate) Then

                If _parent.IsFilteredIn(candidate) Then
                    row = candidate
                    Return True
                End If

                Return False

            End If

            Return False

        End Function

        ' // =========== ITERATE ===========

        Public Function GetEnumerator() As IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
            ' Each call builds a new enumerator from the parent, so every pass sees the parent's
            ' filter state at that moment.
            Return New FilteredInRowEnumerator(_parent)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function


        ' // =========== DISPOSE ===========

        Friend Sub Dispose()

            ' Repeated Dispose calls return here without changing anything.
            If IsDisposed Then Return

            ' Once these references are cleared, the indexer and TryGetRow fail through
            ' CheckDisposed.
            _originalCollection = Nothing

            _parent = Nothing

            _isDisposed = True

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        Private Sub CheckDisposed()

            If IsDisposed Then _
                Throw New ObjectDisposedException(Me.GetType.FullName)

        End Sub

        ' // =========== FIELDS ===========

        Private _parent As TableView
        Private _originalCollection As TableViewInScopeRowCollection
        Private _isDisposed As Boolean
    End Class

End Namespace
