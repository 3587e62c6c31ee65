Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Content
Imports Belritro.Simplebim.Developer.Core.DataCube.Structure
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Geometry3D

    Partial Public Class BucketManager
#Region "MODEL VIEW"

#End Region

        ''' <summary>
        ''' Number of bucket slots. Every loop in this file walks the indices below this value.
        ''' </summary>
        Private _nofBuckets As Integer

#Region "VISUALIZATION"

        Public Overloads Sub ShowAll(ByVal engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing
            ' Buckets are indexed from 0 to _nofBuckets - 1. With 0 buckets the loop body never runs.
            For i As Integer = 0 To _numberOfViewports - 1
                ' An index for which TryGetBucket fails is skipped, and the loop goes on to the
                ' next index.
                If TryGetBucket(i, bucket) Then
                    ' In the whole-model methods the engine is refreshed before the bucket
                    ' changes. The row-based methods refresh only after the change.
                    Me._refreshEngine(engine, i)
                    bucket.ShowAll()
                    bucket.ClearPeeling() ' Je to nutné, protože se nenulují elementy, které ho skrývají.
                End If
            Next i
        End Sub

        ''' <summary>
        ''' The whole-model methods need no rows or model view, so they run even when _modelView is
        ''' not set.
        ''' </summary>
        Public Overloads Sub HideAll(ByVal engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    Me._refreshEngine(engine, i)
                    bucket.HideAll()
                End If
            Next i
        End Sub

        Public Overloads Sub OpaqueAll(ByVal engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    Me._refreshEngine(engine, i)
                    bucket.OpaqueAll()
                End If
            Next i
        End Sub


        ''' <summary>
        ''' Every row-based method requests keys for the same rows on each pass, so the result does
        ''' not depend on the bucket index. A missing or empty result therefore ends the loop at the
        ''' first bucket found, and no later bucket is changed or refreshed.
        ''' </summary>
        Public Overloads Sub Show(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                ' _modelView is read only after TryGetBucket succeeds, so it must be set whenever
                ' any bucket can be found, or the key lookup throws.
                If TryGetBucket(i, bucket) Then
                    ' Get keyValues
                    keyValues = _modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    ' Isolate, make sure to show hidden models when they occur in this bucket.
                    bucket.Show(keyValues)

                    ' Refresh engine
                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

        Public Overloads Sub Isolate(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then

                    'Get keyValues
                    keyValues = Me._modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    ' Isolates the selected elements by hiding all but those selected.
                    bucket.Isolate(keyValues)

                    ' A bucket is refreshed only after its change is applied, so buckets skipped
                    ' by an early Exit For keep their previous engine state.
                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

        Public Overloads Sub Hide(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As Identification.ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then

                    ' Get keyValues
                    keyValues = Me._modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    bucket.Hide(keyValues, False)

                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

        Public Overloads Sub Ghost(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then

                    ' Get keyValues
                    keyValues = _modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no keyValues, resp. selected geometry in this bucket.
                    If keyValues Is Nothing Then Exit For
                    ' This is the Nothing-or-empty test used elsewhere, split in two. The Nothing
                    ' check must stay first, because reading Count on Nothing throws.
                    If keyValues.Count <= 0 Then Exit For

                    ' Ghostes requested model's elements.
                    bucket.Ghost(keyValues)

                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub


        Public Overloads Sub AddToSelection(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As Identification.ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then

                    ' Get keyValues
                    keyValues = Me._modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    ' Takes care of adding to selection.
                    bucket.AddToSelection(keyValues, False)

                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

        Public Overloads Sub RemoveFromSelection(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As Identification.ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then

                    ' Get keyValues
                    keyValues = _modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    ' Takes care of removing from selection.
                    bucket.RemoveFromSelectionList(keyValues, False)

                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

#End Region
#Region "CAPABILITIES"

        ''' <summary>
        ''' This method has no early exit, unlike the row-based methods. Every bucket that is found
        ''' gets refreshed and switched to perspective.
        ''' </summary>
        Public Overloads Sub SetVisualizationToPerspective(ByVal engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing
            For i As Integer = 0 To _numberOfViewports - 1

                If TryGetBucket(i, bucket) Then

                    Me._refreshEngine(engine, i)
                    bucket.SetVisualizationToPerspective()
                End If
            Next i
        End Sub

#End Region

        Public Overloads Sub Opaque(ByVal engine As I3DComponent, ByVal rows As DataModelView.RowViewCollection)
            Dim bucket As Bucket3D = Nothing
            Dim keyValues As ActorKeyValueCollection = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then

                    ' Get keyValues
                    keyValues = Me._modelView.GetActorsReferencedByRows(rows)

                    ' Exit loop if there is no selected geometry in this bucket.
                    If keyValues Is Nothing OrElse keyValues.Count <= 0 Then Exit For

                    ' Row-based opacity: the per-row counterpart of OpaqueAll.
                    bucket.Opaque(keyValues)

                    Me._refreshEngine(engine, i)
                End If
            Next i
        End Sub

        Public Overloads Sub GhostAll(ByVal engine As I3DComponent)
            Dim bucket As Bucket3D = Nothing
            For i As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(i, bucket) Then
                    Me._refreshEngine(engine, i)
                    bucket.GhostAll()
                End If
            Next i
        End Sub

    End Class

End Namespace
