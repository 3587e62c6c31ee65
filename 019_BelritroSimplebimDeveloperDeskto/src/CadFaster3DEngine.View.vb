' I3DComponent members no CadFaster3DEngine piece implements, written from the interface and the
' engine's own fields: viewport camera, zoom, rotation, background, area selection, clipping planes.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports WebStep

Partial Public Class CadFaster3DEngine

    ''' <summary>
    ''' Keyed by viewport index, each entry holds the 16 model-view matrix values and the zoom
    ''' level, and stays Nothing until storeCameraPositions first runs.
    ''' </summary>
    Private _savedCameraPositions As Dictionary(Of Integer, Tuple(Of Double(), Double))

    ''' <summary>
    ''' Keeps each viewport's model-view matrix and zoom level until loadSavedCameraPositions.
    ''' </summary>
    Friend Sub storeCameraPositions()
        ' A new dictionary on every call, so a second store replaces the whole earlier snapshot
        ' instead of merging with it.
        _savedCameraPositions = New Dictionary(Of Integer, Tuple(Of Double(), Double))
        For Each entry In _viewPorts
            ' New Double(15) gives 16 elements, indexes 0 to 15, one per entry of a 4 by 4 matrix,
            ' and each viewport gets its own array.
            Dim matrix As Double() = New Double(15) {}
            entry.Value.getModelViewMatrix(matrix)
            ' The indexer assigns rather than adds, so repeated keys cannot throw here.
            _savedCameraPositions(entry.Key) = Tuple.Create(matrix, entry.Value.getViewZoomLevel())
        Next
        _isCameraStored = True
    End Sub

    Friend Sub loadSavedCameraPositions()
        If _savedCameraPositions IsNot Nothing Then
            ' TryGetValue skips saved indexes that no longer have a viewport, for example after
            ' the layout was rebuilt with fewer viewports.
            Dim viewport As ICF_ViewPort = Nothing
            For Each entry In _savedCameraPositions
                If _viewPorts.TryGetValue(entry.Key, viewport) Then
                    viewport.setModelViewMatrix(entry.Value.Item1)
                    viewport.setViewZoomLevel(entry.Value.Item2)
                End If
            Next
        End If
        ' The flag is cleared even when nothing was ever stored, and the snapshot is kept, so
        ' loading again restores the same values.
        _isCameraStored = False
    End Sub

    Private Sub ActivateViewport(ByVal viewport As Integer)
        ' Unlike the Try methods below, this looks the viewport up without checking that the index
        ' exists.
        _wepstepWindow.setActiveViewport(_viewPorts(viewport).getID())
    End Sub

    ''' <summary>
    ''' The model box in the viewport's engine coordinates (model coordinates minus its offset).
    ''' </summary>
    Private Function TranslateBoundsByOffset(ByVal viewport As Integer, ByVal bounds As AxisAlignedBoundingBox) As AxisAlignedBoundingBox
        ' Both corners are shifted by the same offset, so the box keeps its size: XMin 105 with
        ' offset mX 100 gives 5.
        Dim offset As Vector3 = _modelOffsets(viewport)
        Return New AxisAlignedBoundingBox(bounds.XMin - offset.mX, bounds.YMin - offset.mY, bounds.ZMin - offset.mZ,
                                          bounds.XMax - offset.mX, bounds.YMax - offset.mY, bounds.ZMax - offset.mZ)
    End Function

    Public Sub TurnAreaSelectionOn() Implements I3DComponent.TurnAreaSelectionOn
        ' TurnAreaSelectionOff does not restore a remembered logic; it recomputes the mouse logic
        ' through ApplyMouseMode.
        _wepstepWindow.setActiveMouseButtonLogic(_areaSelectionMouseLogic)
    End Sub

    Public Sub TurnAreaSelectionOff() Implements I3DComponent.TurnAreaSelectionOff
        ApplyMouseMode()
    End Sub

    Public Function GetCameraDistanceToModel() As Double Implements I3DComponent.GetCameraDistanceToModel
        Return _cameraDistance
    End Function

    ''' <summary>
    ''' An unknown index returns False and leaves matrix as the caller passed it.
    ''' </summary>
    Public Function TryGetModelViewMatrix(viewport As Integer, ByRef matrix As Matrix4) As Boolean Implements I3DComponent.TryGetModelViewMatrix
        Dim vp As ICF_ViewPort = Nothing
        If Not _viewPorts.TryGetValue(viewport, vp) Then Return False
        Dim values As Double() = New Double(15) {}
        vp.getModelViewMatrix(values)
        matrix = New Matrix4(values)
        Return True
    End Function

    Public Sub SetModelViewMatrix(viewport As Integer, matrix As Matrix4) Implements I3DComponent.SetModelViewMatrix
        ' There is no existence check here, and InvalidateWindow follows so the new camera is
        ' drawn.
        _viewPorts(viewport).setModelViewMatrix(matrix.Get())
        InvalidateWindow()
    End Sub

    Public Sub RotateView(viewport As Integer, degrees As Double) Implements I3DComponent.RotateView
        ' The one-argument form rotates about the Z axis (0, 0, 1).
        RotateView(viewport, New Vector3(0, 0, 1), degrees)
    End Sub

    Public Sub RotateView(viewport As Integer, axis As Vector3, degrees As Double) Implements I3DComponent.RotateView
        Dim matrix As Matrix4 = Nothing
        ' An unknown viewport makes this a silent no-op; otherwise the rotation is applied to the
        ' current matrix and written back.
        If TryGetModelViewMatrix(viewport, matrix) Then
            matrix.Rotate(degrees, axis.mX, axis.mY, axis.mZ, False)
            SetModelViewMatrix(viewport, matrix)
        End If
    End Sub

    Public Sub SetZoomLevel(viewport As Integer, zoomLevel As Double) Implements I3DComponent.SetZoomLevel
        _viewPorts(viewport).setViewZoomLevel(zoomLevel)
        InvalidateWindow()
    End Sub

    Public Function TryGetZoomLevel(viewport As Integer, ByRef zoomLevel As Double) As Boolean Implements I3DComponent.TryGetZoomLevel
        Dim vp As ICF_ViewPort = Nothing
        If Not _viewPorts.TryGetValue(viewport, vp) Then Return False
        zoomLevel = vp.getViewZoomLevel()
        Return True
    End Function

    Public Sub setBackGroundGradient(topColor As Color, bottomColor As Color) Implements I3DComponent.setBackGroundGradient
        ' Color channels are bytes 0 to 255, and / divides as Double, so 255 gives 1.0 and 128
        ' about 0.502.
        SetGradientColors(_wepstepWindow, topColor.R / 255, topColor.G / 255, topColor.B / 255,
                          bottomColor.R / 255, bottomColor.G / 255, bottomColor.B / 255)
    End Sub

    Public Sub ChangeViewportConfiguration(numberOfViewports As Integer) Implements I3DComponent.ChangeViewportConfiguration
        createViewPorts(numberOfViewports, True)
    End Sub

    Public Sub EnableClippingPlanes(viewport As Integer) Implements I3DComponent.EnableClippingPlanes
        ' One flag covers every viewport; the viewport argument selects nothing here.
        _clippingPlaneActive = True
    End Sub

    Public Sub DisableClippingPlanes(viewport As Integer) Implements I3DComponent.DisableClippingPlanes
        _clippingPlaneActive = False
    End Sub

    ''' <summary>
    ''' The point is given in model coordinates and set in the viewport's engine coordinates.
    ''' </summary>
    Public Function AddClippingPlane(viewport As Integer, clippingPlaneID As String, clippingPlaneNormal As Vector3, clippingPlanePoint As Vector3) As Boolean Implements I3DComponent.AddClippingPlane
        Dim vp As ICF_ViewPort = Nothing
        If Not _viewPorts.TryGetValue(viewport, vp) Then Return False
        ' Only the point is shifted by the offset, while the normal is a direction and passes
        ' through as given: point Z 10 with offset mZ 4 puts the plane through Z 6.
        Dim offset As Vector3 = _modelOffsets(viewport)
        vp.addClippingPlane(clippingPlaneID, clippingPlaneNormal.mX, clippingPlaneNormal.mY, clippingPlaneNormal.mZ,
                            clippingPlanePoint.mX - offset.mX, clippingPlanePoint.mY - offset.mY, clippingPlanePoint.mZ - offset.mZ)
        InvalidateWindow()
        Return True
    End Function

    Public Function RemoveClippingPlane(viewport As Integer, clippingPlaneID As String) As Boolean Implements I3DComponent.RemoveClippingPlane
        Dim vp As ICF_ViewPort = Nothing
        If Not _viewPorts.TryGetValue(viewport, vp) Then Return False
        ' True is returned once the viewport exists, whatever removeClippingPlane does with the
        ' ID.
        vp.removeClippingPlane(clippingPlaneID)
        InvalidateWindow()
        Return True
    End Function

    Public Sub StartClippingPlaneEditing() Implements I3DComponent.StartClippingPlaneEditing
        ' Editing starts only after EnableClippingPlanes has set the flag, and otherwise the call
        ' does nothing.
        If _clippingPlaneActive Then
            _isClippingEditing = True
            _wepstepWindow.setActiveMouseButtonLogic(_clippingEditMouseButtonLogic)
        End If
    End Sub

    ''' <summary>
    ''' A new clipping plane is placed at a picked point: point picking is started and ended.
    ''' </summary>
    Public Sub StartAddClippingPlaneByPicking() Implements I3DComponent.StartAddClippingPlaneByPicking
        beginPointPicking()
    End Sub

    Public Function EndAddClippingPlaneByPicking() As Double() Implements I3DComponent.EndAddClippingPlaneByPicking
        ' Meant to follow StartAddClippingPlaneByPicking; the picked values are passed through
        ' unchanged.
        Return endPointPicking()
    End Function

    ''' <summary>
    ''' The control has no integer property (GetDoublePropertyData answers Nothing for unknown keys too).
    ''' </summary>
    Public Function GetIntegerPropertyData(propertyKey As ULong) As Integer() Implements I3DComponent.GetIntegerPropertyData
        Return Nothing
    End Function

    ''' <summary>
    ''' Per-feature (or 2D) materials of a component, applied by ApplyActorMaterials (as
    ''' setMaterialToAllFeatures goes through ApplyMaterialToFeatures).
    ''' </summary>
    Public Sub setMaterials(id As Integer, materials As ActorMaterials) Implements I3DComponent.setMaterials
        Dim component As ICF_3dComponent = Nothing
        ' ReleaseComponent runs only when TryGetComponent succeeded, pairing each successful
        ' lookup with one release.
        If TryGetComponent(id, component) Then
            ApplyActorMaterials(id, component, materials)
            ReleaseComponent(component)
        End If
    End Sub

End Class
