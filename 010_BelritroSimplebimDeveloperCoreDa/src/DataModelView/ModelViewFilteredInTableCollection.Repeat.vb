' A read-only collection of the table views of a ModelView that are currently in scope. Every
' keyed lookup (by string, identity, identity key, model table or table key) is reduced to an
' integer table key value. The view is then fetched from the in-scope table collection taken from
' the parent at construction, and ModelView.IsInScope is checked again, so a view that is found
' but fails that check is treated as absent. Enumeration goes through FilteredInTableEnumerator
' over the same ModelView, and Count and First are computed by walking it. Once
' DisposeInternalLoop has run, keyed members throw ObjectDisposedException.
#Region "Imports"

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

#End Region 'Imports

Namespace DataModelView

    Public Class ModelViewFilteredInTableCollection
        Implements IEnumerable(Of TableView)

#Region "Declarations"

        Private _MV As ModelView
        ''' <summary>
        ''' Source for keyed lookups: TryGet by integer key finds the view, and the parent's
        ''' IsInScope then decides whether it counts.
        ''' </summary>
        Private _MT As ModelViewInscopeTableCollection

        Private bIsDisposed As Boolean

#End Region 'Declarations

#Region "Constructors"

        Friend Sub New(ByVal parent As ModelView)
            CheckDisposed()
            _MV = parent
            ' The CType requires InScopeTables to be a ModelViewInscopeTableCollection; any other
            ' type makes construction fail with InvalidCastException.
            _MT = CType(_MV.InScopeTables, ModelViewInscopeTableCollection)
        End Sub

#End Region 'Constructors

#Region "Public Properties"

        ''' <summary>
        ''' Nothing is cached: each read runs a full enumeration, so with three in-scope tables it
        ''' loops three times and returns 3, and calling it inside a loop repeats the scan.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Dim myCount As Integer = 0
                For Each myTable As TableView In Me
                    myCount += 1
                Next
                Return myCount
            End Get
        End Property

        ''' <summary>
        ''' Yields whatever the enumerator produces first, or Nothing for an empty collection,
        ''' without checking disposal itself.
        ''' </summary>
        Public ReadOnly Property First() As TableView
            Get
                For Each tmpTable As TableView In Me
                    Return tmpTable
                Next
                Return Nothing
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal key As String) As TableView
            Get
                CheckDisposed()
                ' The string is resolved against the underlying model's tables, not the view; if
                ' the model gives back no table, Nothing is returned before the scope check is
                ' reached.
                Dim myTable As Table = DirectCast(Me._MV.Model.Tables.Item(key), Table)
                If myTable Is Nothing Then Return Nothing
                ' MyClass pins the call to this class's own Integer overload, which applies the
                ' in-scope filter.
                Return MyClass.Item(myTable.KeyValue)

            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal identity As Identification.IdentityBase) As TableView
            Get
                Return MyClass.Item(identity.Key)
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal key As Identification.IdentityKey) As TableView
            Get
                CheckDisposed()
                Dim myTable As Table = DirectCast(Me._MV.Model.Tables.Item(key), Table)
                If myTable Is Nothing Then Return Nothing

                Return MyClass.Item(myTable.KeyValue)
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal modelTable As DataModel.Table) As TableView
            Get
                Return MyClass.Item(modelTable.KeyValue)
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal key As Identification.TableKey) As TableView
            Get
                Return MyClass.Item(key.Value)
            End Get
        End Property

#End Region 'Public Properties


#Region "Default Access By Table Key Value"

        ''' <summary>
        ''' All Item overloads end here, and Contains uses it too. For example, if key 7 is found by
        ''' _MT.TryGet but IsInScope returns False, the result is Nothing, the same as for a key _MT
        ''' does not hold.
        ''' </summary>
        Friend Default ReadOnly Property Item(ByVal tableKeyValue As Integer) As TableView
            Get
                Dim FoundTable As TableView = Nothing
                CheckDisposed()
                If _MT.TryGet(tableKeyValue, FoundTable) Then
                    If _MV.IsInScope(FoundTable) Then
                        Return FoundTable
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region '    Default Access By Table Key Value

#Region "Contains"

        Public ReadOnly Property Contains(ByVal key As String) As Boolean
            Get
                CheckDisposed()
                Dim myTable As Table = DirectCast(Me._MV.Model.Tables.Item(key), Table)
                If Not myTable Is Nothing Then
                    Return MyClass.Contains(myTable.KeyValue)
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal identity As Identification.IdentityBase) As Boolean
            Get
                Return MyClass.Contains(identity.Key)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal key As Identification.IdentityKey) As Boolean
            Get
                CheckDisposed()
                Dim myTable As Table = DirectCast(Me._MV.Model.Tables.Item(key), Table)
                If Not myTable Is Nothing Then
                    Return MyClass.Contains(myTable.KeyValue)
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal table As DataModel.Table) As Boolean
            Get
                Return MyClass.Contains(table.KeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal table As TableView) As Boolean
            Get
                Return MyClass.Contains(table.KeyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal key As Identification.TableKey) As Boolean
            Get
                Return MyClass.Contains(key.Value)
            End Get
        End Property

        Friend ReadOnly Property Contains(ByVal tableKeyValue As Integer) As Boolean
            Get
                ' Defined through Item, so Contains follows the same two-stage rule and the same
                ' disposal check.
                Return MyClass.Item(tableKeyValue) IsNot Nothing
            End Get
        End Property

#End Region ' Contains

#Region "TryGetTable"

        ''' <summary>
        ''' Returns False without touching the ByRef argument when the model has no table for the
        ''' string.
        ''' </summary>
        Public Function TryGetTable(ByVal key As String, ByRef table As TableView) As Boolean
            CheckDisposed()
            Dim myTable As Table = DirectCast(Me._MV.Model.Tables.Item(key), Table)
            If myTable IsNot Nothing Then
                Return MyClass.TryGetTable(myTable.KeyValue, table)
            End If
            Return False
        End Function

        Public Function TryGetTable(ByVal identity As Identification.IdentityBase, ByRef table As TableView) As Boolean
            Return MyClass.TryGetTable(identity.Key, table)
        End Function

        Public Function TryGetTable(ByVal key As Identification.IdentityKey, ByRef table As TableView) As Boolean
            CheckDisposed()
            Dim myTable As Table = DirectCast(Me._MV.Model.Tables.Item(key), Table)
            If myTable IsNot Nothing Then
                Return MyClass.TryGetTable(myTable.KeyValue, table)
            End If
            Return False
        End Function

        Public Function TryGetTable(ByVal modelTable As DataModel.Table, ByRef table As TableView) As Boolean
            Return MyClass.TryGetTable(modelTable.KeyValue, table)
        End Function

        Public Function TryGetTable(ByVal key As Identification.TableKey, ByRef table As TableView) As Boolean
            Return MyClass.TryGetTable(key.Value, table)
        End Function

        ''' <summary>
        ''' The ByRef table is assigned only on success. On failure the caller's variable keeps its
        ''' earlier value, unlike Item, which returns Nothing.
        ''' </summary>
        Friend Function TryGetTable(ByVal tableKeyValue As Integer, ByRef table As TableView) As Boolean
            Dim tmpTable As TableView = Nothing
            CheckDisposed()

            If _MT.TryGet(tableKeyValue, tmpTable) Then
                If _MV.IsInScope(tmpTable) Then
                    table = tmpTable
                    Return True
                End If
            End If
            Return False
        End Function

#End Region 'TryGetTable

#Region "GetEnumerator"

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of TableView) Implements System.Collections.Generic.IEnumerable(Of TableView).GetEnumerator
            ' A new enumerator is built on each call, so Count and First each start from the
            ' beginning. It is built over the ModelView rather than _MT, so iteration and keyed
            ' lookups use different sources.
            Return New FilteredInTableEnumerator(_MV)
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' The non-generic interface is served by the generic enumerator above.
            Return Me.GetEnumerator
        End Function

#End Region 'GetEnumerator'

#Region "Dispose"

        ''' <summary>
        ''' Running this a second time does nothing. The first run drops both references so this
        ''' object no longer holds the view, and sets the flag that CheckDisposed tests.
        ''' </summary>
        Friend Sub DisposeInternalLoop()
            If Me.IsDisposed Then Return

            _MT = Nothing

            _MV = Nothing

            bIsDisposed = True
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return bIsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Throws with the runtime type's full name, so a derived type would report its own name.
        ''' </summary>
        Private Sub CheckDisposed()
            If Me.IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

#End Region ' Dispose

    End Class

End Namespace
