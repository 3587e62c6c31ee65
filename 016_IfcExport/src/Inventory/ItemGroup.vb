Imports System.Collections.ObjectModel
Imports RowGroupModel

Namespace Inventory

''' <summary>
''' Bucket for Indices
''' </summary>
<DebuggerDisplay("Name = {Name}, Count = {ValueCount}")>
Friend Class ItemGroup

    Private _name As String

    Private _lstValues As List(Of RowGroupKey)

    Private _hashCode As Integer

    Private _tmphashCode As Integer

    Private _isSorted As Boolean

    Friend Sub New(ByVal name As String)
        _name = name
        _lstValues = New List(Of RowGroupKey)()
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Collection of row group keys
    ''' </summary>
    Friend ReadOnly Property Items() As ReadOnlyCollection(Of RowGroupKey)
        Get
            Return _lstValues.AsReadOnly()
        End Get
    End Property

    ''' <summary>
    ''' Count of row group keys
    ''' </summary>
    Friend ReadOnly Property ValueCount() As Integer
        Get
            Return _lstValues.Count
        End Get
    End Property

    ''' <summary>
    ''' Add value to Collection
    ''' </summary>
    Friend Sub AddItem(ByVal newValue As RowGroupKey)

        _lstValues.Add(newValue)
        ' Marks the sort and the entry hash as stale so the next EnsureSortedIndices redoes both.
        _isSorted = False

    End Sub

    ''' <summary>
    ''' Does the Bucket hold any values
    ''' </summary>
    Friend ReadOnly Property HasItems() As Boolean
        Get
            Return (ValueCount > 0)
        End Get
    End Property

    ''' <summary>
    ''' GetHash of Bucket
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        ' Returns the value cached by the last RecalculateHash, so items added after that call are
        ' not reflected until it runs again.
        Return _hashCode
    End Function

    ''' <summary>
    ''' Calculate Hash
    ''' </summary>
    Public Sub RecalculateHash()
        EnsureSortedIndices()

        _hashCode = _tmphashCode
    End Sub

    ''' <summary>
    ''' Ensures that Bucket is sorted
    ''' </summary>
    Private Sub EnsureSortedIndices()
        If _isSorted = False Then
            ' Sorting makes the insertion order irrelevant, so the index-by-index comparison in
            ' Equals lines up.
            _lstValues.Sort()

            Dim tmpHash As Integer = 0

            For Each value As RowGroupKey In _lstValues
                ' XOR is order-independent, so the same entries give the same hash however they
                ' were added.
                tmpHash = tmpHash Xor value.GetHashCode()
            Next

            _tmphashCode = tmpHash

            _isSorted = True
        End If
    End Sub

    ''' <summary>
    ''' Is current bucket equal to other object
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        If obj Is Nothing OrElse TypeOf obj Is ItemGroup = False Then
            Return False
        End If

        Dim other As ItemGroup = DirectCast(obj, ItemGroup)

        If Name <> other.Name Then
            Return False
        End If

        If ValueCount <> other.ValueCount Then
            Return False
        End If

        ' Both sides must be sorted before their entries and hashes are compared.
        EnsureSortedIndices()
        other.EnsureSortedIndices()

        ' A cheap way to reject unequal groups before comparing every entry.
        If _tmphashCode <> other._tmphashCode Then
            Return False
        End If

        For i As Integer = 0 To ValueCount - 1
            If _lstValues(i).Equals(other.Items(i)) = False Then
                Return False
            End If
        Next

        Return True

    End Function

End Class

End Namespace
