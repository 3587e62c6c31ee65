' Holds the sides of one prism in a dictionary keyed by the integer inside each side's key, and
' manages their lifetime. Add builds a side with a fresh key, Remove and Clear dispose sides, and
' SetDisposed tears the whole collection down. Keys come from a shared counter that
' PrismSideSurfaceCollection also draws from.
Namespace BoundedPrismModel
    Public Class PrismSideCollection
        Implements IEnumerable(Of PrismSide)

        Private _parent As Prism
        Private _sides As Dictionary(Of Integer, PrismSide)
        ''' <summary>
        ''' Shared by every collection and also used for surface keys, so every key handed out in a
        ''' process is distinct; the first call returns 1.
        ''' </summary>
        Private Shared _nextKey As Integer

        Public Shared Function GetNextKey() As Integer
            _nextKey += 1
            Return _nextKey
        End Function

        Friend ReadOnly Property Prism As Prism
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _sides.Count
            End Get
        End Property

        Public ReadOnly Property Contains(key As PrismSideKey) As Boolean
            Get
                Return _sides.ContainsKey(key.Value)
            End Get
        End Property

        Public Default ReadOnly Property Item(key As PrismSideKey) As PrismSide
            Get
                ' Throws KeyNotFoundException when no side has this key, so check Contains first.
                Return _sides(key.Value)
            End Get
        End Property

        Public Function Add(face As Developer.Core.DataCube.ReferenceGeometry.Face, tolerance As Double) As PrismSide
            Dim prismSide As New PrismSide(Me, GetNextKey(), face, tolerance)
            _sides.Add(prismSide.Key.Value, prismSide)
            Return prismSide
        End Function

        Public Function Remove(item As PrismSide) As Boolean
            ' The side is disposed only after its entry has left the dictionary; a side whose key
            ' is not present is not disposed, and False is returned.
            If _sides.Remove(item.Key.Value) Then
                item.Dispose()
                Return True
            Else
                Return False
            End If
        End Function

        Public Sub Clear()
            ' The sides are copied out before any is disposed, so the dictionary is not being
            ' enumerated while Dispose runs; Clear itself removes no entries.
            Dim removeItems As New List(Of PrismSide)
            For Each side In _sides
                removeItems.Add(side.Value)
            Next
            For Each removeItem In removeItems
                removeItem.Dispose()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of PrismSide) Implements IEnumerable(Of PrismSide).GetEnumerator
            Return _sides.Values.GetEnumerator
        End Function

        Private Function GetEnumeratorNon() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Sub SetDisposed()
            _parent = Nothing
            ' The null check lets SetDisposed run again after _sides has been dropped.
            If _sides IsNot Nothing Then
                Clear()
            End If
            _sides = Nothing
        End Sub

    End Class

End Namespace
