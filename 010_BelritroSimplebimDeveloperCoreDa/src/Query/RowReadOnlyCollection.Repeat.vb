' Wraps a RowCollection in a read-only view for queries. Lookups, counts, intersections, actor
' keys, tables and references all forward to the wrapped collection, and none of these members
' change it. Rows can be looked up by row key or by a reference value's row key. Two views are
' equal when they hold the same number of rows and every key of one is found in the other, so row
' order does not matter.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Query
Public Class RowReadOnlyCollection
    Implements IEnumerable(Of DataModel.Row), IEquatable(Of RowReadOnlyCollection)


    ''' <summary>
    ''' The given collection is kept as the wrapped rows. Every other member reads from it.
    ''' </summary>
    Public Sub New(seed As RowCollection)
        MyBase.New
        Me.innerRows = seed
    End Sub

    Private innerRows As RowCollection


#Region " ** Methoden ** "
    ''' <summary>
    ''' Returns the inner row whose key equals the given key, or Nothing if there is none.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal key As Identification.RowKey) As DataModel.Row
        Get
            ' Scans the rows in order and returns the first whose key matches. A missing key gives
            ' Nothing instead of an exception.
            Return Me.innerRows.FirstOrDefault(Function(r) r.Key.Equals(key))
        End Get
    End Property
    ''' <summary>
    ''' Same lookup as by key, using the row key that the reference value carries.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal ref As DataModel.CellValues.ReferenceValue) As DataModel.Row
        Get
            Return Me.innerRows.FirstOrDefault(Function(r) r.Key.Equals(ref.RowKey))
        End Get
    End Property

#End Region

    Public ReadOnly Property Contains(item As Belritro.simplebim.Developer.Core.DataCube.DataModel.Row) As Boolean
        Get
            ' Forwards the row to the wrapped collection's default indexer and returns its result
            ' as the answer.
            Return Me.innerRows(item)
        End Get
    End Property

    Public ReadOnly Property Contains(item As Identification.RowKey) As Boolean
        Get
            Return Me.innerRows(item)
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the specified item exists in this sequence.
    ''' </summary>
    ''' <value>Item.</value>
    ''' <returns><c>true</c> if the specified item exists; otherwise, <c>false</c>.</returns>
    Public ReadOnly Property Contains(ByVal item As DataModel.CellValues.ReferenceValue) As Boolean
        Get
            ' Checks membership by the reference's row key, so it answers the same as Contains for
            ' that key.
            Return Me.innerRows(item.RowKey)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Me.innerRows.Count
        End Get
    End Property

    Public ReadOnly Property First As DataModel.Row
        Get
            Return Me.innerRows.First
        End Get
    End Property

    Public Function GetIntersection(other As RowReadOnlyCollection) As RowCollection
        Return Me.innerRows.GetIntersection(other.innerRows)
    End Function

    Public Function ActorKeys() As ActorKeyCollection
        Return Me.innerRows.ActorKeys
    End Function

    Public Function GetApplicableTables() As TableCollection
        Return Me.innerRows.GetApplicableTables
    End Function

    Public Function GetReferences() As DataModel.CellValues.ReferenceValueList
        Return Me.innerRows.GetReferences
    End Function

    ''' <summary>
    ''' Wraps the clone of the inner collection in a new view, so the result has the same rows.
    ''' </summary>
    Public Function Clone() As RowReadOnlyCollection
        Return New RowReadOnlyCollection(Me.innerRows.Clone)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of DataModel.Row) Implements IEnumerable(Of DataModel.Row).GetEnumerator
        Return Me.innerRows.GetEnumerator
    End Function

    ''' <summary>
    ''' Non-generic enumeration forwards to the generic enumerator, so both walk the same rows.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.GetEnumerator
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Anything other than a RowReadOnlyCollection, including Nothing, is never equal.
        If Not TypeOf obj Is RowReadOnlyCollection Then Return False
        Return Me.Equals(DirectCast(obj, RowReadOnlyCollection))
    End Function

    Public Overloads Function Equals(other As RowReadOnlyCollection) As Boolean Implements IEquatable(Of RowReadOnlyCollection).Equals

        ' Differing counts fail fast. Otherwise each key of this view must be in the other. For
        ' example, rows A,B and rows B,A compare equal.
        If other.Count <> Me.Count Then Return False
        Using enumerator = Me.GetEnumerator
            Do While enumerator.MoveNext
                If Not other.Contains(enumerator.Current.Key) Then Return False
            Loop
        End Using
        Return True

    End Function

End Class

End Namespace
