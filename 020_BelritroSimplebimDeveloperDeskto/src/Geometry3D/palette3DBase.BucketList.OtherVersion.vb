Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

' Members of palette3DBase.BucketList from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' Sets up the view from above for the given bucket.
    ''' </summary>
    ''' <param name="index">The index of the bucket.</param>
    Private Sub priv_SetupTopView(ByVal index As Integer)
        ' Distance and diagonal come from the box of all buckets under the filter, so every bucket
        ' is viewed from the same distance and gets the same size value; only the centre differs
        ' per bucket.
        Dim boxAll As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(Me.ObjectFilter)
        Dim origin As New Vector3(boxAll.XMin, boxAll.YMin, boxAll.ZMin)
        Dim diagonal As Double = (New Vector3(boxAll.XMax, boxAll.YMax, boxAll.ZMax) - origin).Length
        Dim distance As Double = 0
        Dim scale As Double = 0.99999
        ' Example: a model box from (0,0,0) to (30,40,0) gives a diagonal of 50, so with a camera
        ' distance of 100 the eye sits 75 from the bucket centre. Below half the diagonal the
        ' value goes negative and the eye lands on the opposite side.
        distance = Engine3D.GetCameraDistanceToModel() - diagonal / 2
        Dim rotation As New Matrix4(scale, 0, 0, 0, 0, 0, -scale, 0, 0, scale, 0, 0, 0, 0, 0, 1)
        Dim box As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(index, Me.ObjectFilter)
        Dim center As New Vector3(box.XMin + (box.XMax - box.XMin) / 2, box.YMin + (box.YMax - box.YMin) / 2, box.ZMin + (box.ZMax - box.ZMin) / 2)
        ' Entries 4 to 6 of the rotation give the viewing axis. In constructor order that is (0,
        ' 0, -0.99999), which puts the eye above the centre on Z.
        Dim direction As New Vector3(rotation.ToArray()(4), rotation.ToArray()(5), rotation.ToArray()(6))
        ' Normalising removes the 0.99999 factor, so the eye lies exactly distance away from the
        ' centre.
        Dim eye As Vector3 = center - direction.Normalized() * distance
        Dim transformation(15) As Double
        transformation = rotation.ToArray()
        ' Entries 12 to 14 carry the translation. They are zero in the rotation and are replaced
        ' by the eye position.
        transformation(12) = eye.X
        transformation(13) = eye.Y
        transformation(14) = eye.Z
        ' A bucket with no box gets no render setup call, and the centre and eye computed above go
        ' unused.
        If box.HasValue Then
            ' The diagonal passed on belongs to the whole model, not to this bucket.
            Engine3D.RenderSetup(index, transformation, box, diagonal)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the view from below for the given bucket.
    ''' </summary>
    ''' <param name="index">The index of the bucket.</param>
    Private Sub priv_SetupBottomView(ByVal index As Integer)
        Dim boxAll As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(Me.ObjectFilter)
        Dim origin As New Vector3(boxAll.XMin, boxAll.YMin, boxAll.ZMin)
        Dim diagonal As Double = (New Vector3(boxAll.XMax, boxAll.YMax, boxAll.ZMax) - origin).Length
        Dim distance As Double = 0
        distance = Engine3D.GetCameraDistanceToModel() - diagonal / 2
        Dim scale As Double = 0.99999
        Dim rotation As New Matrix4(-scale, 0, 0, 0, 0, 0, scale, 0, 0, scale, 0, 0, 0, 0, 0, 1)
        Dim box As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(index, Me.ObjectFilter)
        Dim center As New Vector3(box.XMin + (box.XMax - box.XMin) / 2, box.YMin + (box.YMax - box.YMin) / 2, box.ZMin + (box.ZMax - box.ZMin) / 2)
        ' In constructor order the axis is (0, 0, 0.99999), which puts the eye below the centre on
        ' Z.
        Dim direction As New Vector3(rotation.ToArray()(4), rotation.ToArray()(5), rotation.ToArray()(6))
        Dim eye As Vector3 = center - direction.Normalized() * distance
        Dim transformation(15) As Double
        transformation = rotation.ToArray()
        transformation(12) = eye.X
        transformation(13) = eye.Y
        transformation(14) = eye.Z
        If box.HasValue Then
            Engine3D.RenderSetup(index, transformation, box, diagonal)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the view from the left for the given bucket.
    ''' </summary>
    ''' <param name="index">The index of the bucket.</param>
    Private Sub priv_SetupLeftView(ByVal index As Integer)
        Dim boxAll As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(Me.ObjectFilter)
        Dim origin As New Vector3(boxAll.XMin, boxAll.YMin, boxAll.ZMin)
        Dim diagonal As Double = (New Vector3(boxAll.XMax, boxAll.YMax, boxAll.ZMax) - origin).Length
        Dim distance As Double = 0
        Dim scale As Double = 0.99999
        distance = Engine3D.GetCameraDistanceToModel() - diagonal / 2
        Dim rotation As New Matrix4(0, -scale, 0, 0, scale, 0, 0, 0, 0, 0, scale, 0, 0, 0, 0, 1)
        Dim box As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(index, Me.ObjectFilter)
        Dim center As New Vector3(box.XMin + (box.XMax - box.XMin) / 2, box.YMin + (box.YMax - box.YMin) / 2, box.ZMin + (box.ZMax - box.ZMin) / 2)
        ' In constructor order the axis is (0.99999, 0, 0), which puts the eye on the smaller-X
        ' side of the centre.
        Dim direction As New Vector3(rotation.ToArray()(4), rotation.ToArray()(5), rotation.ToArray()(6))
        Dim eye As Vector3 = center - direction.Normalized() * distance
        Dim transformation(15) As Double
        transformation = rotation.ToArray()
        transformation(12) = eye.X
        transformation(13) = eye.Y
        transformation(14) = eye.Z
        If box.HasValue Then
            Engine3D.RenderSetup(index, transformation, box, diagonal)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the view from the right for the given bucket.
    ''' </summary>
    ''' <param name="index">The index of the bucket.</param>
    Private Sub priv_SetupRightView(ByVal index As Integer)
        Dim boxAll As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(Me.ObjectFilter)
        Dim origin As New Vector3(boxAll.XMin, boxAll.YMin, boxAll.ZMin)
        Dim diagonal As Double = (New Vector3(boxAll.XMax, boxAll.YMax, boxAll.ZMax) - origin).Length
        Dim distance As Double = 0
        Dim scale As Double = 0.99999
        distance = Engine3D.GetCameraDistanceToModel() - diagonal / 2
        Dim rotation As New Matrix4(0, scale, 0, 0, -scale, 0, 0, 0, 0, 0, scale, 0, 0, 0, 0, 1)
        Dim box As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(index, Me.ObjectFilter)
        Dim center As New Vector3(box.XMin + (box.XMax - box.XMin) / 2, box.YMin + (box.YMax - box.YMin) / 2, box.ZMin + (box.ZMax - box.ZMin) / 2)
        ' In constructor order the axis is (-0.99999, 0, 0), which puts the eye on the larger-X
        ' side of the centre.
        Dim direction As New Vector3(rotation.ToArray()(4), rotation.ToArray()(5), rotation.ToArray()(6))
        Dim eye As Vector3 = center - direction.Normalized() * distance
        Dim transformation(15) As Double
        transformation = rotation.ToArray()
        transformation(12) = eye.X
        transformation(13) = eye.Y
        transformation(14) = eye.Z
        If box.HasValue Then
            Engine3D.RenderSetup(index, transformation, box, diagonal)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the view from the front for the given bucket.
    ''' </summary>
    ''' <param name="index">The index of the bucket.</param>
    Private Sub priv_SetupFrontView(ByVal index As Integer)
        Dim boxAll As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(Me.ObjectFilter)
        Dim origin As New Vector3(boxAll.XMin, boxAll.YMin, boxAll.ZMin)
        Dim diagonal As Double = (New Vector3(boxAll.XMax, boxAll.YMax, boxAll.ZMax) - origin).Length
        Dim distance As Double = 0
        Dim scale As Double = 0.99999
        distance = Engine3D.GetCameraDistanceToModel() - diagonal / 2
        Dim rotation As New Matrix4(scale, 0, 0, 0, 0, scale, 0, 0, 0, 0, scale, 0, 0, 0, 0, 1)
        Dim box As AxisAlignedBoundingBox = m_list_buckets.GetBoundingBox(index, Me.ObjectFilter)
        Dim center As New Vector3(box.XMin + (box.XMax - box.XMin) / 2, box.YMin + (box.YMax - box.YMin) / 2, box.ZMin + (box.ZMax - box.ZMin) / 2)
        ' In constructor order the axis is (0, 0.99999, 0), which puts the eye on the smaller-Y
        ' side of the centre.
        Dim direction As New Vector3(rotation.ToArray()(4), rotation.ToArray()(5), rotation.ToArray()(6))
        Dim eye As Vector3 = center - direction.Normalized() * distance
        Dim transformation(15) As Double
        transformation = rotation.ToArray()
        transformation(12) = eye.X
        transformation(13) = eye.Y
        transformation(14) = eye.Z
        If box.HasValue Then
            Engine3D.RenderSetup(index, transformation, box, diagonal)
        End If
    End Sub

    ''' <summary>
    ''' Sets up the view from above for all buckets.
    ''' </summary>
    Private Sub priv_ShowTopView()
        ' Each call reads the whole-model box again. With no buckets nothing is set up.
        For xx = 0 To m_list_buckets.GetBucketCount() - 1
            priv_SetupTopView(xx)
        Next
    End Sub

    ''' <summary>
    ''' Sets up the view from below for all buckets.
    ''' </summary>
    Private Sub priv_ShowBottomView()
        For xx = 0 To m_list_buckets.GetBucketCount() - 1
            priv_SetupBottomView(xx)
        Next
    End Sub

    ''' <summary>
    ''' Sets up the view from the left for all buckets.
    ''' </summary>
    Private Sub priv_ShowLeftView()
        For xx = 0 To m_list_buckets.GetBucketCount() - 1
            priv_SetupLeftView(xx)
        Next
    End Sub

    ''' <summary>
    ''' Sets up the view from the right for all buckets.
    ''' </summary>
    Private Sub priv_ShowRightView()
        For xx = 0 To m_list_buckets.GetBucketCount() - 1
            priv_SetupRightView(xx)
        Next
    End Sub

End Class
End Namespace
