' A named group of cell items that compares equal to another group when the names, the entry
' counts, an XOR hash of the entries and then each entry in sorted order all match. Any change
' made through AddEntry or the Entries setter clears the cached hash. The next hash calculation
' then sorts the entries again and recomputes it. GetHashCode returns only the value stored by the
' last UpdateHash, so call UpdateHash after changing the entries and before the group is hashed.
Namespace CellGroups
Friend Class CellGroup

#Region "Properties"

    Friend Property Name As String

    Friend Property Entries() As List(Of CellItems.CellItem)
        Get
            Return _entries
        End Get
        Set(value As List(Of CellItems.CellItem))
            _entries = value
            ' A replaced list must be sorted and hashed again on the next calculation.
            _hashCacheOk = False
        End Set
    End Property

#End Region

#Region "Private data"

    Private _entries As List(Of CellItems.CellItem)
    Private _hashCode As Integer
    Private _cachedHashCode As Integer
    Private _hashCacheOk As Boolean

    Friend Sub New(ByVal name As String)
        Me.Name = name
        _entries = New List(Of CellItems.CellItem)()
    End Sub

#End Region

#Region "Public methods"

    Friend Sub AddEntry(ByVal p As CellItems.CellItem)
        Entries.Add(p)
        _hashCacheOk = False
    End Sub

    Friend Function HasEntries() As Boolean
        If Entries.Count > 0 Then
            Return True
        End If
        Return False
    End Function

#Region "Comparison"

    Public Overloads Overrides Function GetHashCode() As Integer
        ' Stays 0 until UpdateHash runs.
        Return _hashCode
    End Function

    ''' <summary>
    ''' Calculate the mixed up hash code.
    ''' </summary>
    Public Sub UpdateHash()
        CalculateHashCode()
        _hashCode = _cachedHashCode
    End Sub

    ''' <summary>
    ''' Calculate hash code of the object.
    ''' </summary>
    Private Sub CalculateHashCode()
        If Not _hashCacheOk Then
            ' Sorts by CellItem.CompareTo so that equal items end up at the same index, which lets
            ' Equals compare the two lists item by item.
            _entries.Sort()

            _cachedHashCode = 0
            For Each p As CellItems.CellItem In _entries
                ' XOR ignores order: items hashing to 5 and 3 give 6 either way. Two items with
                ' the same hash cancel each other out to 0.
                _cachedHashCode = _cachedHashCode Xor p.GetHashCode()
            Next

            _hashCacheOk = True
        End If
    End Sub

    Public Overrides Function Equals(ByVal o As Object) As Boolean
        If o Is Nothing OrElse Not Me.GetType() Is o.GetType() Then
            Return False
        End If

        Dim refProp As CellItems.CellItem

        Dim ec As CellGroup = CType(o, CellGroup)

        If Name <> ec.Name Then
            Return False
        End If

        If Entries.Count <> ec.Entries.Count Then
            Return False
        End If

        Me.CalculateHashCode()
        ec.CalculateHashCode()

        ' A cheap rejection before the pairwise loop. Both lists are already sorted here.
        If _cachedHashCode <> ec._cachedHashCode Then
            Return False
        End If

        For i As Integer = 0 To Entries.Count - 1
            refProp = _entries(i)
            Dim classProp As CellItems.CellItem = ec.Entries(i)
            If Not refProp.Equals(classProp) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Function ContainsEntry(ByVal p As CellItems.CellItem) As Boolean
        For Each entry As CellItems.CellItem In Entries
            ' Matches on the cell value alone, not on CellItem.Equals.
            If entry.Cell.ValueEquals(p.Cell) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#End Region

End Class

End Namespace
