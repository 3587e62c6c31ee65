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

        Public Overloads Sub Opaque(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As ActorKeyValueCollection = Nothing
            Dim lastIndex As Integer = _nofBuckets - 1
            For i As Integer = 0 To lastIndex
                If TryGetBucket(i, bucket) Then

                    ' Get keyValues
                    keyValues = Me._modelView.GetKeysByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    ' Row-based opacity goes through ResetElements, which is the per-row
                    ' counterpart of ResetAllElements in OpaqueAll.
                    bucket.ResetElements(keyValues)

                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

End Class
End Namespace
