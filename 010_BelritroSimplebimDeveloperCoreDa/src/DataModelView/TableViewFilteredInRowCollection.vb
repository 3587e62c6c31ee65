' Exposes the rows of a TableView that are both in scope and filtered in, as a read-only
' collection. Keyed lookups go through the parent's InScopeRows collection and then check
' IsFilteredIn. Enumeration, Count, First, IsEmpty and GetRowReferences each walk a new
' FilteredInRowEnumerator built from the parent. Nothing is cached, so each counting or listing
' call rescans the rows. Dispose drops the references to the parent and its scoped rows, and after
' that the keyed lookups throw ObjectDisposedException.
Imports System.Collections
Imports System.Collections.Generic
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace DataModelView
    Public Class TableViewFilteredInRowCollection
        Implements IEnumerable(Of RowView)

#Region "Private members"
        Private parentInScope As TableView
        ''' <summary>
        ''' Captured once in the constructor, so later lookups use the InScopeRows instance the
        ''' parent returned at that moment.
        ''' </summary>
        Private scopedRows As TableViewInScopeRowCollection
#End Region

        Friend Sub New(parent As TableView)
            parentInScope = parent
            scopedRows = parentInScope.InScopeRows
        End Sub

#Region "Properties"

        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' Stops at the first row that passes the filter, so this costs at most one
                ' enumeration step instead of a full Count.
                Return (Me.First Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Get count of rows.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                ' Walks every filtered-in row on each call, so the cost grows with the row count;
                ' hold the result in a local variable inside loops. For example, five in-scope
                ' rows with two filtered in gives 2.
                Dim rowCount As Integer = 0
                Using enumerator As IEnumerator(Of RowView) = GetEnumerator()
                    While enumerator.MoveNext
                        Dim value = enumerator.Current
                        rowCount += 1
                    End While
                End Using
                Return rowCount
            End Get
        End Property

        Public ReadOnly Property First As RowView
            Get
                Using enumerator As IEnumerator(Of RowView) = GetEnumerator()
                    If enumerator.MoveNext Then
                        Return enumerator.Current
                    End If
                End Using
                ' Reached when no row passes the filter, so callers must check for Nothing.
                Return Nothing
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Collects the Reference of each filtered-in row, in the order the enumerator yields them.
        ''' </summary>
        Public Function GetRowReferences() As ReferenceValueList
            Dim referenceList = New ReferenceValueList(True)
            Using enumerator As IEnumerator(Of RowView) = GetEnumerator()
                While enumerator.MoveNext
                    Dim rowView As RowView = enumerator.Current
                    referenceList.Add(rowView.Reference)
                End While
            End Using
            Return referenceList
        End Function
#Region "Indexers"

        ''' <summary>
        ''' The public overloads all reduce to the integer key value and end in the Friend indexer
        ''' below.
        ''' </summary>
        Default Public ReadOnly Property Item(modelRow As Row) As RowView
            Get
                Return Item(modelRow.KeyValue)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As RowKey) As RowView
            Get
                Return Item(key.Value)
            End Get
        End Property

        Default Friend ReadOnly Property Item(rowKeyValue As Integer) As RowView
            Get
                Dim row As RowView = Nothing
                ThrowDisposedException()
                ' A row that is in scope but filtered out gives Nothing, the same as an unknown
                ' key. For example, key 7 present in scope with IsFilteredIn False returns
                ' Nothing.
                If (scopedRows.TryGetRow(rowKeyValue, row) AndAlso row.IsFilteredIn) Then
                    Return row
                End If
                Return Nothing
            End Get
        End Property

#Region "Contains + TryGet"

#Region "Contains"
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
                ' Reuses the indexer, so Contains also throws once the collection is disposed.
                Return Item(rowKeyValue) IsNot Nothing
            End Get
        End Property
#End Region

#Region "TryGet"
        Public Function TryGetRow(modelRow As Row, ByRef row As RowView) As Boolean
            Return TryGetRow(modelRow.KeyValue, row)
        End Function

        Public Function TryGetRow(key As RowKey, ByRef row As RowView) As Boolean
            Return TryGetRow(key.Value, row)
        End Function

        ''' <summary>
        ''' The ByRef row is assigned only on success, so on False it keeps whatever value the
        ''' caller passed in.
        ''' </summary>
        Friend Function TryGetRow(ByVal rowKeyValue As Integer, ByRef row As RowView) As Boolean
            Dim scopedRow As RowView = Nothing
            ThrowDisposedException()
            If scopedRows.TryGetRow(rowKeyValue, scopedRow) Then
                ' Both a missing key and a filtered-out row return False, so callers cannot tell
                ' the two cases apart.
                If scopedRow.IsFilteredIn Then
                    row = scopedRow
                    Return True
                End If
                Return False
            End If
            Return False
        End Function

#End Region

#End Region

#End Region

#Region "IEnumerable implementation full generic"

        ''' <summary>
        ''' Gets an enumerator that iterates through the items and returns the current element.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
            ' Each call creates a new enumerator over the parent, so Count, First and
            ' GetRowReferences each start from the beginning.
            Return New FilteredInRowEnumerator(parentInScope)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            ' The non-generic interface delegates to the generic enumerator, so both yield the
            ' same filtered-in rows.
            Return GetEnumerator()
        End Function

#End Region

#Region "Disposing"

        ''' <summary>
        ''' Disposes the object and releases its references.
        ''' </summary>
        Friend Sub Dispose()
            ' Repeated Dispose calls return here without touching the already cleared fields.
            If (IsDisposed) Then
                Return
            End If

            scopedRows = Nothing
            parentInScope = Nothing

            ' The flag is set only after both references are cleared, and from then on
            ' ThrowDisposedException rejects keyed lookups.
            disposeInstance = True
        End Sub
#End Region

#Region "Dispose"

        ''' <summary>
        ''' On boolean variable to prevent double disposing (because of using events).
        ''' </summary>
        Private disposeInstance As Boolean
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return disposeInstance
            End Get
        End Property

        ''' <summary>
        ''' Throws an exception when the instance is already disposed.
        ''' In event handlers (or asynchronous calls), it is HARD to detect, when the object is
        ''' disposed. This simply prevents using disposed objects in wrong places.
        ''' </summary>
        Private Sub ThrowDisposedException()
            ' Guard called by the integer indexer and by TryGetRow before they touch scopedRows.
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.[GetType]().FullName)
            End If
        End Sub
#End Region


    End Class
End Namespace
