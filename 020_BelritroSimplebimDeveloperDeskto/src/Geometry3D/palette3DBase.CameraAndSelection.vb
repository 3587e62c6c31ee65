' Routes camera, view, transparency and selection requests from the palette to the 3D engine and
' its bucket manager. Most mutating methods take a render flag and call Engine3D.refresh only when
' it is True, so callers can batch several changes and repaint once, for example with
' Render3DWindow. TrySetCamera builds a camera matrix from a Camera3D through CreateCameraMatrix,
' turning its position from metres into the model's length unit, and hands it to the engine.
' TryGetCamera reverses this: it reads the engine's matrix back and turns the translation from the
' model unit into metres.
Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab, IWithModuleConfiguration

    ''' <summary>
    ''' TrySetCamera sets IsOn on this button after every accepted camera, so it must be assigned
    ''' before that method runs.
    ''' </summary>
    Private _flyToggleButton As RibbonToggleButton


    ''' <summary>
    ''' Forwards to bucketManager for every object; with render False the screen keeps its old look
    ''' until a later refresh.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub OpaqueAllObjects(render As Boolean)

        bucketManager.OpaqueAll(Engine3D)
        If render Then Engine3D.refresh()
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub OpaqueObjects(rows As Core.DataCube.DataModelView.RowViewCollection, render As Boolean)

        bucketManager.Opaque(Engine3D, rows)
        If render Then Engine3D.refresh()
    End Sub


    ''' <summary>
    ''' Passes the rows and the engine to bucketManager; repainting is left to the render flag.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub AddToSelection(rows As Core.DataCube.DataModelView.RowViewCollection, render As Boolean)

        bucketManager.AddToSelection(Engine3D, rows)
        If render Then Engine3D.refresh()

    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub RemoveFromSelection(rows As Core.DataCube.DataModelView.RowViewCollection, render As Boolean)

        bucketManager.RemoveFromSelection(Engine3D, rows)
        If render Then Engine3D.refresh()

    End Sub

    ''' <summary>
    ''' After clearing the selection in every bucket it also re-sorts the buckets, which the add and
    ''' remove methods do not; both calls pass True.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub ClearSelection(render As Boolean)

        bucketManager.ClearSelectionAll(Engine3D, True)
        bucketManager.Sort(Engine3D, True)
        If render Then Engine3D.refresh()

    End Sub

    ''' <summary>
    ''' The refresh for callers that passed render False to earlier calls.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub Render3DWindow()
        Engine3D.refresh()
    End Sub

    ''' <summary>
    ''' Rotates about an axis the engine picks; the overload below takes the axis explicitly.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub RotateView(viewport As Integer, degrees As Double, render As Boolean)

        Engine3D.RotateView(viewport, degrees)
        If render Then Engine3D.refresh()

    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub RotateView(viewport As Integer, axis As Vector3, degrees As Double, render As Boolean)

        Engine3D.RotateView(viewport, axis, degrees)
        If render Then Engine3D.refresh()

    End Sub

    ''' <summary>
    ''' Read-only, so it never refreshes; matrix is meaningful only when the engine returns True.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function TryGetModelViewMatrix(viewport As Integer, ByRef matrix As Matrix4) As Boolean

        Return Me.Engine3D.TryGetModelViewMatrix(viewport, matrix)

    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub SetModelViewMatrix(viewport As Integer, matrix As Matrix4, render As Boolean)

        Engine3D.SetModelViewMatrix(viewport, matrix)
        If render Then Engine3D.refresh()

    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Sub SetZoomLevel(viewport As Integer, zoomLevel As Double, render As Boolean)

        Engine3D.SetZoomLevel(viewport, zoomLevel)
        If render Then Engine3D.refresh()

    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function TryGetZoomLevel(viewport As Integer, ByRef zoomLevel As Double) As Boolean

        Return Me.Engine3D.TryGetZoomLevel(viewport, zoomLevel)

    End Function

    ''' <summary>
    ''' The refresh runs even when the camera is rejected, so render True always repaints.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function TrySetCamera(viewport As Integer, cameraInfo As Camera3D, render As Boolean) As Boolean

        Dim toRet As Boolean = Me.TrySetCamera(viewport, cameraInfo)
        If render Then Engine3D.refresh()
        Return toRet
    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function TrySetCamera(viewport As Integer, cameraInfo As Camera3D) As Boolean

        ' The radius given to the engine is the full length of the model box diagonal, not half of
        ' it: a box from (0,0,0) to (3,4,0) gives 5.
        Dim bboxObject As AxisAlignedBoundingBox = Me.bucketManager.GetModelAABB(Engine3D)

        Dim bboxCameraSpace As New Vector3(bboxObject.XMin, bboxObject.YMin, bboxObject.ZMin)
        Dim boundingSphereRadius As Double = (New Vector3(bboxObject.XMax, bboxObject.YMax, bboxObject.ZMax) - bboxCameraSpace).Length
        Dim camera As Matrix4 = Nothing
        ' Passed to SetNextCameraInfo unchanged.
        Dim defaultCamera As New Vector3
        ' As shown, CreateCameraMatrix always returns True, so the field-of-view check below is
        ' the path that can reject the camera.
        If Not CreateCameraMatrix(cameraInfo.Position, cameraInfo.Direction, cameraInfo.UpVector, camera) Then Return False
        Dim fovHorizontal As Double = cameraInfo.FOV
        ' A zero field of view returns False before the engine, the configuration or the fly
        ' button is touched.
        If fovHorizontal <> 0 Then
            Me.Engine3D.SetNextCameraInfo(viewport, camera.ToArray(), fovHorizontal, boundingSphereRadius, defaultCamera)
            Dim config As ModuleConfiguration = Configuration
            ' The entry is replaced only when it already exists; the value is never added when the
            ' key is absent.
            If config.Contains("Default camera configuration") Then
                config.Remove("Default camera configuration") : config.Add("Default camera configuration", "Default WSV settings")
            End If
            ' Marks fly mode on only after the engine has accepted the camera.
            _flyToggleButton.IsOn = True
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Packs the array results into a Camera3D; cameraInfo keeps its old value when False is
    ''' returned.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function TryGetCamera(viewport As Integer, ByRef cameraInfo As Camera3D) As Boolean

        Dim cameraPosition() As Double = Nothing, cameraDirection() As Double = Nothing, cameraUpDirection() As Double = Nothing
        Dim FovHorizontal As Double = 0
        If Not Me.TryGetCamera(viewport, cameraPosition, cameraDirection, cameraUpDirection, FovHorizontal) Then Return False
        cameraInfo = New Camera3D(cameraPosition, cameraDirection, cameraUpDirection, FovHorizontal)
        Return True

    End Function

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Public Function TryGetCamera(viewport As Integer, ByRef cameraPosition() As Double, ByRef cameraDirection() As Double, ByRef cameraUpDirection() As Double, ByRef FovHorizontal As Double) As Boolean

        Dim cameraMatrix(0 To 15) As Double
        Dim bucket As Bucket3D = Nothing
        ' The engine works in the model's length unit, while the camera arrays returned here carry
        ' the position in metres.
        Dim unit As LengthUnit = Me.Model.Units.LengthUnit
        Dim metersUnit As New LengthUnit(DimensionalUnitName.Metre)
        ' A viewport with no bucket returns False before the engine is asked.
        If Not Me.bucketManager.TryGetBucket(viewport, bucket) Then Return False
        Dim bboxObject As AxisAlignedBoundingBox = Me.bucketManager.GetModelAABB(Engine3D)
        Dim bboxCameraSpace As New Vector3(bboxObject.XMin, bboxObject.YMin, bboxObject.ZMin)
        Dim boundingSphereRadius As Double = (New Vector3(bboxObject.XMax, bboxObject.YMax, bboxObject.ZMax) - bboxCameraSpace).Length
        FovHorizontal = 45.0
        Dim roughMeters As Double = 0
        ' The 45.0 set above goes into this call, which hands back the engine's field of view.
        If Not Me.Engine3D.TryGetCamera(viewport, FovHorizontal, roughMeters, bboxObject, boundingSphereRadius, cameraMatrix) Then Return False
        ' The flat array is read with the layout CreateCameraMatrix writes: side in elements 0 to
        ' 2, direction in 4 to 6, up in 8 to 10 and translation in 12 to 14.
        Dim matrix() As Double = New Matrix4(cameraMatrix).ToArray()
        ' Direction and up are unit-free, so they are copied without length conversion.
        cameraDirection = New Double() {matrix(4), matrix(5), matrix(6)}
        cameraUpDirection = New Double() {matrix(8), matrix(9), matrix(10)}
        ' Converts from model unit to metres, the inverse of CreateCameraMatrix; with millimetres
        ' as the model unit, 2500 becomes 2.5.
        Dim position As New Vector3(ConvertLength(matrix(12), unit, metersUnit), ConvertLength(matrix(13), unit, metersUnit), ConvertLength(matrix(14), unit, metersUnit))
        cameraPosition = New Double() {position.X, position.Y, position.Z}
        Return True

    End Function

    ''' <summary>
    ''' Builds an orientation matrix whose rows are side, direction, up and (0,0,0,1), then combines
    ''' it with a translation holding the position converted from metres to the model unit.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function CreateCameraMatrix(cameraPosition As Vector3, cameraDirection As Vector3, cameraUpDirection As Vector3, ByRef cameraMatrix As Matrix4) As Boolean

        Dim unit As LengthUnit = Me.Model.Units.LengthUnit
        Dim metersUnit As New LengthUnit(DimensionalUnitName.Metre)
        ' Direction is rounded to two decimals with midpoints away from zero, while up uses
        ' Math.Round's default to-even rule, so 0.125 becomes 0.13 here and 0.12 for up.
        Dim rotation As New Vector3(System.Math.Round(cameraDirection.X, 2, MidpointRounding.AwayFromZero), System.Math.Round(cameraDirection.Y, 2, MidpointRounding.AwayFromZero), System.Math.Round(cameraDirection.Z, 2, MidpointRounding.AwayFromZero))
        Dim upOrientation As New Vector3(System.Math.Round(cameraUpDirection.X, 2), System.Math.Round(cameraUpDirection.Y, 2), System.Math.Round(cameraUpDirection.Z, 2))
        ' The side axis is the cross product of the two rounded vectors, so it is perpendicular to
        ' both only as far as they are.
        Dim sideDirection As Vector3 = Vector3.Cross(rotation, upOrientation)

        ' The direction and up rows are rounded again from the raw inputs with the default rule,
        ' not copied from rotation and upOrientation.
        Dim angularCameraMatrix As Matrix4 = New Matrix4(System.Math.Round(sideDirection.X, 2), System.Math.Round(sideDirection.Y, 2), System.Math.Round(sideDirection.Z, 2), 0.0,
                           System.Math.Round(cameraDirection.X, 2), System.Math.Round(cameraDirection.Y, 2), System.Math.Round(cameraDirection.Z, 2), 0.0,
                           System.Math.Round(cameraUpDirection.X, 2), System.Math.Round(cameraUpDirection.Y, 2), System.Math.Round(cameraUpDirection.Z, 2), 0.0,
                           0.0, 0.0, 0.0, 1.0)

        ' 1. nastaveni posunu sceny odpovedajiciho position 
        Dim translationMatrix As Matrix4 = New Matrix4(1.0, 0.0, 0.0, 0.0,
                                          0.0, 1.0, 0.0, 0.0,
                                          0.0, 0.0, 1.0, 0.0,
                                          ConvertLength(cameraPosition.X, metersUnit, unit), ConvertLength(cameraPosition.Y, metersUnit, unit), ConvertLength(cameraPosition.Z, metersUnit, unit), 1.0)
        ' The translation is the left operand; reversing the order of this multiplication changes
        ' the result.
        translationMatrix *= angularCameraMatrix
        cameraMatrix = translationMatrix
        Return True
    End Function

    ''' <summary>
    ''' Converts value from fromUnit to toUnit through the application's unit utility; swapping the
    ''' two units inverts the conversion.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function ConvertLength(value As Double, fromUnit As LengthUnit, toUnit As LengthUnit) As Double
        Return Core.Application.UnitUtility.ConvertMeasureValue(value, fromUnit, toUnit)
    End Function

End Class
End Namespace
