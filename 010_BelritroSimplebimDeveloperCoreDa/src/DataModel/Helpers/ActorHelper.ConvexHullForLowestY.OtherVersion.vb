' Builds a list that starts with lowestVertex3D, followed by every vertex except the one at index
' lowestY, in their original order. Everything after the first entry is then sorted with
' ComparerCompare.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Decimator

' Members of ActorHelper.TriangleBoundaries.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    Private Function GetConvexHullForLowestY(ByRef vertices As List(Of Vertex3D), lowestVertex3D As Vertex3D, lowestY As Integer) As List(Of Vertex3D)
        Dim verticesOrdered As New List(Of Vertex3D)
        verticesOrdered.Add(lowestVertex3D)
        For i As Integer = 0 To lowestY - 1
            verticesOrdered.Add(vertices(i))
        Next
        For i As Integer = lowestY + 1 To vertices.Count - 1
            verticesOrdered.Add(vertices(i))
        Next
        ' Sorting from index 1 keeps the anchor vertex first. For example, 5 vertices with lowestY
        ' = 2 yield 5 entries, of which 4 are sorted.
        verticesOrdered.Sort(1, verticesOrdered.Count - 1, New ComparerCompare())
        Return verticesOrdered

    End Function

End Class
End Namespace
