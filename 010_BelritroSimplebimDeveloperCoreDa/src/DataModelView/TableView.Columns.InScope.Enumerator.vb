' Exposes the columns of a TableView that are both in scope and filtered in, as a read-only
' enumerable with lookups by name, identity, model column or key. Each public lookup overload
' turns its argument into an integer column key and then calls the Friend Integer Item or
' TryGetColumn. String and IdentityKey arguments are first resolved through the parent's model
' table. Those integer members are where membership is decided: the key must be in the in-scope
' collection and then pass the parent's IsInScope and IsColumnFilteredIn. Enumeration is delegated
' to FilteredInColumnEnumerator, and Count and First walk that enumerator instead of keeping
' state.
#Region "Imports"

Imports System.Collections.Generic

#End Region

Namespace DataModelView

    Public Class TableViewFilteredInColumnCollection

        Implements IEnumerable(Of ColumnView)


        ' Constructor and Initialization Methods
        Friend Sub New(ByVal parent As TableView)
            MyBase.New()
            Me.parentTableView = parent
            ' DirectCast requires the parent's InScopeColumns to actually be a
            ' TableViewInscopeColumnCollection, otherwise construction throws
            ' InvalidCastException.
            Me.inScopeColumns = DirectCast(Me.parentTableView.InScopeColumns, TableViewInscopeColumnCollection)
        End Sub


        ' Properties
        Public ReadOnly Property Count As Integer
            Get
                ' Nothing is cached, so each read enumerates every filtered-in column again and
                ' its cost grows with the column count.
                Dim tableColumnCount As Integer = 0

                Using columnEnumerator As IEnumerator(Of ColumnView) = Me.GetEnumerator()

                    While (columnEnumerator.MoveNext())
                        Dim column As ColumnView = columnEnumerator.Current

                        tableColumnCount += 1
                    End While
                End Using

                Return tableColumnCount
            End Get
        End Property
        Public ReadOnly Property First As ColumnView
            Get
                Dim column As ColumnView
                ' The Using block disposes the enumerator even though the loop returns on its
                ' first pass. When nothing is filtered in, the loop never runs and Nothing is
                ' returned.
                Using columnEnumerator As IEnumerator(Of ColumnView) = Me.GetEnumerator()

                    While (columnEnumerator.MoveNext())
                        column = columnEnumerator.Current

                        Return column
                    End While
                End Using

                Return Nothing
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As ColumnView
            Get
                Me.CheckDisposed()

                ' A name the model table does not know returns Nothing rather than throwing. A
                ' known name still has to pass the integer-key checks.
                Dim modelColumn As DataModel.ColumnBase = Me.parentTableView.ModelTable.Columns(key)
                If (modelColumn Is Nothing) Then Return Nothing

                Return Me.Item(modelColumn.Key.Value)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal identity As Identification.IdentityBase) As ColumnView
            Get
                ' A Nothing identity throws NullReferenceException here, before any disposed check
                ' runs.
                Return Me.Item(identity.Key)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As Identification.IdentityKey) As ColumnView
            Get
                Me.CheckDisposed()

                ' An IdentityKey is resolved through the model table first, so a key that does not
                ' belong to this table's columns yields Nothing.
                Dim modelColumn As DataModel.ColumnBase = Me.parentTableView.ModelTable.Columns(key)
                If (modelColumn Is Nothing) Then Return Nothing

                Return Me.Item(modelColumn.Key)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal modelColumn As DataModel.ColumnBase) As ColumnView
            Get
                Return Me.Item(modelColumn.Key)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal key As Identification.ColumnKey) As ColumnView
            Get
                Return Me.Item(key.Value)
            End Get
        End Property
        ''' <summary>
        ''' All the public Item overloads end up here. For example, a key found in inScopeColumns
        ''' whose column IsColumnFilteredIn rejects returns Nothing, the same as a key that is
        ''' missing altogether.
        ''' </summary>
        Default Friend ReadOnly Property Item(ByVal columnKeyValue As Integer) As ColumnView
            Get

                Dim column As ColumnView = Nothing

                Me.CheckDisposed()

                If (Me.inScopeColumns.TryGetValue(columnKeyValue, column) = False) Then

                    Return Nothing

                Else

                    ' Finding the key in the in-scope collection is not enough. The column must
                    ' also pass the parent view's IsInScope check and be filtered in, or the
                    ' lookup returns Nothing instead of throwing.
                    If (Me.parentTableView.IsInScope(column) = False) Then Return Nothing
                    If (Me.parentTableView.IsColumnFilteredIn(column) = False) Then Return Nothing

                    Return column

                End If

            End Get
        End Property


        Public Function Contains(ByVal key As String) As Boolean
            Me.CheckDisposed()

            Dim modelColumn As DataModel.ColumnBase = Me.parentTableView.ModelTable.Columns(key)
            If (modelColumn Is Nothing) Then Return False

            ' Contains mirrors the Item overloads: an unknown name gives False before any view
            ' checks are made.
            Return Me.Contains(modelColumn.Key.Value)
        End Function
        Public Function Contains(ByVal identity As Identification.IdentityBase) As Boolean
            Return Me.Contains(identity.Key)
        End Function
        Public Function Contains(ByVal key As Identification.IdentityKey) As Boolean
            Me.CheckDisposed()

            Dim modelColumn As DataModel.ColumnBase = Me.parentTableView.ModelTable.Columns(key)
            If (modelColumn Is Nothing) Then Return False

            Return Me.Contains(modelColumn.Key)
        End Function
        Public Function Contains(ByVal column As DataModel.ColumnBase) As Boolean
            Return Me.Contains(column.Key)
        End Function
        Public Function Contains(ByVal key As Identification.ColumnKey) As Boolean
            Return Me.Contains(key.Value)
        End Function
        Friend Function Contains(ByVal columnKeyValue As Integer) As Boolean
            ' Contains follows the same rules as the integer Item, so a column counts only if it
            ' is in the collection, passes IsInScope and is filtered in.
            Return (Me.Item(columnKeyValue) IsNot Nothing)
        End Function

        Public Function TryGetColumn(ByVal key As String, ByRef column As ColumnView) As Boolean
            Me.CheckDisposed()

            Dim modelColumn As DataModel.ColumnBase = Me.parentTableView.ModelTable.Columns(key)
            If (modelColumn Is Nothing) Then Return False

            ' TryGetColumn follows the same resolution path as Item but reports a miss through its
            ' Boolean result.
            Return Me.TryGetColumn(modelColumn.Key.Value, column)
        End Function
        Public Function TryGetColumn(ByVal identity As Identification.IdentityBase, ByRef column As ColumnView) As Boolean
            Return Me.TryGetColumn(identity.Key, column)
        End Function
        Public Function TryGetColumn(ByVal key As Identification.IdentityKey, ByRef column As ColumnView) As Boolean
            Me.CheckDisposed()

            Dim modelColumn As DataModel.ColumnBase = Me.parentTableView.ModelTable.Columns(key)
            If (modelColumn Is Nothing) Then Return False

            Return Me.TryGetColumn(modelColumn.Key, column)
        End Function
        Public Function TryGetColumn(ByVal modelColumn As DataModel.ColumnBase, ByRef column As ColumnView) As Boolean
            Return Me.TryGetColumn(modelColumn.Key, column)
        End Function
        Public Function TryGetColumn(ByVal key As Identification.ColumnKey, ByRef column As ColumnView) As Boolean
            Return Me.TryGetColumn(key.Value, column)
        End Function
        ''' <summary>
        ''' The ByRef column is assigned only after all three checks pass, so on a False result the
        ''' caller's variable keeps whatever value it held before the call.
        ''' </summary>
        Friend Function TryGetColumn(ByVal columnKeyValue As Integer, ByRef column As ColumnView) As Boolean

            Dim foundColumn As ColumnView = Nothing

            Me.CheckDisposed()

            If (Me.inScopeColumns.TryGetValue(columnKeyValue, foundColumn) = False) Then Return False
            If (Me.parentTableView.IsInScope(foundColumn) = False) Then Return False
            If (Me.parentTableView.IsColumnFilteredIn(foundColumn) = False) Then Return False

            column = foundColumn

            Return True
        End Function


        ' Methods
        Public Function GetEnumerator() As IEnumerator(Of ColumnView) Implements IEnumerable(Of ColumnView).GetEnumerator

            ' A new enumerator is created on every call, which is why Count and First each start
            ' again from the first column.
            Return New FilteredInColumnEnumerator(Me.parentTableView)
        End Function

        ''' <summary>
        ''' The non-generic IEnumerable interface forwards to the generic enumerator, so both
        ''' interfaces yield the same filtered sequence.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function


        ' IDisposable Support
        Friend Sub Dispose()
            ' Repeated Dispose calls return here, which makes Dispose safe to call more than once.
            If (Me.IsDisposed = True) Then Return

            Me.inScopeColumns = Nothing

            Me.parentTableView = Nothing

            ' The flag is set only after both references are dropped. From then on CheckDisposed
            ' makes the lookup members throw.
            Me.disposed = True
        End Sub

        Private disposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.disposed
            End Get
        End Property
        Private Sub CheckDisposed()
            ' The exception names the runtime type's full name, which is the actual class of the
            ' instance.
            If (Me.IsDisposed = True) Then Throw New ObjectDisposedException(MyBase.GetType().FullName)
        End Sub


        ' Fields
        Private parentTableView As TableView
        ''' <summary>
        ''' This holds the same collection object the parent exposes through InScopeColumns. It is
        ''' the first filter every integer lookup applies before asking the parent about scope and
        ''' filtering.
        ''' </summary>
        Private inScopeColumns As TableViewInscopeColumnCollection


    End Class

End Namespace
