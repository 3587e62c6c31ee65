' Engine helpers the CadFaster3DEngine pieces call and no piece declares, written from their
' callers: thin calls on the WebStep control, its document, components and grids.
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports WebStep

''' <summary>
''' Handler shape of the engine's Friend bridgeEvent (nothing raises or handles it).
''' </summary>
Friend Delegate Sub BridgeEventCallback(ByVal sender As Object, ByVal e As EventArgs)

Partial Public Class CadFaster3DEngine

    ''' <summary>
    ''' The palette hosting the engine (palettes call New CadFaster3DEngine(Me), then loadModel).
    ''' </summary>
    Public Sub New(ByVal hostPalette As palette3DBase)
        _hostPalette = hostPalette
        ' The per-viewport tables the engine keeps (the bridge hands over the geometry tables).
        _viewPorts = New Dictionary(Of Integer, ICF_ViewPort)
        _cameras = New Dictionary(Of Integer, BelritroCamera)
        _rotationCenterPoints = New Dictionary(Of Integer, Double())
        _hoverPoint = New Double(2) {}
        _lastMousePoint = New Double(2) {}
        ' Per viewport (at most 10): the shift between model and viewer coordinates, the model's
        ' geometry offset that the bridge takes off every exported translation; picked positions
        ' start at zero, as reloadModel sets them.
        Dim x, y, z As Double
        CadFasterBridge.defineOffset(hostPalette.ModelPlayer.ActiveModel, x, y, z)
        _modelOffsets = New Vector3(9) {}
        _viewportOffsets = New Vector3(9) {}
        mPickedPositions = New Vector3(9) {}
        For viewport As Integer = 0 To 9
            _modelOffsets(viewport) = New Vector3(x, y, z)
            _viewportOffsets(viewport) = New Vector3(x, y, z)
            mPickedPositions(viewport) = New Vector3()
        Next
    End Sub

    ''' <summary>
    ''' Releases the wrapper of a component fetched through TryGetComponent (only a COM object has one).
    ''' </summary>
    Friend Sub ReleaseComponent(ByVal component As ICF_3dComponent)
        If component IsNot Nothing AndAlso Marshal.IsComObject(component) Then Marshal.ReleaseComObject(component)
    End Sub

    ''' <summary>
    ''' The grid exported for an actor and the names of its grid lines (CadFasterBridge.LayerNameSets,
    ''' keyed by the actor id as text).
    ''' </summary>
    Friend Function TryGetViewportComponentNames(ByVal id As Integer, ByRef grid As ICF_Grid, ByRef names As HashSet(Of String)) As Boolean
        If _grids Is Nothing OrElse _groupMembers Is Nothing Then Return False
        Return _grids.TryGetValue(id, grid) AndAlso _groupMembers.TryGetValue(id.ToString(), names)
    End Function

    Private Shared Sub SetNotificationHandler(ByVal control As IWebStepCtl, ByVal handler As ICF_Notification)
        control.setNotificationHandler(handler)
    End Sub

    Private Shared Function GetWebStepDocument(ByVal control As IWebStepCtl) As ICF_3dDocument
        Return control.getDocument()
    End Function

    Private Shared Sub SetGradientColors(ByVal control As IWebStepCtl, ByVal r1 As Double, ByVal g1 As Double, ByVal b1 As Double, ByVal r2 As Double, ByVal g2 As Double, ByVal b2 As Double)
        control.setGradientColors(r1, g1, b1, r2, g2, b2)
    End Sub

    Private Shared Sub CommitDocumentChanges(ByVal document As ICF_3dDocument)
        document.commitChanges()
    End Sub

    Private Shared Sub SetProjectionType(ByVal control As IWebStepCtl, ByVal projection As WSProjectionType)
        control.mProjectionType = projection
    End Sub

    Private Shared Function GetActiveViewport(ByVal control As IWebStepCtl) As ICF_ViewPort
        Return control.getActiveViewport()
    End Function

    Private Sub SetActiveViewport(ByVal control As IWebStepCtl, ByVal viewportId As String)
        control.setActiveViewport(CInt(viewportId))
    End Sub

    Friend Function GetActiveViewportKey() As Integer
        Return _wepstepWindow.getActiveViewport().getID()
    End Function

    ''' <summary>
    ''' Deletes every viewport of the control and forgets them.
    ''' </summary>
    Friend Sub RemoveAllViewports()
        For Each viewport As ICF_ViewPort In _viewPorts.Values
            _wepstepWindow.deleteViewport(viewport.getID())
        Next
        _viewPorts.Clear()
    End Sub

    Private Shared Sub SetComponentTransformation(ByVal component As ICF_3dComponent, ByVal matrix As Double())
        component.setTransformation(matrix)
    End Sub

    Private Shared Sub SetGridLineTransformation(ByVal grid As ICF_Grid, ByVal name As String, ByVal matrix As Double(), ByVal startPoint As Single(), ByVal endPoint As Single())
        grid.setGridLineTransformation(name, matrix, startPoint, endPoint)
    End Sub

    Private Shared Function GetMatrixValues(ByVal matrix As Matrix4) As Double()
        Return matrix.Get()
    End Function

    Private Shared Function GetVectorY(ByVal vector As Vector3) As Double
        Return vector.mY
    End Function

    Private Shared Function GetVectorZ(ByVal vector As Vector3) As Double
        Return vector.mZ
    End Function

    Private Shared Function ToFloat(ByVal value As Double) As Single
        Return Convert.ToSingle(value)
    End Function

    Private Shared Function ConvertToScreenPoint(ByVal control As Control, ByVal location As System.Drawing.Point) As System.Drawing.Point
        Return control.PointToScreen(location)
    End Function

    ''' <summary>
    ''' Event 12 names a picked grid line; UpdateSelectedItems maps its name to the actor id.
    ''' </summary>
    Private Sub HandleGridEvent(ByVal id As String)
        UpdateSelectedItems(New String() {id})
    End Sub

    ''' <summary>
    ''' Puts every viewport's camera in place once the model is ready.
    ''' </summary>
    Protected Sub setModelPosition()
        For Each entry In _viewPorts
            setModelPositionForViewport(entry.Key, entry.Value)
        Next
    End Sub

    ''' <summary>
    ''' A viewport whose camera was stored (storeCameraPositions, e.g. before the palette went into
    ''' the cache) gets it back; any other is fitted to the model.
    ''' </summary>
    Protected Sub setModelPositionForViewport(ByVal viewportKey As Integer, ByVal viewport As ICF_ViewPort)
        Dim saved As Tuple(Of Double(), Double) = Nothing
        If _savedCameraPositions IsNot Nothing AndAlso _savedCameraPositions.TryGetValue(viewportKey, saved) Then
            viewport.setModelViewMatrix(saved.Item1)
            viewport.setViewZoomLevel(saved.Item2)
        Else
            _wepstepWindow.fitAll()
        End If
    End Sub

    ''' <summary>
    ''' Redraws every viewport (after one was added).
    ''' </summary>
    Private Sub UpdateViewports()
        For Each viewport As ICF_ViewPort In _viewPorts.Values
            viewport.drawOneFrame()
        Next
    End Sub

    ''' <summary>
    ''' A far-away actor was exported shifted by its offset (CadFasterBridge.FarAwayActorTransformations):
    ''' its matrix gets the same shift.
    ''' </summary>
    Private Function BuildActorTransformation(ByVal actor As Actor3D, ByVal matrix As Matrix4) As Matrix4
        Dim offset As Vector3 = Nothing
        If _actorOffsets IsNot Nothing AndAlso _actorOffsets.TryGetValue(actor.Key.Value, offset) Then
            Return CadFasterBridge.TranslateMatrix(matrix, offset)
        End If
        Return matrix
    End Function

    ''' <summary>
    ''' Gives a component its actor's own transformation (shifted as exported when far away).
    ''' </summary>
    Private Sub SetComponentTransformation(ByVal actor As Actor3D, ByVal component As ICF_3dComponent)
        Dim matrix As New Matrix4(actor.TransformationMatrix)
        If isOnXYPlane(actor) Then matrix = BuildActorTransformation(actor, matrix)
        component.setTransformation(matrix.Get())
    End Sub

End Class
