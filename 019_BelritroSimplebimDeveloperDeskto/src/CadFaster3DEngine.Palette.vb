' I3DComponent members the 3D palette base, its buckets and the bucket manager call on their engine
' and that no CadFaster3DEngine piece implements, written from the interface and the engine's own
' fields. Where the WebStep control has the operation, it is used; what it has no call for
' (buckets, layer definitions, VTK files) is kept on the engine or answered from its state.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports WebStep

Partial Public Class CadFaster3DEngine

    ''' <summary>
    ''' Stored by SetDragging and not read anywhere in this part of the class.
    ''' </summary>
    Private _isDragging As Boolean
    ''' <summary>
    ''' Starts as True, so LoadVTBFiles reloads the model until a caller sets IsDataLoadingEnabled
    ''' to False.
    ''' </summary>
    Private _isDataLoadingEnabled As Boolean = True
    ''' <summary>
    ''' -1 means no object is hot-tracked. PointedSourceID reports this value, and ResetHighlight
    ''' puts it back to -1.
    ''' </summary>
    Private _hotTrackedId As Integer = -1
    Private _viewCenter As Vector3
    ''' <summary>
    ''' Keys combine viewport and plane id, for example viewport 2 and plane "A" give "2:A". The
    ''' same plane id can therefore be shown in one viewport and hidden in another. A repeated Add,
    ''' or a Remove of a key that is not there, leaves the set as it was.
    ''' </summary>
    Private _shownClippingPlaneFrames As New HashSet(Of String)
    ''' <summary>
    ''' Holds only the plane id. The viewport passed to SelectClippingPlane is not kept with it.
    ''' </summary>
    Private _selectedClippingPlane As String

#Region " Camera "

    ''' <summary>
    ''' The view keeps its rotation; the box centre is moved onto the view axis and the camera set
    ''' back from it by the model radius. The viewport keeps its zoom level.
    ''' </summary>
    Private Function FitModelViewToBounds(ByVal viewport As Integer, ByVal matrix As Matrix4, ByVal zoomLevel As Double, ByVal bounds As AxisAlignedBoundingBox, ByVal modelRadius As Double) As Matrix4
        ' Get returns the sixteen values of the model-view matrix. Elements 0, 4 and 8 (and 1, 5,
        ' 9 and 2, 6, 10) are read as the rows of the rotation, and elements 12 to 14 as the
        ' translation.
        Dim values As Double() = matrix.Get()
        Dim cx As Double = (bounds.XMin + bounds.XMax) / 2, cy As Double = (bounds.YMin + bounds.YMax) / 2, cz As Double = (bounds.ZMin + bounds.ZMax) / 2
        ' The translation is set to minus the rotated box centre, so the centre lands on the view
        ' axis at the origin. Example: with no rotation and a box from 0 to 10 on each axis, the
        ' centre is (5, 5, 5), so values 12 and 13 become -5 and -5.
        values(12) = -(values(0) * cx + values(4) * cy + values(8) * cz)
        values(13) = -(values(1) * cx + values(5) * cy + values(9) * cz)
        ' The extra minus modelRadius moves the centre that far along -Z, in front of the camera.
        ' Continuing the example with radius 8, value 14 becomes -5 - 8 = -13.
        values(14) = -(values(2) * cx + values(6) * cy + values(10) * cz) - modelRadius
        Return New Matrix4(values)
    End Function

    Public Function TrySetCamera(viewport As Integer, modelviewMatrix As Double(), fovHorizontal As Double, modelRadius As Double, rotationPoint As Vector3) As Boolean Implements I3DComponent.TrySetCamera
        ' An unknown viewport returns False before anything changes. The matrix is applied first,
        ' then the rotation point.
        If Not _viewPorts.ContainsKey(viewport) Then Return False
        SetModelViewMatrix(viewport, New Matrix4(modelviewMatrix))
        setRotationPoint(viewport, rotationPoint)
        Return True
    End Function

    Public Function TrySetCameraInFlyMode(viewport As Integer, modelviewMatrix As Double(), fovHorizontal As Double, modelRadius As Double, rotationPoint As Vector3) As Boolean Implements I3DComponent.TrySetCameraInFlyMode
        ' Fly mode takes the same path as the normal camera, so both modes return the same result
        ' for the same arguments.
        Return TrySetCamera(viewport, modelviewMatrix, fovHorizontal, modelRadius, rotationPoint)
    End Function

    Public Function TryZoomToAABB(viewport As Integer, AABB As AxisAlignedBoundingBox, modelAABB As AxisAlignedBoundingBox, modelRadius As Double) As Boolean Implements I3DComponent.TryZoomToAABB
        Dim matrix As Matrix4 = Nothing
        ' Works from the viewport's current matrix, so its rotation is kept. It returns False when
        ' no matrix can be read for that viewport.
        If Not TryGetModelViewMatrix(viewport, matrix) Then Return False
        Return TrySetViewZoomToAABB(viewport, matrix.Get(), AABB, modelRadius)
    End Function

    Public Function TrySetViewZoomToAABB(viewport As Integer, modelviewMatrix As Double(), AABB As AxisAlignedBoundingBox, modelRadius As Double) As Boolean Implements I3DComponent.TrySetViewZoomToAABB
        ' This check comes before _viewPorts(viewport) is indexed, so an unknown viewport returns
        ' False instead of throwing. The box is passed through TranslateBoundsByOffset for that
        ' viewport before it is fitted.
        If Not _viewPorts.ContainsKey(viewport) Then Return False
        SetModelViewMatrix(viewport, FitModelViewToBounds(viewport, New Matrix4(modelviewMatrix), _viewPorts(viewport).getViewZoomLevel(), TranslateBoundsByOffset(viewport, AABB), modelRadius))
        Return True
    End Function

    ''' <summary>
    ''' FOV is the viewport's zoom level and a the camera distance to the model (see the interface).
    ''' </summary>
    Public Function TryGetCamera(viewport As Integer, ByRef FOV As Double, ByRef a As Double, modelAABB As AxisAlignedBoundingBox, modelRadius As Double, ByRef modelviewMatrix As Double()) As Boolean Implements I3DComponent.TryGetCamera
        Dim matrix As Matrix4 = Nothing
        ' OrElse stops at the first failure, so the zoom level is not read when no matrix is
        ' found. In that case FOV, a and modelviewMatrix are left unset.
        If Not TryGetModelViewMatrix(viewport, matrix) OrElse Not TryGetZoomLevel(viewport, FOV) Then Return False
        ' The same _cameraDistance is returned for every viewport.
        a = _cameraDistance
        modelviewMatrix = matrix.Get()
        Return True
    End Function

    ''' <summary>
    ''' In fly mode FOV holds the side length of the model box and a is not used.
    ''' </summary>
    Public Function TryGetCameraInFlyMode(viewport As Integer, ByRef FOV As Double, ByRef a As Double, modelRadius As Double, ByRef modelviewMatrix As Double()) As Boolean Implements I3DComponent.TryGetCameraInFlyMode
        Dim matrix As Matrix4 = Nothing
        If Not TryGetModelViewMatrix(viewport, matrix) Then Return False
        ' Example: a model radius of 15 gives an FOV of 30.
        FOV = 2 * modelRadius
        a = 0
        modelviewMatrix = matrix.Get()
        Return True
    End Function

    Public Sub SetNextCameraInfo(viewport As Integer, modelviewMatrix As Double(), fovHorizontal As Double, boundingSphereRadius As Double, defaultCamera As Vector3) Implements I3DComponent.SetNextCameraInfo
        ' The Boolean result is dropped, so an unknown viewport is ignored without any error.
        TrySetCamera(viewport, modelviewMatrix, fovHorizontal, boundingSphereRadius, defaultCamera)
    End Sub

    Public Sub RenderSetup(viewport As Integer, transformation As Double(), box As AxisAlignedBoundingBox, diagonal As Double) Implements I3DComponent.RenderSetup
        ' Half the diagonal is used as the radius. Example: a diagonal of 20 sets the camera back
        ' 10 from the box centre.
        TrySetViewZoomToAABB(viewport, transformation, box, diagonal / 2)
    End Sub

    Public Sub SetViewCenter(X As Double, Y As Double, Z As Double) Implements I3DComponent.SetViewCenter
        ' The centre is stored on the engine before the rotation point is set through the overload
        ' that takes three coordinates and no viewport.
        _viewCenter = New Vector3(X, Y, Z)
        setRotationPoint(X, Y, Z)
    End Sub

    Public Sub ResetView(viewport As Integer) Implements I3DComponent.ResetView
        fitViewport(viewport)
    End Sub

    Public Sub Zoom(bucketId As Integer) Implements I3DComponent.Zoom
        fitViewport(bucketId)
    End Sub

    ''' <summary>Message &amp;H40B: the remembered window command is applied again.</summary>
    Friend Sub RaiseUserCommand()
        ' Runs the last remembered command again, so it depends on _lastCommand having been set by
        ' an earlier command.
        ApplyWindowCommand(_lastCommand)
    End Sub

    ''' <summary>After the middle (pan) button is released the navigation has stopped.</summary>
    Friend Sub AlignCurrentViewport()
        OnStoppedNavigating()
    End Sub

    Public Function GetParameter(index As Integer) As Object Implements I3DComponent.GetParameter
        ' Parameter 0 is the camera position: the rotation centre of the current viewport.
        If index <> 0 Then Return Nothing
        Dim point As Vector3 = Nothing
        ' The point is filled through the ByRef argument and then copied into a new three-element
        ' array of X, Y, Z.
        getRotationPoint(CurrentViewPort, point)
        Return New Double() {point.mX, point.mY, point.mZ}
    End Function

#End Region

#Region " Selection and highlight "

    Public Sub ClearSelection() Implements I3DComponent.ClearSelection
        ' With no selection stored, SelectedId and SelectedBucketId both return -1.
        _selectedIndices = Nothing
        InvalidateWindow()
    End Sub

    Public Sub SetObjectSelection(id As Integer) Implements I3DComponent.SetObjectSelection
        ' Replaces any earlier selection with this single id.
        _selectedIndices = New Integer() {id}
        InvalidateWindow()
    End Sub

    Public Sub selectActors(ids As ActorKeyValueCollection) Implements I3DComponent.selectActors
        ' The ids are copied into a new array. If an element is not a boxed Int32, Cast throws
        ' while the array is built.
        _selectedIndices = ids.Cast(Of Integer)().ToArray()
        InvalidateWindow()
    End Sub

    Public Sub ResetHighlight(bucketId As Integer) Implements I3DComponent.ResetHighlight
        ' The id is cleared before ResetHotTrack runs, so PointedSourceID already returns -1 at
        ' that point.
        _hotTrackedId = -1
        ResetHotTrack()
    End Sub

    Public Sub SetDragging(value As Boolean) Implements I3DComponent.SetDragging
        _isDragging = value
    End Sub

    ''' <summary>The first selected component, -1 for none.</summary>
    Public ReadOnly Property SelectedId As Integer Implements I3DComponent.ID
        Get
            ' Example: {7, 3} gives 7, and both Nothing and an empty array give -1.
            If _selectedIndices Is Nothing OrElse _selectedIndices.Length = 0 Then Return -1
            Return _selectedIndices(0)
        End Get
    End Property

    Public ReadOnly Property PointedSourceID As Integer Implements I3DComponent.PointedSourceID
        Get
            Return _hotTrackedId
        End Get
    End Property

    Public ReadOnly Property SelectedBucketId As Integer Implements I3DComponent.SelectedBucketId
        Get
            ' Matches SelectedId exactly, because a selected id is used as the bucket id.
            Return SelectedId
        End Get
    End Property

    Public ReadOnly Property getBucketIndex As Integer Implements I3DComponent.getBucketIndex
        Get
            ' Bucket index and layer definition are both answered with the current viewport index.
            Return CurrentViewPort
        End Get
    End Property

    Public ReadOnly Property CurrentLayerDef As Integer Implements I3DComponent.CurrentLayerDef
        Get
            Return CurrentViewPort
        End Get
    End Property

    Public WriteOnly Property IsDataLoadingEnabled As Boolean Implements I3DComponent.IsDataLoadingEnabled
        Set(value As Boolean)
            _isDataLoadingEnabled = value
        End Set
    End Property

    ''' <summary>The actors the control renders (hidden ones are switched off, not removed).</summary>
    Public Function GetNumberOfVisibleObjects() As Integer Implements I3DComponent.GetNumberOfVisibleObjects
        ' With no actor collection yet, the count is 0.
        If _actors Is Nothing Then Return 0
        Return _actors.Count
    End Function

#End Region

#Region " Clipping planes "

    Public Sub ShowClippingPlaneFrame(viewport As Integer, clippingPlaneID As String) Implements I3DComponent.ShowClippingPlaneFrame
        ' Each call invalidates the window, even when the key was already in the set.
        _shownClippingPlaneFrames.Add(viewport & ":" & clippingPlaneID)
        InvalidateWindow()
    End Sub

    Public Sub HideClippingPlaneFrame(viewport As Integer, clippingPlaneID As String) Implements I3DComponent.HideClippingPlaneFrame
        _shownClippingPlaneFrames.Remove(viewport & ":" & clippingPlaneID)
        InvalidateWindow()
    End Sub

    Public Sub SelectClippingPlane(viewport As Integer, clippingPlaneID As String) Implements I3DComponent.SelectClippingPlane
        _selectedClippingPlane = clippingPlaneID
        ' The id is stored first, so it is already in place when StartClippingPlaneEditing runs.
        StartClippingPlaneEditing()
    End Sub

    Public Sub SetupClippingPlanesForBucket(viewport As Integer) Implements I3DComponent.SetupClippingPlanesForBucket
        EnableClippingPlanes(viewport)
    End Sub

#End Region

#Region " Objects, buckets and views "

    Public Sub UpdateBucket(bucketId As Integer) Implements I3DComponent.UpdateBucket
        ' Bucket ids are used directly as viewport indices. Through refreshViewport nothing is
        ' drawn while loading, and an unknown index throws KeyNotFoundException.
        refreshViewport(bucketId)
    End Sub

    Public Sub RefreshBucket(bucketId As Integer) Implements I3DComponent.RefreshBucket
        refreshViewport(bucketId)
    End Sub

    Public Sub RefreshView(id As Integer) Implements I3DComponent.RefreshView
        refreshViewport(id)
    End Sub

    Public Sub clearViewPort(viewport As Integer) Implements I3DComponent.clearViewPort
        ' Clearing a viewport hides its content through hideAll; nothing is removed from the
        ' engine.
        hideAll(viewport)
    End Sub

    Public Sub InvalidateModel(layerId As Integer) Implements I3DComponent.InvalidateModel
        InvalidateAll()
    End Sub

    Public Sub SetBucketBoxSceneModificator(bucketId As Integer, value As String) Implements I3DComponent.SetBucketBoxSceneModificator
        refreshViewport(bucketId)
    End Sub

    Public Sub SetBucketLineSegmentsSceneModificator(value As Boolean) Implements I3DComponent.SetBucketLineSegmentsSceneModificator
        ShowEdges(value)
    End Sub

    Public Sub Set2DProjectionType(mode As ProjectionType) Implements I3DComponent.Set2DProjectionType
        setProjectionMode(mode)
    End Sub

    Public Sub SetViewerMode() Implements I3DComponent.SetViewerMode
        setMouseMode(MouseModeType.Viewer)
    End Sub

    Public Sub Initialize() Implements I3DComponent.Initialize
        reset()
    End Sub

    Public Sub MakeCurrent() Implements I3DComponent.MakeCurrent
        setActiveViewPort(CurrentViewPort)
    End Sub

    ''' <summary>The model reaches the control through the bridge; there are no VTK files to read.</summary>
    Public Sub LoadVTBFiles() Implements I3DComponent.LoadVTBFiles
        ' The model is reloaded with as many viewports as exist now. reloadModel does nothing once
        ' the engine is ready or unloaded, and it has no retry, so its exceptions reach the
        ' caller.
        If _isDataLoadingEnabled Then reloadModel(_viewPorts.Count)
    End Sub

    Public Sub AddObject(viewport As Integer, id As Integer) Implements I3DComponent.AddObject
        setVisibility(id, True)
    End Sub

    Public Sub showObject(id As Integer, viewport As Integer, visible As Boolean) Implements I3DComponent.showObject
        setVisibility(id, visible)
    End Sub

    Public Sub UnloadViewportActors(ids As ActorKeyValueCollection) Implements I3DComponent.UnloadViewportActors
        removeFromVisibility(ids)
    End Sub

    Public Sub ApplyPropertiesToRbc(visualStatus As ActorKeyValueCollection) Implements I3DComponent.ApplyPropertiesToRbc
        setVisibility(visualStatus)
    End Sub

    Public Sub setIsolationMode(ids As Core.DataCube.Query.Actor3DKeyCollection) Implements I3DComponent.setIsolationMode
        ' Isolation passes the given keys to setVisibility, while peeling passes the same kind of
        ' keys to removeFromVisibility.
        setVisibility(New ActorKeyValueCollection(ids))
    End Sub

    Public Sub setPeeling(ids As Core.DataCube.Query.Actor3DKeyCollection) Implements I3DComponent.setPeeling
        removeFromVisibility(New ActorKeyValueCollection(ids))
    End Sub

    Public Sub ApplyColor(id As Integer, materials As ActorMaterials) Implements I3DComponent.ApplyColor
        setMaterials(id, materials)
    End Sub

    Public Sub SetActorProperties(id As Integer, materials As ActorMaterials) Implements I3DComponent.SetActorProperties
        setMaterials(id, materials)
    End Sub

    Public Sub ResetColor(id As Integer, material As Double(), override As Boolean) Implements I3DComponent.ResetColor
        ' ResetColor and the three-argument SetActorDisplayMode with a material array both go
        ' through setMaterialOverride, so they act the same for the same arguments.
        setMaterialOverride(id, material, override)
    End Sub

    Public Sub SetActorDisplayMode(id As Integer, material As Double()) Implements I3DComponent.SetActorDisplayMode
        setMaterialToAllFeatures(id, material)
    End Sub

    Public Sub SetActorDisplayMode(id As Integer, material As Double(), override As Boolean) Implements I3DComponent.SetActorDisplayMode
        setMaterialOverride(id, material, override)
    End Sub

    Public Sub SetActorDisplayMode(id As Integer, transparency As Double, override As Boolean) Implements I3DComponent.SetActorDisplayMode
        setTransparency(id, transparency, override)
    End Sub

    Public Sub SetLocalTransformation(viewport As Integer, id As Integer) Implements I3DComponent.SetLocalTransformation
        resetTransformation(viewport, id)
    End Sub

    ''' <summary>True until the viewports have been placed on the model once.</summary>
    Public Function NeedsToBePositioned() As Boolean Implements I3DComponent.NeedsToBePositioned
        ' Depends entirely on _isCameraStored, so it stays True until that flag is set.
        Return Not _isCameraStored
    End Function

    Public Sub ResetWorldTransformation(value As Double) Implements I3DComponent.ResetWorldTransformation
        ' Every viewport gets a zero rendering offset, one at a time in the dictionary's key
        ' order.
        For Each viewport In _viewPorts.Keys
            SetRenderingOffset(viewport, New Vector3(0, 0, 0))
        Next
    End Sub

#End Region

End Class
