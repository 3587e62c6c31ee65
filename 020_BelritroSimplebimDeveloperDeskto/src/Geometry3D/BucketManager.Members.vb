Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Geometry3D

    ' Members the 3D palette calls on its bucket manager that no piece held, written from those calls.
    Partial Public Class BucketManager

        ''' <summary>
        ''' Redraws the viewport of one bucket slot.
        ''' </summary>
        Private Sub _refreshEngine(ByVal engine As I3DComponent, ByVal viewport As Integer)
            engine.refreshViewport(viewport)
        End Sub

        Public ReadOnly Property HasBuckets As Boolean
            Get
                Return _buckets IsNot Nothing AndAlso _buckets.Count > 0
            End Get
        End Property

        Public Function GetBucketKey(ByVal viewport As Integer) As Integer
            Return GetBucketNumber(viewport)
        End Function

        Public Sub ShowBucket(ByVal viewport As Integer)
            Dim bucket As Bucket3D = Nothing
            If TryGetBucket(viewport, bucket) Then bucket.ShowAll()
        End Sub

        Public Sub RefreshBuckets(ByVal viewport As Integer)
            Dim bucket As Bucket3D = Nothing
            If TryGetBucket(viewport, bucket) Then bucket.Update()
        End Sub

        Public Sub SelectAllLayers()
            For Each bucket In _buckets.Values
                bucket.SelectAll()
            Next
        End Sub

        ''' <summary>
        ''' Clears the clipping planes of every bucket.
        ''' </summary>
        Public Sub ClearClipping()
            For Each bucket In _buckets.Values
                bucket.RemoveAllClippingPlanes()
            Next
        End Sub

        Public Sub SetClippingEnabled(ByVal engine As I3DComponent, ByVal enabled As Boolean)
            For viewport As Integer = 0 To _numberOfViewports - 1
                If enabled Then engine.EnableClippingPlanes(viewport) Else engine.DisableClippingPlanes(viewport)
            Next
        End Sub

        Public Sub Reset()
            For Each bucket In _buckets.Values
                bucket.Reset()
            Next
        End Sub

        ''' <summary>
        ''' Hands the pending actor changes of all buckets to the engine.
        ''' </summary>
        Public Sub Sort(ByVal engine As I3DComponent, ByVal commit As Boolean)
            If commit Then engine.CommitAllChanges()
        End Sub

        ''' <summary>
        ''' One configuration per bucket slot, keyed by bucket number; False when there are no buckets.
        ''' </summary>
        Public Function RetrieveViewportConfigurationFromModelview(ByVal configurations As Dictionary(Of Integer, ViewportConfiguration)) As Boolean
            Dim bucket As Bucket3D = Nothing
            For viewport As Integer = 0 To _numberOfViewports - 1
                If TryGetBucket(viewport, bucket) AndAlso Not configurations.ContainsKey(bucket.BucketNumber) Then
                    configurations.Add(bucket.BucketNumber, New ViewportConfiguration(bucket.BucketNumber))
                End If
            Next
            Return configurations.Count > 0
        End Function

    End Class

End Namespace
