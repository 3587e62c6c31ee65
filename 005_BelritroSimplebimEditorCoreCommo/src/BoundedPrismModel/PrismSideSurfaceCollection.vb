' Holds the surfaces of one prism side in a dictionary keyed by the integer in each surface key.
' Add builds a surface that points back to this collection. Removal runs through the surface:
' Remove and Clear dispose surfaces, and each surface's Dispose calls DoRemove to take itself out
' of the dictionary.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace BoundedPrismModel
    Public Class PrismSideSurfaceCollection
        Implements IEnumerable(Of PrismSideSurface)

        Private _parent As PrismSide
        Private _surfaces As Dictionary(Of Integer, PrismSideSurface)

        Friend ReadOnly Property PrismSide As PrismSide
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _surfaces.Count
            End Get
        End Property

        Public Default ReadOnly Property Item(key As PrismSideSurfaceKey) As PrismSideSurface
            Get
                ' Throws KeyNotFoundException for a key that is not present.
                Return _surfaces(key.Value)
            End Get
        End Property

        Public ReadOnly Property Contains(key As PrismSideSurfaceKey) As Boolean
            Get
                Return _surfaces.ContainsKey(key.Value)
            End Get
        End Property

        Public Function Add(boundingElement As BoundingElement, faces As List(Of ReferenceGeometry.Face), toSpaceCoordinateSystemMatrix As Matrix4) As PrismSideSurface
            ' Surface keys come from the same shared counter as side keys, so no surface key value
            ' equals a side key value issued in the same process.
            Dim surface As New PrismSideSurface(Me, New PrismSideSurfaceKey(PrismSideCollection.GetNextKey), boundingElement, faces, toSpaceCoordinateSystemMatrix)
            _surfaces.Add(surface.Key.Value, surface)
            Return surface
        End Function

        Public Function Remove(item As PrismSideSurface) As Boolean
            ' The entry is not removed here; Dispose calls back into DoRemove, which removes it.
            If _surfaces.ContainsKey(item.Key.Value) Then
                item.Dispose()
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Pouze pro potřeby PrismSideSurface
        ''' </summary>
        Friend Function DoRemove(item As PrismSideSurface) As Boolean
            ' Returns False if the key is absent, so a second call for the same surface changes
            ' nothing.
            If _surfaces.Remove(item.Key.Value) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Sub Clear()
            ' Each Dispose removes its surface from _surfaces through DoRemove, so the values are
            ' copied first; disposing while enumerating the dictionary itself would throw
            ' InvalidOperationException. Afterwards the dictionary is empty.
            Dim removeItems As New List(Of PrismSideSurface)
            For Each side In _surfaces
                removeItems.Add(side.Value)
            Next
            For Each removeItem In removeItems
                removeItem.Dispose()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of PrismSideSurface) Implements IEnumerable(Of PrismSideSurface).GetEnumerator
            Return _surfaces.Values.GetEnumerator
        End Function

        Private Function GetEnumeratorNon() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

End Namespace
