Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Content
Imports Belritro.Simplebim.Developer.Core.DataCube.Structure
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

' Members of BucketManager.2 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class BucketManager

        Public Overloads Sub GhostAll(ByVal engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing
            Dim lastIndex As Integer = _nofBuckets - 1
            For i As Integer = 0 To lastIndex
                If TryGetBucket(i, bucket) Then
                    Me._refreshEngine(engine, i)
                    bucket.GhostAllElements()
                End If
            Next i
        End Sub

End Class
End Namespace
