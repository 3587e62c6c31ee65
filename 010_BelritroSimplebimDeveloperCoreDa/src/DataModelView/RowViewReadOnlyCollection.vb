' Read-only wrapper around a RowViewCollection: lookups, Contains checks, Count, First,
' enumeration and the model-row and table-view queries all forward to the wrapped collection, and
' no member changes it. Equality is defined against both wrappers and plain collections through
' the wrapped one.
Namespace DataModelView
Public Class RowViewReadOnlyCollection
    Implements IEnumerable(Of RowView)
    Implements IEquatable(Of RowViewReadOnlyCollection)
    Implements IEquatable(Of RowViewCollection)


    Public Sub New(ByVal seed As RowViewCollection)
        Me.seed = seed
    End Sub

    ''' <summary>
    ''' The wrapped collection that every member below reads from.
    ''' </summary>
    Private ReadOnly seed As RowViewCollection


    Default Public ReadOnly Property Item(ByVal key As Identification.RowKey) As RowView
        Get
            Return Me.seed.Item(key)
        End Get
    End Property


    Default Public ReadOnly Property Item(ByVal ref As DataModel.CellValues.ReferenceValue) As RowView
        Get
            Return Me.seed.Item(ref)
        End Get
    End Property


    ''' <summary>
    ''' Integer-key lookup is Friend, so code outside the assembly checks membership by RowView,
    ''' RowKey or ReferenceValue instead.
    ''' </summary>
    Friend ReadOnly Property Contains(ByVal keyValue As Integer) As Boolean
        Get
            Return Me.seed.Contains(keyValue)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal item As RowView) As Boolean
        Get
            Return Me.seed.Contains(item)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal item As Identification.RowKey) As Boolean
        Get
            Return Me.seed.Contains(item)
        End Get
    End Property

    Public ReadOnly Property Contains(ByVal item As DataModel.CellValues.ReferenceValue) As Boolean
        Get
            Return Me.seed.Contains(item)
        End Get
    End Property


    Public ReadOnly Property Count As Integer
        Get
            Return Me.seed.Count
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing for an empty collection; the wrapped First is reached only when Count is
    ''' above zero.
    ''' </summary>
    Public ReadOnly Property First As RowView
        Get
            If Me.Count = 0 Then
                Return Nothing
            Else
                Return Me.seed.First
            End If
        End Get
    End Property


    Public Function GetModelRows() As Query.RowCollection
        Return Me.seed.GetModelRows
    End Function

    Public Function GetApplicableTableViews() As TableViewCollection
        Return Me.seed.GetApplicableTableViews
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of RowView) Implements System.Collections.Generic.IEnumerable(Of RowView).GetEnumerator
        Return Me.seed.GetEnumerator
    End Function

    ''' <summary>
    ''' The non-generic enumerator reuses the generic one, so both walk the wrapped collection in
    ''' the same order.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function

    ''' <summary>
    ''' Dispatches on the runtime type so a wrapper can compare equal to a plain RowViewCollection
    ''' as well as to another wrapper; any other type, including Nothing, gives False.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If TypeOf obj Is RowViewCollection Then
            Return Me.Equals(CType(obj, RowViewCollection))
        ElseIf TypeOf obj Is RowViewReadOnlyCollection Then
            Return Me.Equals(CType(obj, RowViewReadOnlyCollection))
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Two wrappers are equal when their wrapped collections are equal by the wrapped collection's
    ''' own Equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As RowViewReadOnlyCollection) As Boolean Implements System.IEquatable(Of RowViewReadOnlyCollection).Equals
        Return Me.seed.Equals(other.seed)
    End Function

    Public Overloads Function Equals(ByVal other As RowViewCollection) As Boolean Implements System.IEquatable(Of RowViewCollection).Equals
        ' A wrapper equals a plain collection exactly when its wrapped collection's Equals accepts
        ' that collection.
        Return Me.seed.Equals(other)
    End Function

End Class
End Namespace
