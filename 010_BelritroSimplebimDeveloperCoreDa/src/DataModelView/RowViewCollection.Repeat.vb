' Holds a set of RowView objects in a dictionary keyed by each row's integer key value, so any key
' appears at most once however often a row is added. Lookups, containment checks and removals
' accept a RowView, a RowKey or a ReferenceValue, and each of these resolves to that same integer.
' Merge, Subtract and Intersect change this instance in place. Clone, GetModelRows, AsReadOnly and
' GetApplicableTableViews build new objects from the current contents. Equality compares only the
' sets of keys, not the RowView instances stored under them.
Option Strict On
Option Explicit On
Option Infer On

Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace DataModelView
Public Class RowViewCollection
    Implements IEnumerable(Of RowView)
    Implements IEquatable(Of RowViewCollection)

    ''' <summary>
    ''' Each entry is stored under its row's KeyValue by every add path in this class, so the
    ''' key-based lookups below find it.
    ''' </summary>
    Private ReadOnly _data As Dictionary(Of Integer, RowView)

#Region "Accessors"

    ''' <summary>
    ''' Dictionary.Item throws KeyNotFoundException for a missing key, so check Contains first when
    ''' the row may be absent.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As Identification.RowKey) As RowView
        Get
            Return Me._data.Item(key.Value)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal ref As DataModel.CellValues.ReferenceValue) As RowView
        Get
            Return Me._data.Item(ref.KeyValue)
        End Get
    End Property

    ''' <summary>
    ''' When the key is already present, the first stored instance is kept and the new one is
    ''' ignored.
    ''' </summary>
    Public Function Add(ByVal item As RowView) As Boolean
        If Me._data.ContainsKey(item.KeyValue) Then
            Return False
        Else
            Me._data.Add(item.KeyValue, item)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns True if at least one item was new, and False for empty input or when every key was
    ''' already present; items after a duplicate are still added.
    ''' </summary>
    Public Function Add(ByVal items As IEnumerable(Of RowView)) As Boolean
        Dim added As Boolean = False
        For Each item As RowView In items
            If Me.Add(item) Then added = True
        Next
        Return added
    End Function

    Public Function Remove(ByVal item As RowView) As Boolean
        Return Me._data.Remove(item.KeyValue)
    End Function

    Public Function Remove(ByVal item As Identification.RowKey) As Boolean
        Return Me._data.Remove(item.Value)
    End Function

    Public Function Remove(ByVal item As DataModel.CellValues.ReferenceValue) As Boolean
        Return Me._data.Remove(item.KeyValue)
    End Function

    Public Sub Clear()
        Me._data.Clear()
    End Sub

    Public ReadOnly Property Contains(ByVal item As RowView) As Boolean
        Get
            Return Me._data.ContainsKey(item.KeyValue)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal item As Identification.RowKey) As Boolean
        Get
            Return Me._data.ContainsKey(item.Value)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal item As DataModel.CellValues.ReferenceValue) As Boolean
        Get
            Return Me._data.ContainsKey(item.KeyValue)
        End Get
    End Property

    Friend ReadOnly Property Contains(ByVal itemkeyValue As Integer) As Boolean
        Get
            Return Me._data.ContainsKey(itemkeyValue)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return Me._data.Count
        End Get
    End Property

    ''' <summary>
    ''' Enumerable.First throws InvalidOperationException on an empty collection, and the entry
    ''' returned follows dictionary order, not key order.
    ''' </summary>
    Public ReadOnly Property First() As RowView
        Get
            Return Me._data.First.Value
        End Get
    End Property

#End Region

#Region "Set Operations"

    Public Function GetModelRows() As Query.RowCollection
        Dim rc As New Query.RowCollection
        For Each item As RowView In Me
            rc.Add(item.ModelRow)
        Next

        Return rc
    End Function

    ''' <summary>
    ''' Works like Add without a result: existing entries win on key clashes.
    ''' </summary>
    Public Sub Merge(ByVal other As RowViewCollection)
        For Each item As RowView In other
            If Not Me._data.ContainsKey(item.KeyValue) Then
                Me._data.Add(item.KeyValue, item)
            End If
        Next
    End Sub

    Public Sub Merge(ByVal other As IEnumerable(Of RowView))
        For Each item As RowView In other
            If Not Me._data.ContainsKey(item.KeyValue) Then
                Me._data.Add(item.KeyValue, item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keys that are not present are ignored, because Dictionary.Remove just returns False for
    ''' them.
    ''' </summary>
    Public Sub Subtract(ByVal other As IEnumerable(Of RowView))
        For Each item As RowView In other
            Me._data.Remove(item.KeyValue)
        Next
    End Sub

    ''' <summary>
    ''' Keeps only keys that are also in other, and the kept instances are this collection's own.
    ''' The rows to drop are gathered first because removing from _data while enumerating it would
    ''' invalidate the enumerator. For example, keys {1,2,3} intersected with {2,4} gather {1,3} and
    ''' leave {2}.
    ''' </summary>
    Public Sub Intersect(ByVal other As RowViewCollection)

        Dim newCollection As New RowViewCollection

        For Each item As RowView In Me

            If Not other.Contains(item) Then

                newCollection.Add(item)

            End If

        Next

        For Each item As RowView In newCollection
            Me._data.Remove(item.KeyValue)
        Next

    End Sub

    ''' <summary>
    ''' The new dictionary holds the same RowView references, so adding or removing rows in the
    ''' clone leaves this collection unchanged.
    ''' </summary>
    Public Function Clone() As RowViewCollection
        Dim cl As New RowViewCollection

        For Each item As RowView In Me
            cl.Add(item)
        Next

        Return cl
    End Function

#End Region

#Region "Customisation Interface"

    Public Function GetApplicableTableViews() As TableViewCollection
        Return New TableViewCollection(Me)
    End Function

    Public Function AsReadOnly() As RowViewReadOnlyCollection
        Return New RowViewReadOnlyCollection(Me)
    End Function

#End Region

#Region "Iteration"

    Public Function GetEnumerator() As IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
        Return Me._data.Values.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function

#End Region

#Region "Constructors"

    Public Sub New()
        Me._data = New Dictionary(Of Integer, RowView)()
    End Sub

    Public Sub New(ByVal item As RowView)
        Me._data = New Dictionary(Of Integer, RowView)()
        Me._data.Add(item.KeyValue, item)
    End Sub

    ''' <summary>
    ''' Duplicate keys in items are dropped through Add, keeping the first occurrence.
    ''' </summary>
    Public Sub New(ByVal items As IEnumerable(Of RowView))
        Me._data = New Dictionary(Of Integer, RowView)()
        For Each item As RowView In items
            Me.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' If mv finds no in-scope row for the reference, the collection starts empty.
    ''' </summary>
    Public Sub New(ByVal item As DataModel.CellValues.ReferenceValue, ByVal mv As ModelView)
        Me._data = New Dictionary(Of Integer, RowView)()

        Dim rv As RowView = Nothing
        If mv.TryGetInScopeRow(item, rv) Then
            Me.Add(rv)
        End If
    End Sub

    Public Sub New(ByVal items As IEnumerable(Of DataModel.CellValues.ReferenceValue), ByVal mv As ModelView)

        ' rv is reused across iterations and is only added when TryGetInScopeRow succeeds.
        Dim rv As RowView = Nothing
        Me._data = New Dictionary(Of Integer, RowView)()

        For Each i As DataModel.CellValues.ReferenceValue In items

            If mv.TryGetInScopeRow(i, rv) Then

                Me.Add(rv)

            End If

        Next
    End Sub

#End Region

#Region "Equality"

    ''' <summary>
    ''' Also returns False for Nothing, because TypeOf Nothing Is RowViewCollection is False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        If Not TypeOf obj Is RowViewCollection Then

            Return False

        End If

        Return Me.Equals(DirectCast(obj, RowViewCollection))

    End Function

    ''' <summary>
    ''' Keys are unique, so equal counts plus every key of this collection being found in other
    ''' means the key sets match. For example, {1,2} against {1,3} has equal counts but fails on 2.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As RowViewCollection) As Boolean Implements IEquatable(Of RowViewCollection).Equals
        If other Is Nothing Then
            Return False
        End If
        If other.Count <> Me.Count Then
            Return False
        Else
            Dim keyvalue As Integer
            For Each keyvalue In Me._data.Keys
                If Not other._data.ContainsKey(keyvalue) Then
                    Return False
                End If

            Next
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
