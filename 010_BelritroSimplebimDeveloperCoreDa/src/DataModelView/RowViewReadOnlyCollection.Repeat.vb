' Wraps a RowViewCollection and gives read access to it: lookup by key or reference, membership
' tests, count, first item, model rows, applicable table views and enumeration. Every member
' forwards straight to the wrapped collection, and no member here adds, removes or replaces rows.
' Equality is also delegated, so this wrapper can be compared with either another wrapper or a
' plain RowViewCollection.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace DataModelView

    ''' <summary>
    ''' Read only collection of RowView objects
    ''' </summary>
    Public Class RowViewReadOnlyCollection
        Implements IEnumerable(Of RowView)
        Implements IEquatable(Of RowViewReadOnlyCollection)
        Implements IEquatable(Of RowViewCollection)

        ''' <summary>
        ''' Backing collection that answers every call; it is assigned only in the constructor.
        ''' </summary>
        Private _rowViews As RowViewCollection

        ''' <summary>
        ''' The seed is stored as given, without checks or copying in this constructor.
        ''' </summary>
        Public Sub New(seed As RowViewCollection)
            _rowViews = seed
        End Sub

        ''' <summary>
        ''' Returns a single row view by key, if it exists, otherwise returns null.
        ''' </summary>
        Default Public ReadOnly Property Item(key As RowKey) As RowView
            Get
                Return _rowViews(key)
            End Get
        End Property

        ''' <summary>
        ''' Get the row view corresponding to the given view reference, can return null if this row is not included in the view.
        ''' </summary>
        Default Public ReadOnly Property Item(ref As ReferenceValue) As RowView
            Get
                Return _rowViews(ref)
            End Get
        End Property

        ''' <summary>
        ''' Lookup by raw integer key value is Friend, so only code in the same assembly can use it;
        ''' the other Contains overloads are public.
        ''' </summary>
        Friend ReadOnly Property Contains(keyValue As Integer) As Boolean
            Get
                Return _rowViews.Contains(keyValue)
            End Get
        End Property

        Public ReadOnly Property Contains(item As RowView) As Boolean
            Get
                Return _rowViews.Contains(item)
            End Get
        End Property

        Public ReadOnly Property Contains(item As RowKey) As Boolean
            Get
                Return _rowViews.Contains(item)
            End Get
        End Property

        Public ReadOnly Property Contains(item As ReferenceValue) As Boolean
            Get
                Return _rowViews.Contains(item)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return _rowViews.Count
            End Get
        End Property

        Public ReadOnly Property First() As RowView
            Get
                Return _rowViews.First
            End Get
        End Property

        Public Function GetModelRows() As DataCube.Query.RowCollection
            Return _rowViews.GetModelRows
        End Function

        Public Function GetApplicableTableViews() As TableViewCollection
            Return _rowViews.GetApplicableTableViews
        End Function

        Public Function GetEnumerator() As IEnumerator(Of RowView) Implements IEnumerable(Of RowView).GetEnumerator
            Return _rowViews.GetEnumerator()
        End Function

        ''' <summary>
        ''' The non-generic enumerator calls the generic one, so both walk the same sequence.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' A RowViewCollection argument is compared directly with the wrapped collection; another
        ''' wrapper is compared through its own wrapped collection; any other type, or Nothing,
        ''' gives False.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is RowViewCollection Then
                Return Equals(DirectCast(obj, RowViewCollection))
            End If
            Return TypeOf obj Is RowViewReadOnlyCollection AndAlso Equals(DirectCast(obj, RowViewReadOnlyCollection))
        End Function

        ''' <summary>
        ''' Two wrappers are equal exactly when their wrapped collections are equal by
        ''' RowViewCollection.Equals.
        ''' </summary>
        Public Overloads Function Equals(other As RowViewReadOnlyCollection) As Boolean Implements IEquatable(Of RowViewReadOnlyCollection).Equals
            Return _rowViews.Equals(other._rowViews)
        End Function

        ''' <summary>
        ''' This lets a wrapper match the plain collection it wraps.
        ''' </summary>
        Public Overloads Function Equals(other As RowViewCollection) As Boolean Implements IEquatable(Of RowViewCollection).Equals
            Return _rowViews.Equals(other)
        End Function

    End Class

End Namespace
