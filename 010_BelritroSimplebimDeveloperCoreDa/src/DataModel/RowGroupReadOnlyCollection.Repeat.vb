' Exposes a RowGroupCollection through a read-only surface: each member forwards to the wrapped
' seed collection, so GroupKey lookups, Count, First and enumeration all reflect seed's current
' contents, and nothing here adds or removes groups.
Namespace DataModel
Public Class RowGroupReadOnlyCollection
    Implements IEnumerable(Of RowGroupBase)

    Public ReadOnly Property Contains(item As Identification.GroupKey) As Boolean
        Get
            Return seed.Contains(item)
        End Get
    End Property

    ''' <summary>
    ''' Set once in the constructor and never reassigned; every member reads through it.
    ''' </summary>
    Private ReadOnly seed As RowGroupCollection

    Public Sub New(seed As RowGroupCollection)
        Me.seed = seed
    End Sub
    Default Public ReadOnly Property Item(key As Belritro.simplebim.Developer.Core.DataCube.Identification.GroupKey) As RowGroupBase
        Get
            Return seed(key)
        End Get
    End Property

    ''' <summary>
    ''' Returns the count of the item
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return seed.Count
        End Get
    End Property

    Public ReadOnly Property First As RowGroupBase
        Get
            Return seed.First
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of RowGroupBase) Implements IEnumerable(Of RowGroupBase).GetEnumerator
        Return seed.GetEnumerator()
    End Function

    ''' <summary>
    ''' Non-generic enumeration forwards to the generic overload so both walk the same sequence.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class
End Namespace
