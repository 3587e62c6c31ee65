' Holds RowBucket instances in insertion order and looks them up by name, either case-sensitively
' or under the current culture ignoring case. Items returns the stored list in insertion order,
' and ItemsSortedByName returns a sorted copy. Add does not check for duplicate names, so lookups
' return the earliest match.
Imports System.Collections.ObjectModel

Namespace Query

  Public NotInheritable Class RowBucketCollection

    Public Sub Add(ByVal item As RowBucket)
      List.Add(item)
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    Public ReadOnly Property Items As ReadOnlyCollection(Of RowBucket)
      Get
        ' The ReadOnlyCollection wraps the live list rather than copying it, so buckets added
        ' later also appear through a collection that was returned earlier.
        Return New ReadOnlyCollection(Of RowBucket)(List)
      End Get
    End Property

    ''' <summary>
    ''' Scans the buckets in insertion order and stops at the first name match. On failure it
    ''' returns False and leaves item unchanged.
    ''' </summary>
    Public Function TryGetItem(ByVal name As String,
                               ByVal caseSensitive As Boolean,
                               ByRef item As RowBucket) As Boolean
      For Each b In List
        If (caseSensitive) Then
          If (b.Name = name) Then
            item = b
            Return True
          End If
        Else
          If (b.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase)) Then
            item = b
            Return True
          End If
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' Gets the buckets sorted by name in increasing or decreasing order
    ''' </summary>
    Public ReadOnly Property ItemsSortedByName(Optional ByVal decending As Boolean = False) As ReadOnlyCollection(Of RowBucket)
      Get
        ' Sorting a copy keeps the insertion order of the stored list intact.
        Dim re = New List(Of RowBucket)(List)
        re.Sort(Function(ByVal a, ByVal b) a.Name.CompareTo(b.Name))
        If (decending) Then
          ' Descending order is the ascending result reversed.
          re.Reverse()
        End If
        Return New ReadOnlyCollection(Of RowBucket)(re)
      End Get
    End Property

    Private List As List(Of RowBucket)

    Public Sub New()
      List = New List(Of RowBucket)()
    End Sub

  End Class

End Namespace
