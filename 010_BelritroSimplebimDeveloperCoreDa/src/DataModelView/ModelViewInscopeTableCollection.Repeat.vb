Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace DataModelView
Public Class ModelViewInscopeTableCollection
    Implements System.Collections.Generic.IEnumerable(Of TableView)

#Region "Members"
    Private _Parent As ModelView
    Private _Tables As Generic.List(Of TableView)
    Private _TableViewDict As Generic.Dictionary(Of Integer, TableView)
    Private _Disposed As Boolean
#End Region

#Region "Constructors"
    ''' <summary>
    ''' capacity presizes both the list and the dictionary, so filling up to that many tables does
    ''' not regrow them.
    ''' </summary>
    Friend Sub New(parent As ModelView, capacity As Integer)
        _Parent = parent
        _Tables = New Generic.List(Of TableView)(capacity)
        _TableViewDict = New Generic.Dictionary(Of Integer, TableView)(capacity)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Anzahl der TableViews in der Collection.
    ''' </summary> 
    Public ReadOnly Property Count() As Integer
        Get
            Return _Tables.Count
        End Get
    End Property

    ''' <summary>
    ''' Only the list is trimmed; the dictionary keeps its capacity.
    ''' </summary>
    Public Sub TrimExcess()
        _Tables.TrimExcess()
    End Sub

    ''' <summary>
    ''' The dictionary key is table.TableKey, so two views with the same key make Add throw. The
    ''' parent view is told about the table only after both the list and the dictionary hold it.
    ''' </summary>
    Friend Sub Add(table As TableView)
        _Tables.Add(table)
        _TableViewDict.Add(table.TableKey, table)
        _Parent.AddTableView(table)
    End Sub

    ''' <summary>
    ''' Aktualisiert den Eintrag der TableViewDict für den Key.
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Friend Sub Update(Key As Integer, Value As TableView)
        ' Only the dictionary entry is replaced. The list behind Count and enumeration keeps the
        ' view it already had.
        _TableViewDict(Key) = Value
    End Sub

    ''' <summary>
    ''' Returns True whenever the key was present, even if the parent's RemoveTableView reports
    ''' failure. That result is only passed on to OnTableViewRemoved, which runs after the table has
    ''' left both the list and the dictionary.
    ''' </summary>
    Friend Function Remove(Key As Integer) As Boolean
        Dim Table As TableView = Nothing
        Dim Success As Boolean
        If _TableViewDict.TryGetValue(Key, Table) Then
            Success = _Parent.RemoveTableView(Table)
            _Tables.Remove(Table)
            _TableViewDict.Remove(Key)
            _Parent.OnTableViewRemoved(Key, Success)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Gibt Elemente zurück die in der Collection und im darunterliegenden Model enthalten sind.
    ''' </summary> 
    Default Public ReadOnly Property Item(key As String) As TableView
        Get
            ExceptionIfDisposed()
            ' The name is resolved through the model first, so a table missing from the model
            ' gives Nothing even when a view exists for it.
            Dim Table As Table = _Parent.Model.Tables(key)
            If Table Is Nothing Then Return Nothing
            Return Item(Table.TableKey)
        End Get
    End Property

    ''' <summary>
    ''' Gibt Elemente zurück die in der Collection und im darunterliegenden Model enthalten sind.
    ''' </summary>
    Default Public ReadOnly Property Item(identity As IdentityBase) As TableView
        Get
            Return Item(identity.Key())
        End Get
    End Property

    ''' <summary>
    ''' Gibt Elemente zurück die in der Collection und im darunterliegenden Model enthalten sind.
    ''' </summary>
    Default Public ReadOnly Property Item(key As IdentityKey) As TableView
        Get
            ExceptionIfDisposed()
            Dim Table As Table = _Parent.Model.Tables(key)
            If Table Is Nothing Then Return Nothing
            Return Item(Table.TableKey)
        End Get
    End Property

    ''' <summary>
    ''' Gibt Elemente zurück die in der Collection und im darunterliegenden Model enthalten sind.
    ''' </summary>
    Default Public ReadOnly Property Item(modelTable As Table) As TableView
        Get
            Return Item(modelTable.TableKey)
        End Get
    End Property

    ''' <summary>
    ''' Gibt Elemente zurück die in der Collection und im darunterliegenden Model enthalten sind.
    ''' </summary>
    Default Public ReadOnly Property Item(key As TableKey) As TableView
        Get
            Return Item(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Lookup by raw key value. A missing key gives Nothing rather than an exception.
    ''' </summary>
    Default Friend ReadOnly Property Item(tableKeyValue As Integer) As TableView
        Get
            Dim View As TableView = Nothing
            If _TableViewDict.TryGetValue(tableKeyValue, View) = False Then
                Return Nothing
            End If
            Return View
        End Get
    End Property

    ''' <summary>
    ''' Überprüft, ob eine Table mit dem Key in der Collection und im darunterliegenden Model enthalten ist.
    ''' </summary>
    Public ReadOnly Property Contains(key As String) As Boolean
        Get
            ExceptionIfDisposed()
            Dim Table As Table = _Parent.Model.Tables(key)
            If Table Is Nothing Then Return False
            Return Contains(Table.TableKey)
        End Get
    End Property

    ''' <summary>
    ''' Überprüft, ob eine Table mit dem Identifikationsschlüssel in der Collection und im darunterliegenden Model enthalten ist.
    ''' </summary>
    Public ReadOnly Property Contains(identity As IdentityBase) As Boolean
        Get
            Return Contains(identity.Key())
        End Get
    End Property

    ''' <summary>
    ''' Überprüft, ob eine Table mit dem Identifikationsschlüssel in der Collection und im darunterliegenden Model enthalten ist.
    ''' </summary>
    Public ReadOnly Property Contains(key As IdentityKey) As Boolean
        Get
            ExceptionIfDisposed()
            Dim Table As Table = _Parent.Model.Tables(key)
            If Table Is Nothing Then Return False
            Return Contains(Table.TableKey)
        End Get
    End Property

    ''' <summary>
    ''' Überprüft, ob eine Table in der Collection und im darunterliegenden Model enthalten ist.
    ''' </summary>
    Public ReadOnly Property Contains(table As Table) As Boolean
        Get
            Return Contains(table.TableKey)
        End Get
    End Property

    ''' <summary>
    ''' True only if a view with this key was added and has not been removed.
    ''' </summary>
    Public ReadOnly Property Contains(key As TableKey) As Boolean
        Get
            Return Contains(key.Value)
        End Get
    End Property

    ''' <summary>
    ''' Überprüft, ob eine Table in der Collection und im darunterliegenden Model enhalten ist.
    ''' </summary>
    Friend ReadOnly Property Contains(tableKeyValue As Integer) As Boolean
        Get
            Return _TableViewDict.ContainsKey(tableKeyValue)
        End Get
    End Property

    ''' <summary>
    ''' Returns False without touching table when the name is unknown to the model. Otherwise the
    ''' result comes from the key lookup.
    ''' </summary>
    Public Function TryGetTable(key As String, ByRef table As TableView) As Boolean
        ExceptionIfDisposed()
        Dim ModelTable As Table = _Parent.Model.Tables(key)
        If ModelTable Is Nothing Then Return False
        Return TryGetTable(ModelTable.TableKey, table)
    End Function

    Public Function TryGetTable(identity As IdentityBase, ByRef table As TableView) As Boolean
        Return TryGetTable(identity.Key(), table)
    End Function

    Public Function TryGetTable(key As IdentityKey, ByRef table As TableView) As Boolean
        ExceptionIfDisposed()
        Dim ModelTable As Table = _Parent.Model.Tables(key)
        If ModelTable Is Nothing Then Return False
        Return TryGetTable(ModelTable.TableKey, table)
    End Function

    Public Function TryGetTable(modelTable As Table, ByRef table As TableView) As Boolean
        Return TryGetTable(modelTable.TableKey, table)
    End Function

    Public Function TryGetTable(key As TableKey, ByRef table As TableView) As Boolean
        Return TryGetTable(key.Value, table)
    End Function

    Friend Function TryGetTable(tableKeyValue As Integer, ByRef table As TableView) As Boolean
        Return _TableViewDict.TryGetValue(tableKeyValue, table)
    End Function
#End Region

#Region "Enumerator"
    ''' <summary>
    ''' Tables are enumerated in the order they were added. Adding or removing a table while
    ''' enumerating makes the list enumerator throw InvalidOperationException.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of TableView) Implements IEnumerable(Of TableView).GetEnumerator
        Return _Tables.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
#End Region

#Region "IdisposableElements Interface Members"
    ''' <summary>
    ''' Damit das Enumerieren der Elemente in einem Nebenthread ohne Problem funktioniert
    ''' müssen die Coll-Elemente  im Hauptthread geunsetet werden.
    ''' </summary>
    Friend Sub Dispose()
        ' A second call returns at once. The dictionary is cleared before the views are disposed,
        ' and each view is disposed exactly once, in list order.
        If Me.IsDisposed Then Return
        _TableViewDict.Clear()
        _TableViewDict = Nothing
        For Each Element As TableView In _Tables
            Element.Dispose()
        Next
        _Tables.Clear()
        _Tables = Nothing
        _Parent = Nothing
        _Disposed = True
    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _Disposed
        End Get
    End Property

#End Region

#Region "Exceptions"
    ''' <summary>
    ''' Used by the overloads that go through the parent's model, because Dispose sets _Parent to
    ''' Nothing.
    ''' </summary>
    Private Sub ExceptionIfDisposed()
        If Me.IsDisposed = True Then
            Throw New ObjectDisposedException(Me.GetType.FullName)
        End If
    End Sub
#End Region

End Class

End Namespace
