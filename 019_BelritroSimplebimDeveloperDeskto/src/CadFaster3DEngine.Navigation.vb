' Implements camera navigation, rotation points, placement, color and transparency for the 3D
' engine on a per-viewport basis. World coordinates coming in are shifted into engine coordinates
' by subtracting that viewport's entry in _modelOffsets, and getRotationPoint adds the offset back
' when reading. Most per-object calls resolve an id first to a 3D component, which is released
' after use, and otherwise to a grid plus a set of grid line names that all receive the same
' matrix or material. _isCustomCamera is set by setNavigationMode (True for Walk, False for
' Orbit), and the rotation-point setters that check it do nothing while it is True.
Imports System.Windows.Forms
Imports System.Drawing
Imports WebStep
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Partial Public Class CadFaster3DEngine
  Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent
  Implements ICF_NotificationEvent
  Implements ICF_Notification
  ''' <summary>
  ''' Per-viewport translation, indexed by the viewport number, that is subtracted from world
  ''' coordinates before they reach the engine. For example, with an offset of (100, 0, 0), world X
  ''' = 105 becomes engine X = 5.
  ''' </summary>
  Private _modelOffsets As Vector3()


  ''' <summary>
  ''' Snapshots every viewport's camera, switches projection and mouse handling, then reapplies the
  ''' snapshots. In orbit state (_isCustomCamera False), the snapshot is first recentred on the
  ''' stored viewport point and fitted to the model bounds. In walk state it is taken raw. Modes
  ''' other than Orbit and Walk only toggle paint suppression and discard the snapshots.
  ''' </summary>
  Public Sub setNavigationMode(mode As Belritro.Simplebim.Developer.Desktop.Geometry3D.NavigationModeType, modelAABB As AxisAlignedBoundingBox, modelRadius As Double) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setNavigationMode
    Dim savedMatrices As Dictionary(Of Integer, Double())
    Dim viewportKey As Integer
    Dim modelViewMatrix As Double()
    Dim centeredMatrix As Matrix4
    Dim viewportPoints As Double()
    Dim savedKey As Integer
    Dim savedMatrix As Double()
    Dim currentMatrix As Double()
    Dim rotationCenter As Double()
    Dim viewportBounds As AxisAlignedBoundingBox
    Dim restoredMatrix As Matrix4
    Dim restoreKey As Integer
    Dim index As Integer


    'Saving matrix before switching
    savedMatrices = New Dictionary(Of Integer, Double())
    ' Snapshots are keyed by a running index counted from zero. Both branches below use that index
    ' to look up _viewPorts.
    index = 0
    For Each viewportKey In Me._viewPorts.Keys
      ' This buffer holds a full 4x4 matrix of 16 doubles.
      modelViewMatrix = New Double(15) {}
      Me._viewPorts(viewportKey).getModelViewMatrix(modelViewMatrix)

      ' Fitting only happens when leaving orbit navigation. A walk-mode camera is kept exactly as
      ' it is.
      If (Not Me._isCustomCamera) Then
        ' Calculate view zoom level
        Dim zoomLevel As Double = Me._viewPorts(viewportKey).getViewZoomLevel()

        'Calculate bounding box
        Dim bounds As AxisAlignedBoundingBox = TranslateBoundsByOffset(viewportKey, modelAABB)

        ' center the model view
        centeredMatrix = New Matrix4(modelViewMatrix)

        viewportPoints = GetViewportPoints(viewportKey)
        ' Moves the stored viewport point to the origin before fitting. The Orbit branch later
        ' translates by the box centre instead.
        centeredMatrix.Translate(-viewportPoints(0), -viewportPoints(1), -viewportPoints(2))

        modelViewMatrix = FitModelViewToBounds(viewportKey, centeredMatrix, zoomLevel, bounds, modelRadius).Get()
      End If

      savedMatrices.Add(index, modelViewMatrix)
      index += 1
    Next
    ' Painting stays off while matrices are rewritten, so the intermediate cameras are never
    ' drawn.
    CType(_wepstepControl, BelritroWepStep).SetPaintSuppressed(True)

    If mode = Belritro.Simplebim.Developer.Desktop.Geometry3D.NavigationModeType.Orbit Then
      SetProjectionType(_wepstepWindow, WSProjectionType.WS_PERSPECTIVE)
      ApplyMouseMode()

      For Each savedKey In savedMatrices.Keys
        savedMatrix = savedMatrices(savedKey)
        currentMatrix = New Double(15) {}
        rotationCenter = New Double(2) {}
        viewportBounds = TranslateBoundsByOffset(savedKey, modelAABB)

        ' The rotation centre is the midpoint of the offset-adjusted box on each axis. For
        ' example, XMin = 0 and XMax = 10 gives 5.
        rotationCenter(0) = viewportBounds.XMin + (viewportBounds.XMax - viewportBounds.XMin) / 2
        rotationCenter(1) = viewportBounds.YMin + (viewportBounds.YMax - viewportBounds.YMin) / 2
        rotationCenter(2) = viewportBounds.ZMin + (viewportBounds.ZMax - viewportBounds.ZMin) / 2
        Me._viewPorts(savedKey).setRotationCenterPoint(rotationCenter(0), rotationCenter(1), rotationCenter(2))

        Me._viewPorts(savedKey).getModelViewMatrix(currentMatrix)
        ' Element 14 is the Z translation of the 16-element matrix. Taking it from the engine's
        ' current matrix keeps the current depth while the rest comes from the snapshot.
        savedMatrix(14) = currentMatrix(14)
        restoredMatrix = New Matrix4(savedMatrix)
        ' Shifts the centred snapshot so that the box centre, rather than the origin, sits where
        ' the stored viewport point was.
        restoredMatrix.Translate(rotationCenter(0), rotationCenter(1), rotationCenter(2))
        Me._viewPorts(savedKey).setModelViewMatrix(restoredMatrix.Get())
      Next

      _isCustomCamera = False
    Else
      If mode = Belritro.Simplebim.Developer.Desktop.Geometry3D.NavigationModeType.Walk Then
        SetProjectionType(_wepstepWindow, CType(2, WSProjectionType))
        _wepstepWindow.setActiveMouseButtonLogic(_mouseButtonLogic)

        'Restoring matrix after switching
        For Each restoreKey In savedMatrices.Keys
          ' In Walk, each viewport gets its snapshot back unchanged (fitted or raw, as captured
          ' above).
          Me._viewPorts(restoreKey).setModelViewMatrix(savedMatrices(restoreKey))
        Next

        _isCustomCamera = True
      End If

    End If

    CType(_wepstepControl, BelritroWepStep).SetPaintSuppressed(False)

  End Sub

  ''' <summary>
  ''' Writes the projection field directly and refreshes. A value other than Orthogonal or
  ''' Perspective leaves the projection unchanged but still triggers the refresh.
  ''' </summary>
  Public Sub setProjectionMode(mode As Belritro.Simplebim.Developer.Desktop.Geometry3D.ProjectionType) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setProjectionMode
    If mode = Belritro.Simplebim.Developer.Desktop.Geometry3D.ProjectionType.Orthogonal Then
      Me._wepstepWindow.mProjectionType = WebStep.WSProjectionType.WS_OTHO
    ElseIf mode = Belritro.Simplebim.Developer.Desktop.Geometry3D.ProjectionType.Perspective Then
      Me._wepstepWindow.mProjectionType = WebStep.WSProjectionType.WS_PERSPECTIVE
    End If

    Me.refresh()

  End Sub

  ''' <summary>
  ''' Rotates an object by degree about the axis (X, Y, Z). The same X, Y, Z minus the viewport
  ''' offset also becomes the object's translation.
  ''' </summary>
  Public Sub setRotation(viewport As Integer, id As Integer, X As Double, Y As Double, Z As Double, degree As Double) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setRotation
    Dim _3DComponent As ICF_3dComponent
    Dim componentNames As HashSet(Of String)
    Dim grid As ICF_Grid
    Dim dummy As Single()
    Dim identityMatrix As Matrix4
    Dim RotatedMatrix As Matrix4
    Dim componentName As String


    _3DComponent = Nothing
    componentNames = Nothing
    grid = Nothing

    If TryGetComponent(id, _3DComponent) Then
      RotateComponent(_3DComponent, viewport, X, Y, Z, degree)
      ReleaseComponent(_3DComponent)
    Else
      ' Grid ids get the rotation applied to every named grid line. The three-element dummy array
      ' is passed for both remaining arguments.
      If TryGetViewportComponentNames(id, grid, componentNames) Then

        dummy = New Single(2) {}
        identityMatrix = New Matrix4()

        ' Starting from identity means grid lines receive only this rotation plus the translation
        ' written below. Any earlier grid line transform is replaced.
        RotatedMatrix = CreateRotationMatrix(identityMatrix.Get(), X, Y, Z, degree)
        RotatedMatrix.Get()(12) = X - _modelOffsets(viewport).mX
        RotatedMatrix.Get()(13) = Y - _modelOffsets(viewport).mY
        RotatedMatrix.Get()(14) = Z - GetVectorZ(_modelOffsets(viewport))

        For Each componentName In componentNames
          grid.setGridLineTransformation(componentName, RotatedMatrix.Get(), dummy, dummy)
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Keeps the component's current rotation and scale and overwrites translation slots 12 to 14
  ''' with the axis point minus the viewport offset. It then applies the axis rotation on top.
  ''' </summary>
  Private Sub RotateComponent(_3DComponent As ICF_3dComponent, viewport As Integer, axisX As Double, axisY As Double, axisZ As Double, angle As Double)
    Dim componentMatrix As Double()

    componentMatrix = New Double(15) {}

    _3DComponent.getTransformation(componentMatrix)


    componentMatrix(12) = axisX - Me._modelOffsets(viewport).mX
    componentMatrix(13) = axisY - Me._modelOffsets(viewport).mY
    componentMatrix(14) = axisZ - Me._modelOffsets(viewport).mZ

    _3DComponent.setTransformation(CreateRotationMatrix(componentMatrix, axisX, axisY, axisZ, angle).Get())
  End Sub


  ''' <summary>
  ''' Turns an axis-angle rotation into Euler angles and replays them on a copy of componentMatrix.
  ''' Translation slots set by the caller are carried into the result.
  ''' </summary>
  Private Function CreateRotationMatrix(componentMatrix As Double(), axisX As Double, axisY As Double, axisZ As Double, angle As Double) As Matrix4
    Dim angleX As Double
    Dim angleY As Double
    Dim angleZ As Double
    Dim resultMatrix As Matrix4
    Dim sourceMatrix As Matrix4

    Dim RotationMatrix As Matrix4

    sourceMatrix = New Matrix4(componentMatrix)
    RotationMatrix = New Matrix4()
    resultMatrix = New Matrix4(sourceMatrix.Get())
    RotationMatrix.Rotate(angle, New Vector3(axisX, axisY, axisZ), False)
    RotationMatrix.GetEulerAngles(angleX, angleY, angleZ)

    ' The axes are elements 0/4/8, 1/5/9 and 2/6/10 read after each preceding Rotate. Each step
    ' therefore turns about an axis of the frame already rotated by the previous step.
    resultMatrix.Rotate(angleX, resultMatrix.Get()(0), GetMatrixValues(resultMatrix)(4), resultMatrix.Get()(8), True)
    resultMatrix.Rotate(angleY, resultMatrix.Get()(1), resultMatrix.Get()(5), resultMatrix.Get()(9), True)
    resultMatrix.Rotate(angleZ, GetMatrixValues(resultMatrix)(2), resultMatrix.Get()(6), GetMatrixValues(resultMatrix)(10), True)

    Return resultMatrix
  End Function


  ''' <summary>
  ''' Sets the rotation centre of the active viewport from world coordinates and records the
  ''' engine-space point through StoreViewportPoint.
  ''' </summary>
  Public Sub setRotationPoint(X As Double, Y As Double, Z As Double) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setRotationPoint

    Dim activeWindow As ICF_ViewPort
    Dim rotationPointX As Double
    Dim rotationPointY As Double

    Dim rotationPointZ As Double

    Dim currentViewPort As Integer = 0

    'Do not set the rotation point if we are in Walk mode,
    'it can cause problems
    If (Not Me._isCustomCamera) Then
      currentViewPort = Me.getCurrentViewport()
      ' Converts to engine space. For example, X = 105 with offset mX = 100 gives 5.
      rotationPointX = X - Me._modelOffsets(currentViewPort).mX
      rotationPointY = Y - Me._modelOffsets(currentViewPort).mY
      rotationPointZ = Z - Me._modelOffsets(currentViewPort).mZ

      activeWindow = GetActiveViewport(Me._wepstepWindow)

      activeWindow.setRotationCenterPoint(rotationPointX, rotationPointY, rotationPointZ)
      Me.StoreViewportPoint(rotationPointX, rotationPointY, rotationPointZ)
    End If
  End Sub

  ''' <summary>
  ''' Activates the viewport by its number as a string, then applies the offset-adjusted centre to
  ''' it. Unlike the overload above, there is no walk-mode check.
  ''' </summary>
  Public Sub setRotationPoint(viewport As Integer, rotationPoint As Vector3) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setRotationPoint
    Dim activeViewPort As ICF_ViewPort
    Dim rotationPointX As Double
    Dim rotationPointY As Double
    Dim rotationPointZ As Double

    SetActiveViewport(Me._wepstepWindow, viewport.ToString())
    activeViewPort = Me._viewPorts(viewport)

    rotationPointX = rotationPoint.mX - Me._modelOffsets(viewport).mX
    rotationPointY = rotationPoint.mY - GetVectorY(Me._modelOffsets(viewport))
    rotationPointZ = rotationPoint.mZ - Me._modelOffsets(viewport).mZ
    activeViewPort.setRotationCenterPoint(rotationPointX, rotationPointY, rotationPointZ)
    Me.StoreViewportPoint(rotationPointX, rotationPointY, rotationPointZ)
  End Sub

  Public Sub getRotationPoint(viewport As Integer, ByRef rotationPoint As Vector3) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.getRotationPoint
    ' Inverse of the setters: adds the offset back to the stored engine-space point. For example,
    ' a stored 5 with mX = 100 returns 105.
    rotationPoint = New Vector3(_rotationCenterPoints(viewport)(0) + Me._modelOffsets(viewport).mX, _rotationCenterPoints(viewport)(1) + Me._modelOffsets(viewport).mY, _rotationCenterPoints(viewport)(2) + Me._modelOffsets(viewport).mZ)
  End Sub

  ''' <summary>
  ''' Reapplies the stored centre for the current viewport. No offset is subtracted because the
  ''' stored values are already in engine space. Nothing happens in Walk mode.
  ''' </summary>
  Public Sub setPreviousRotationPoint() Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setPreviousRotationPoint
    Dim activeWindow As ICF_ViewPort
    Dim currentViewPort As Integer

    If Not Me._isCustomCamera Then
      activeWindow = Me._wepstepWindow.getActiveViewport()
      currentViewPort = Me.getCurrentViewport()

      activeWindow.setRotationCenterPoint(Me._rotationCenterPoints(currentViewPort)(0), Me._rotationCenterPoints(currentViewPort)(1), Me._rotationCenterPoints(currentViewPort)(2))
    End If
  End Sub

  ''' <summary>
  ''' Moves an object to the world point (X, Y, Z). If _actorOffsets has an entry for id, it is
  ''' added after the viewport offset is removed; translationPoint stays Nothing otherwise.
  ''' </summary>
  Public Sub setTransformation(viewport As Integer, id As Integer, X As Double, Y As Double, Z As Double) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setTransformation
    Dim translationPoint As Vector3
    Dim _3DComponent As ICF_3dComponent
    Dim componentNames As HashSet(Of String)
    Dim grid As ICF_Grid
    Dim currentTransformationMatrix As Double()
    Dim dummy As Single()
    Dim tmpMatrix As Matrix4
    Dim gridMatrix As Matrix4
    Dim componentName As String

    translationPoint = Nothing

    Me._actorOffsets.TryGetValue(id, translationPoint)

    _3DComponent = Nothing
    componentNames = Nothing
    grid = Nothing

    ' Components keep their existing rotation and scale. Only translation slots 12 to 14 change,
    ' for example X = 110, mX = 100 and actor mX = 2 gives 12.
    If TryGetComponent(id, _3DComponent) Then
      ' save rotation and scale
      currentTransformationMatrix = New Double(15) {}
      _3DComponent.getTransformation(currentTransformationMatrix)
      tmpMatrix = New Matrix4(currentTransformationMatrix)
      If Not translationPoint Is Nothing Then
        GetMatrixValues(tmpMatrix)(12) = X - Me._modelOffsets(viewport).mX + translationPoint.mX
        tmpMatrix.Get()(13) = Y - Me._modelOffsets(viewport).mY + translationPoint.mY
        tmpMatrix.Get()(14) = Z - Me._modelOffsets(viewport).mZ + translationPoint.mZ
        ' The path with an actor offset goes through SetComponentTransformation, while the path
        ' without one calls the component directly.
        SetComponentTransformation(_3DComponent, tmpMatrix.Get())
      Else
        tmpMatrix.Get()(12) = X - Me._modelOffsets(viewport).mX
        tmpMatrix.Get()(13) = Y - Me._modelOffsets(viewport).mY
        tmpMatrix.Get()(14) = Z - Me._modelOffsets(viewport).mZ
        _3DComponent.setTransformation(GetMatrixValues(tmpMatrix))
      End If
      ReleaseComponent(_3DComponent)
      Return
    Else
      If TryGetViewportComponentNames(id, grid, componentNames) Then
        dummy = New Single(2) {}

        ' Grid lines get a fresh identity matrix, so they end up with a pure translation and lose
        ' any earlier rotation from setRotation.
        gridMatrix = New Matrix4()
        If Not translationPoint Is Nothing Then
          gridMatrix.Get()(12) = X - Me._modelOffsets(viewport).mX + translationPoint.mX
          GetMatrixValues(gridMatrix)(13) = Y - Me._modelOffsets(viewport).mY + GetVectorY(translationPoint)
          gridMatrix.Get()(14) = Z - Me._modelOffsets(viewport).mZ + translationPoint.mZ
        Else
          gridMatrix.Get()(12) = X - Me._modelOffsets(viewport).mX
          gridMatrix.Get()(13) = Y - Me._modelOffsets(viewport).mY
          gridMatrix.Get()(14) = Z - Me._modelOffsets(viewport).mZ
        End If

        For Each componentName In componentNames
          SetGridLineTransformation(grid, componentName, gridMatrix.Get(), dummy, dummy)
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Recolors a component through ApplyColor, or gives every line of a grid the same material built
  ''' from the color.
  ''' </summary>
  Public Sub setColor(id As Integer, color As System.Drawing.Color) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setColor
    Dim _3DComponent As ICF_3dComponent
    Dim componentNames As HashSet(Of String)
    Dim grid As ICF_Grid
    Dim myMaterial As Double()
    Dim componentName As String

    _3DComponent = Nothing
    componentNames = Nothing
    grid = Nothing


    If TryGetComponent(id, _3DComponent) Then
      Me.ApplyColor(_3DComponent, color)
      ReleaseComponent(_3DComponent)
    Else
      If TryGetViewportComponentNames(id, grid, componentNames) Then
        ' Elements 3 to 5 hold R, G and B scaled into 0 to 1 by floating division, for example 128
        ' / 255 ≈ 0.502. Elements 0 to 2 are zero and are also passed as the last three arguments
        ' below.
        myMaterial = {0, 0, 0, Convert.ToSingle((color.R / 255)), ToFloat((color.G / 255)), Convert.ToSingle((color.B / 255)), 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, -1044736.0, 0.5}
        For Each componentName In componentNames
          grid.setGridLineMaterial(componentName, myMaterial, ToFloat(myMaterial(0)), Convert.ToSingle(myMaterial(1)), ToFloat(myMaterial(2)))
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads the component's 15-element material and overwrites elements 0 to 8 with three R, G, B
  ''' triples (0-2, 3-5 and 6-8). Elements 9 to 14 keep their current values.
  ''' </summary>
  Private Sub ApplyColor(component As ICF_3dComponent, color As System.Drawing.Color)
    Dim myMaterial As Double()

    myMaterial = New Double(14) {}
    component.getMaterial(myMaterial)

    myMaterial(2) = color.B / 255
    myMaterial(3) = color.R / 255
    myMaterial(4) = color.G / 255
    myMaterial(5) = color.B / 255
    myMaterial(6) = color.R / 255
    myMaterial(7) = color.G / 255
    myMaterial(8) = color.B / 255

    myMaterial(0) = color.R / 255
    myMaterial(1) = color.G / 255

    component.setMaterial(myMaterial, 1)
  End Sub

  ''' <summary>
  ''' Only 3D components are affected. An id that resolves to grid lines is silently ignored.
  ''' </summary>
  Public Sub setTransparency(id As Integer, transparency As Double, override As Boolean) Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.setTransparency
    Dim _3DComponent As ICF_3dComponent = Nothing
    If TryGetComponent(id, _3DComponent) Then

      Me.ApplyTransparency(_3DComponent, transparency, override)
      ReleaseComponent(_3DComponent)
    End If
  End Sub

  Private Sub ApplyTransparency(component As ICF_3dComponent, transparency As Double, override As Boolean)
    ' The value sent to the engine is inverted, for example 0.25 becomes 0.75. The override flag
    ' is passed as 1 or 0.
    transparency = 1 - transparency
    If override Then
      component.setTransparency(transparency, 1)
    Else
      component.setTransparency(transparency, 0)
    End If
  End Sub
End Class
