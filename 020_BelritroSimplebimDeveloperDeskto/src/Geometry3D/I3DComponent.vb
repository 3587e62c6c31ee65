Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace Geometry3D
    ''' <summary>
    ''' Specifies the common interface for all Renderer components for Simplebim Viewer.
    ''' </summary>
    <CLSCompliant(False)>
    Public Interface I3DComponent
        Inherits IDisposable
        ' <summary>
        ' Loads the model
        ' </summary>
        '  <returns>true/false</returns>
        Function loadModel(ByVal numberOfViewports As Integer) As Boolean
        ' <summary>
        ' Unloads the model from the renderer 
        ' </summary>
        '  <returns>true/false</returns>
        Function unloadModel() As Boolean
        ' <summary>
        ' Reloads the model
        ' </summary>
        '  <returns>true/false</returns>
        Function reloadModel(ByVal numberOfViewports As Integer) As Boolean
        ' <summary>
        ' Reset the camera and grid axis visibility
        ' </summary>
        '  <returns>true/false</returns>
        Function reset() As Boolean
        ' <summary>
        ' Set reference to the InfraPortal MDI parent form
        ' </summary>
        Sub setHost(ByRef hostPalette As palette3DBase)
        ' <summary>
        ' Get the window control of the renderer. It will be rendered into this panel
        ' </summary>
        Function getRendererWindowControl() As Control
        ' <summary>
        ' Get the window size of the renderer. 
        ' </summary>
        Function getWindowSize() As Size
        ' <summary>
        ' Returns all different models 3d ids which are renderded
        ' </summary>
        Function getRenderedActors() As HashSet(Of ActorBase)
        ' Cause the 3D Component to start showing tool tips on mouse hovering (e.g. show PMIs)
        Sub BeginShowToolTip()
        ' Cause the 3D Component to stop showing tool tips on mouse hovering (e.g. show PMIs)
        Sub EndShowToolTip()
        ' <summary>
        ' Enables the picking of points
        ' </summary>
        Sub beginPointPicking()
        ' <summary>
        ' Ends the picking of points
        ' </summary>
        ' <returns>Double array containig the coordinates of the picked 3D point</returns>
        Function endPointPicking() As Double()
        ' <summary>
        ' Locks the positions of all objects  
        ' </summary>
        Sub fitAll()
        ' <summary>
        ' Locks the positions of all objects in the specified viewport 
        ' </summary>
        Sub fitViewport(ByVal viewport As Integer)
        ' <summary>
        ' Refreshes the rendering 
        ' </summary>
        Sub refresh()
        ' <summary>
        ' Refreshes the rendering of the specified viewport, if the option 1 viewport is used, all viewports are refreshed
        ' </summary>
        Sub refreshViewport(ByVal viewport As Integer)
        ' <summary>
        ' Updates the internal state of all viewports after Commit was called 
        ' </summary>
        Sub InvalidateAll()
        ' <summary>
        ' Commits all buffered changes to the rendering window.
        ' </summary>
        Sub CommitAllChanges()
        ' <summary>
        ' Move frustum planes so that they enclose one additional outside radius
        ' </summary>
        Sub offsetFrustumPlanes(ByVal offset As Double)
        ' <summary>
        ' Sets the origin of the rotation in the specified Viewports
        ' </summary>
        Sub setRotationPoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        ' <summary>
        ' Sets the origin of the rotation in the specified Viewport
        ' </summary>
        Sub setRotationPoint(ByVal viewport As Integer, ByVal rotationPoint As Vector3)
        ' <summary>
        ' Gets the origin of the rotation in the specified Viewport
        ' </summary>
        Sub getRotationPoint(ByVal viewport As Integer, ByRef rotationPoint As Vector3)

        ' <summary>
        ' Sets the origin of the rotation in the specified Viewports to the origin of previous rotation
        ' </summary>
        Sub setPreviousRotationPoint()
        ' <summary>
        ' Turns the area selection mode on 
        ' </summary>
        Sub TurnAreaSelectionOn()
        ' <summary>
        ' Turns the area selection mode off 
        ' </summary>
        Sub TurnAreaSelectionOff()
        ' <summary>
        ' Shows coordinate point as x,y,z coordinate point 
        ' </summary>
        Sub ShowCoordinateSystemPoint(ByVal transformationMatrix As Matrix4, ByVal color As Global.System.Drawing.Color)
        ' <summary>
        ' Hides coordinate point
        ' </summary>
        Sub HideCoordinateSystemPoint()
        ' <summary>
        ' Shows point in the specified viewport 
        ' </summary>
        Sub ShowPivotPoint(ByVal transformationMatrix As Matrix4, ByVal color As Global.System.Drawing.Color)
        ' <summary>
        ' Hides point in the specified viewport
        ' </summary>
        Sub HidePivotPoint()
        ' <summary>
        ' Returns the transform camera when the camera is active
        ' </summary>
        Function getCurrentViewport() As Integer
        ' <summary>
        ' Returns the picked viewport when the mouse is moving
        ' </summary>
        Function getPickedViewport() As Integer

        ' <summary>
        ' Makes all objects invisible with the exception of spheres
        ' </summary>
        Sub hideAll(ByVal viewport As Integer)
        ' <summary>
        ' Creates a snapshot of the renderer
        ' </summary>
        Function takeSnapShot() As Global.System.Drawing.Bitmap
        ' <summary>
        ' resizes the renderer in the specified array
        ' </summary>
        Sub resize(ByVal parentWidth As Integer, ByVal parentHeight As Integer)
        ' <summary>
        ' returns the distance of the camera to the model
        ' </summary>
        Function GetCameraDistanceToModel() As Double
        ' <summary>
        ' Sets the camera view
        ' <summary>
        Function TrySetCamera(ByVal viewport As Integer, ByVal modelviewMatrix As Double(), ByVal fovHorizontal As Double, ByVal modelRadius As Double, ByVal rotationPoint As Vector3) As Boolean
        ' <summary>
        ' If three mouse mode
        ' <summary>
        Function TrySetCameraInFlyMode(ByVal viewport As Integer, ByVal modelviewMatrix As Double(), ByVal fovHorizontal As Double, ByVal modelRadius As Double, ByVal rotationPoint As Vector3) As Boolean
        ' <summary>
        ' Sets a camera zoom to the boundingbox 
        ' <summary>
        Function TryZoomToAABB(ByVal viewport As Integer, ByVal AABB As AxisAlignedBoundingBox, ByVal modelAABB As AxisAlignedBoundingBox, ByVal modelRadius As Double) As Boolean
        ' <summary>
        ' Zooms the view to a given AABB in a given viewport. 
        ' <summary>
        Function TrySetViewZoomToAABB(ByVal viewport As Integer, ByVal modelviewMatrix As Double(), ByVal AABB As AxisAlignedBoundingBox, ByVal modelRadius As Double) As Boolean
        ' <summary>
        ' Gets the camera properties of the corresponding viewport
        ' </summary>
        ' <param name="viewport">camera in this viewport is queried</param>
        ' <param name="FOV">angle of vision of the camera, a deg value for Perspective, a distance value in meter for Orthogonal and side length of model AABB in meter for Navigation Mode Fly </param>
        ' <param name="a">camera-focal point distance in meter for Perspective, camera-focal point distance for Orthogonal cameras, no use in Fly Navigation Mode</param>
        ' <param name="modelviewMatrix">return the camera orientation as a array</param>
        Function TryGetCamera(ByVal viewport As Integer, ByRef FOV As Double, ByRef a As Double, ByVal modelAABB As AxisAlignedBoundingBox, ByVal modelRadius As Double, ByRef modelviewMatrix As Double()) As Boolean
        ''' <summary>
        ''' Fly-mode counterpart of TryGetCamera. It takes no modelAABB. In Fly mode, per
        ''' TryGetCamera's notes, FOV holds the side length of the model AABB in meters and a is not
        ''' used. FOV, a and modelviewMatrix are returned by reference. Check the Boolean result
        ''' before reading them.
        ''' </summary>
        Function TryGetCameraInFlyMode(ByVal viewport As Integer, ByRef FOV As Double, ByRef a As Double, ByVal modelRadius As Double, ByRef modelviewMatrix As Double()) As Boolean
        ' <summary>
        ' Returns the modelViewMatrix of the renderer into the Matrix4 
        ' modelViewMatrix of this renderer.
        ' <summary>
        Function TryGetModelViewMatrix(ByVal viewport As Integer, ByRef matrix As Matrix4) As Boolean
        ' SetModelViewMatrix
        ' <summary>
        ' Sets the modelViewMatrix of the renderer to the Matrix4 
        ' modelViewMatrix of this renderer.
        ' </summary>
        Sub SetModelViewMatrix(ByVal viewport As Integer, ByVal matrix As Matrix4)
        ' <summary>
        ' Rotates the the view with degree (positve, counter clockwaise).
        ' <summary>
        Sub RotateView(ByVal viewport As Integer, ByVal degrees As Double)
        ' <summary>
        ' Rotates the the view with degree in with axis
        ' <summary>
        Sub RotateView(ByVal viewport As Integer, ByVal axis As Vector3, ByVal degrees As Double)
        ' <summary>
        ' Sets the distance between the camera position and focal point.
        ' <summary>
        Sub SetZoomLevel(ByVal viewport As Integer, ByVal zoomLevel As Double)
        ' <summary>
        ' Gets the distance between the camera position and focal point.
        ' <summary>
        Function TryGetZoomLevel(ByVal viewport As Integer, ByRef zoomLevel As Double) As Boolean
        ' <summary>
        ' get the amount of visibled particles, features and tesselations 
        ' <summary>
        Function GetNumberOfVisibleObjects() As Integer
        ' <summary>
        ' Sets the model offset
        ' <summary>
        Sub SetRenderingOffset(ByVal viewport As Integer, ByVal offset As Vector3)
        ' <summary>
        ' Sets the mouse mode (Simplebim, Viewer) in the renderer
        ' <summary>
        Sub setMouseMode(ByVal mode As MouseModeType)
        ' <summary>
        ' Sets the navigation mode (FixedUP, Free, Fly) in the renderer
        ' <summary>
        Sub setNavigationMode(ByVal mode As NavigationModeType, ByVal modelAABB As AxisAlignedBoundingBox, ByVal modelRadius As Double)
        ' <summary>
        ' Sets the projection mode (Orthogonal, Perspective) in the renderer
        ' <summary>
        Sub setProjectionMode(ByVal mode As ProjectionType)
        ' <summary>
        ' Sets the background color for this renderer
        ' </summary>
        Sub setBackGroundColor(ByVal color As Color)
        ' <summary>
        ' Sets the gradient background color for this renderer
        ' </summary>
        Sub setBackGroundGradient(ByVal topColor As Color, ByVal bottomColor As Color)
        ' <summary>
        ' Sets the renderer's active viewport where the camera operation and isolation can operate
        ' </summary>
        Sub setActiveViewPort(ByVal viewport As Integer)
        ' <summary>
        ' Sets the edges of objects visible or invisible
        ' </summary>
        Sub ShowEdges(ByVal value As Boolean)
        ' <summary>
        ' Sets the color of the specified objects
        ' </summary>
        Sub setColor(ByVal id As Integer, ByVal color As Color)
        ' <summary>
        ' Sets the transparency of the specified objects
        ' </summary>
        Sub setTransparency(ByVal id As Integer, ByVal transparency As Double, ByVal override As Boolean)
        ' <summary>
        ' Sets the material override of the specified objects
        ' </summary>
        Sub setMaterialOverride(ByVal id As Integer, ByVal material As Double(), ByVal override As Boolean)
        ' <summary>
        ' Sets material type for the specified objects 
        ' </summary>
        Sub setMaterials(ByVal id As Integer, ByVal materials As ActorMaterials)
        ' <summary>
        ' Sets material for all features  
        ' </summary>
        Sub setMaterialToAllFeatures(ByVal id As Integer, ByVal material As Double())
        ' <summary>
        ' Sets the visibility of one specific actor
        ' </summary>
        Sub setVisibility(ByVal id As Integer, ByVal visible As Boolean)
        ' <summary>
        ' Sets the visibility of a list of actors
        ' </summary>
        Sub setVisibility(ByVal ids As ActorKeyValueCollection)
        ' <summary>
        ' Adds a list of actors to the renderer visibility set
        ' </summary>
        Sub addToVisibility(ByVal ids As ActorKeyValueCollection)
        ' <summary>
        ' Removes a list of actors from the renderer visibility set
        ' </summary>
        Sub removeFromVisibility(ByVal ids As ActorKeyValueCollection)
        ' <summary>
        ' Sets the Translation of the specified objects (in current model coordinates)
        ' </summary>
        Sub setTransformation(ByVal viewport As Integer, ByVal id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        ' <summary>
        ' Sets the Translation of the specified objects (in model coordinates)
        ' </summary>
        Sub setRotation(ByVal viewport As Integer, ByVal id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal degree As Double)
        ' <summary>
        ' Sets the Azimuth and Altitude(Euler angle) of the specified objects 
        ' </summary>
        Sub setOrientation(ByVal viewport As Integer, ByVal id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        ' <summary>
        ' Sets the transformation of the specified objects to the specified Matrix4   (in current model coordinates)
        '</summary>
        Sub SetTransformationMatrix(ByVal viewport As Integer, ByVal id As Integer, ByVal matrix As Matrix4)
        ' <summary>
        ' Sets the transformation of the specified objects to the initial value
        ' </summary>
        Sub resetTransformation(ByVal viewport As Integer, ByVal id As Integer)
        ' <summary>
        ' Adds 3D elements to the renderings
        ' </summary>
        Sub addActors3D(ByVal ids As Dictionary(Of Geometry3DNodeKey, List(Of Actor3D)))

        ' <summary>
        ' Adds 2D elements to the renderings
        ' </summary>
        Sub addActors2D(ByVal ids As Dictionary(Of Geometry2DNodeKey, List(Of Actor2D)))
        ' <summary>
        ' Removes a list of actors from the renderer visibility set
        ' </summary>
        Sub removeActors(ByVal ids As List(Of ActorBase))
        ' <summary>
        ' Returns the Translation of the specified objects (in current model coordinates)
        ' </summary>
        Function getTransformation(ByVal viewport As Integer, ByVal id As Integer) As Double()
        ' <summary>
        '  Returns the Azimuth and Altitude of the specified objects
        ' </summary>
        Function getOrientation(ByVal viewport As Integer, ByVal id As Integer) As Double()
        ' <summary>
        ' change view port configuration when toggle 1 or 4 viewports 
        ' </summary>
        Sub ChangeViewportConfiguration(ByVal numberOfViewports As Integer)
        ' <summary>
        ' Initialization is ready for update
        ' </summary>
        Sub InitializationReady()
        ' <summary>
        ' RaisePaintevent when File > background gradient background > Repaint OK is clicked in profiligMDI form.
        ' </summary>
        Sub RaisePaintEvent()


#Region "ClippingPlanes"
        ' <summary>
        ' Enables the Clippingplane visualisation for the indexed viewport
        ' </summary>
        Sub EnableClippingPlanes(ByVal viewport As Integer)
        ' <summary>
        ' Disables the Clippingplane visualisation for the indexed viewport
        ' </summary>
        Sub DisableClippingPlanes(ByVal viewport As Integer)
        ' <summary>
        ' Add a Clippingplane
        ' </summary>
        Function AddClippingPlane(ByVal viewport As Integer, ByVal clippingPlaneID As String, ByVal clippingPlaneNormal As Vector3, ByVal clippingPlanePoint As Vector3) As Boolean
        ' <summary>
        ' Remove a Clippingplane
        ' </summary>
        Function RemoveClippingPlane(ByVal viewport As Integer, ByVal clippingPlaneID As String) As Boolean
        ' <summary>
        ' shows a rectangle at the clipping plane position
        ' </summary>
        Sub ShowClippingPlaneFrame(ByVal viewport As Integer, ByVal clippingPlaneID As String)
        ' <summary>
        ' hides the rectangle at the clipping plane position
        ' </summary>
        Sub HideClippingPlaneFrame(ByVal viewport As Integer, ByVal clippingPlaneID As String)
        ' <summary>
        ' sets the passed clipping plane to be the only active clipping plane and moves it in edit mode
        ' </summary>
        Sub SelectClippingPlane(ByVal viewport As Integer, ByVal clippingPlaneID As String)
        ' <summary>
        ' Start picking the new ClippingPlane
        ' </summary>
        Sub StartAddClippingPlaneByPicking()
        ' <summary>
        ' returns the new ClippingPlane position
        ' </summary>
        Function EndAddClippingPlaneByPicking() As Double()
        ' <summary>
        ' Start to drag the ClippingPlane for Movement
        ' </summary>
        Sub StartClippingPlaneEditing()
        ' <summary>
        ' End to drag the ClippingPlane for Movement
        ' </summary>
        Sub EndClippingPlaneEditing()
        ' <summary>
        ' Returns the Clippingplane Parameter (normal, distance[m])
        ' </summary>
        Function TryGetClippingPlaneParameters(ByVal viewport As Integer, ByVal clippingPlaneID As String, ByRef params As Double()) As Boolean
#End Region

#Region "Measurements"
        ' <summary>
        ' Turns the measurement mode on/off
        ' </summary>
        Sub Measure(ByVal value As Boolean)
        ' <summary>
        ' Removes a measurement from the viewports (if not removed before)
        ' </summary>
        Sub RemoveMeasurement(ByVal viewport As Integer, ByVal id As String)
        ' <summary>
        ' Adds a measurement in the viewport
        ' </summary>
        Function AddMeasurement(ByVal viewport As Integer, ByVal id As String, ByVal startPoint As Vector3, ByVal endPoint As Vector3) As Boolean
        ' <summary>
        ' Shows a measurement 
        ' </summary>
        Sub ShowMeasurement(ByVal viewport As Integer, ByVal id As String)
        ' <summary>
        ' Hides a measurement 
        ' </summary>
        Sub HideMeasurement(ByVal viewport As Integer, ByVal id As String)

#End Region
        ' <summary>
        ' Creates a Grid
        ' </summary>
        Sub CreateGrid(ByVal actor2D As Actor2D, ByVal appearance2D As Appearance2D)
        ' <summary>
        ' Creates a new Geometry2D object
        ' </summary>
        Sub CreateGeometry2D(ByVal actor2D As Actor2D, ByVal appearance2D As Appearance2D)
        ' <summary>
        ' Gets data as double values from a renderer property
        ' </summary>
        Function GetDoublePropertyData(ByVal propertyKey As ULong) As Double()
        ' <summary>
        ' Gets data as integer values from a renderer property
        ' </summary>
        Function GetIntegerPropertyData(ByVal propertyKey As ULong) As Integer()
        ' <summary>
        ' Sets the optimization factor of the renderer
        ' </summary>
        Sub SetOptimizationFactor(ByVal factor As Single)
        ''' <summary>
        ''' The pause state is passed as a single Boolean, unlike the paired Begin and End calls
        ''' used for tool tips and point picking.
        ''' </summary>
        Sub PauseRendering(ByVal value As Boolean)

        ' <summary>
        ' RaiseEvent when model is ready to be rendered
        ' </summary>
        Event modelIsReady()
        ' <summary>
        ' RaiseEvent when window is ready to be rendered
        ' </summary>
        Event windowIsReady()
        ' <summary>
        ' RaiseEvent when model initialization is ready 
        ' </summary>
        Event readyForUse()

        ' <summary>
        ' RaiseEvent when left mouse button down
        ' </summary>
        Event leftMouseButtonDown()
        ' <summary>
        ' RaiseEvent when left mouse button down after other operation not related to selection start by leftMouseButtonDown
        ' </summary>
        Event leftMouseButtonDownAfter()
        ' <summary>
        ' RaiseEvent when left mouse button up
        ' </summary>
        Event leftMouseButtonUp()
        ' <summary>
        ' RaiseEvent when right mouse button is down
        ' </summary>
        Event rightMouseButtonDown()
        ' <summary>
        ' RaiseEvent when mouse is moving before no action
        ' </summary>
        Event mouseMoveBefore()
        ' <summary>
        ' RaiseEvent when mouse is moving action needed
        ' </summary>
        Event mouseMove()
        ' <summary>
        ' if Model select Simplebim : RaiseEvent when middle mouse button is down
        'if Mode select  Viewer: open tab Pamameter
        ' </summary>
        Event middleMouseButtonDown()
        ' <summary>
        ' RaiseEvent when  middle mouse button is up
        ' </summary>
        Event middleMouseButtonUp()
        ' <summary>
        ' RaiseEvent when  objects are hotTracked
        ' </summary>
        Event hotTrack(ByVal sourceID As Integer)
        ' <summary>
        ' RaiseEvent when  objects are selected
        ' </summary>
        Event areaSelection(ByVal ids As Integer())

        ' <summary>
        ' RaiseEvent when  a key is pressed on the keyboard
        ' </summary>
        Event keyDown(ByVal keyCode As Integer)
        ' <summary>
        ' RaiseEvent when  a key is released on the keyboard
        ' </summary>
        Event keyUp(ByVal keyCode As Integer)
        'RaiseEvent when the right mousebutton gets released
        Event rightMouseButtonUp()
        ' <summary>
        ' RaiseEvent when dragAndDropEnter 
        ' </summary>
        Event dragAndDropEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        ' <summary>
        ' RaiseEvent when dragAndDroped
        ' </summary>
        Event dragAndDrop(ByVal sender As System.Object, ByVal e As DragEventArgs)
        ' <summary>
        ' RaiseEvent when dragAndDropleave 
        ' </summary>
        Event dragAndDropLeave()
        ' <summary>
        ' RaiseEvent when 3Dpalette enter renderer window on user interface
        ' </summary>
        Event enterWindow()
        ' <summary>
        ' RaiseEvent when 3Dpalette leaves renderer window on user interface
        ' </summary>
        Event leaveWindow()
        ' <summary>
        ' RaiseEvent when 3D navigating (rotate, pan, zoom) 
        ' </summary>
        Event navigating()
        ' <summary>
        ' RaiseEvent when 3D is not navigating (rotate, pan, zoom) 
        ' </summary>
        Event stoppedNavigating()
        ' <summary>
        ' RaiseEvent when viewport configuration is changed
        ' </summary>
        Event viewportChanged()
        ' <summary>
        ' RaiseEvent when viewport is created
        ' </summary>
        Event viewportCreated()
        'RaiseEvent when a doubleClick occours
        Event doubleClick(ByVal viewport As Integer)
        'RaiseEvent when painting has to be done
        Event paint()
        'RaiseEvent when a point was picked
        Event pointPicked(ByVal point As Double())
        ' RaiseEvent when a measurement is picked
        Event measurement(ByVal measure As Double())
        'RaiseEvent when the mouse wheel was moved
        Event mouseWheel()

        'RaiseEvent when a measurement is added
        Event measurementAdded(ByVal id As String)

        ' <summary>
        ' Members the 3D palette base, its buckets and the bucket manager call on their engine
        ' (written from those calls).
        ' </summary>
        ' Selection and highlighting of objects and buckets
        Sub ClearSelection()
        Sub SetObjectSelection(ByVal id As Integer)
        Sub selectActors(ByVal ids As ActorKeyValueCollection)
        Sub ResetHighlight(ByVal bucketId As Integer)
        Sub SetDragging(ByVal value As Boolean)
        ReadOnly Property ID As Integer
        ReadOnly Property PointedSourceID As Integer
        ReadOnly Property SelectedBucketId As Integer
        ReadOnly Property getBucketIndex As Integer
        ReadOnly Property CurrentLayerDef As Integer
        WriteOnly Property IsDataLoadingEnabled As Boolean
        ' Buckets, views and their set-up
        Sub UpdateBucket(ByVal bucketId As Integer)
        Sub RefreshBucket(ByVal bucketId As Integer)
        Sub RefreshView(ByVal id As Integer)
        Sub Zoom(ByVal bucketId As Integer)
        Sub ResetView(ByVal viewport As Integer)
        Sub clearViewPort(ByVal viewport As Integer)
        Sub InvalidateModel(ByVal layerId As Integer)
        Sub SetViewCenter(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Sub RenderSetup(ByVal viewport As Integer, ByVal transformation As Double(), ByVal box As AxisAlignedBoundingBox, ByVal diagonal As Double)
        Sub SetNextCameraInfo(ByVal viewport As Integer, ByVal modelviewMatrix As Double(), ByVal fovHorizontal As Double, ByVal boundingSphereRadius As Double, ByVal defaultCamera As Vector3)
        Sub SetupClippingPlanesForBucket(ByVal viewport As Integer)
        Sub SetBucketBoxSceneModificator(ByVal bucketId As Integer, ByVal value As String)
        Sub SetBucketLineSegmentsSceneModificator(ByVal value As Boolean)
        Sub Set2DProjectionType(ByVal mode As ProjectionType)
        Sub SetViewerMode()
        Sub Initialize()
        Sub MakeCurrent()
        Sub LoadVTBFiles()
        Function GetParameter(ByVal index As Integer) As Object
        ' Objects, their display and transformation
        Sub AddObject(ByVal viewport As Integer, ByVal id As Integer)
        Sub showObject(ByVal id As Integer, ByVal viewport As Integer, ByVal visible As Boolean)
        Sub UnloadViewportActors(ByVal ids As ActorKeyValueCollection)
        Sub ApplyPropertiesToRbc(ByVal visualStatus As ActorKeyValueCollection)
        Sub ApplyColor(ByVal id As Integer, ByVal materials As ActorMaterials)
        Sub ResetColor(ByVal id As Integer, ByVal material As Double(), ByVal override As Boolean)
        Sub SetActorProperties(ByVal id As Integer, ByVal materials As ActorMaterials)
        Sub SetActorDisplayMode(ByVal id As Integer, ByVal material As Double())
        Sub SetActorDisplayMode(ByVal id As Integer, ByVal material As Double(), ByVal override As Boolean)
        Sub SetActorDisplayMode(ByVal id As Integer, ByVal transparency As Double, ByVal override As Boolean)
        Sub setIsolationMode(ByVal ids As Core.DataCube.Query.Actor3DKeyCollection)
        Sub setPeeling(ByVal ids As Core.DataCube.Query.Actor3DKeyCollection)
        Sub SetLocalTransformation(ByVal viewport As Integer, ByVal id As Integer)
        Function NeedsToBePositioned() As Boolean
        Sub ResetWorldTransformation(ByVal value As Double)

    End Interface
End Namespace
