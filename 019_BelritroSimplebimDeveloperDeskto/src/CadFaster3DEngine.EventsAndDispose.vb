' Connects the engine to the WebStep window through the I3DComponent interface. It declares the
' interface's mouse, picking and measurement events, releases the COM document, the window and the
' lookup collections on disposal, and answers numeric property queries. InitializationReady clears
' the stored-camera flag that GetDoublePropertyData checks, so a later query for key 1000 calls
' fitAll on the window. Frustum queries and the optimization factor go straight to the WebStep
' window, so they must come before Dispose.
Imports WebStep
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports System.Drawing

Partial Public Class CadFaster3DEngine
    Implements I3DComponent, ICF_NotificationEvent, ICF_Notification

#Region "Fields"
#End Region

#Region "3DComponent default property"

#End Region

#Region "Events"
    ''' <summary>
    ''' Each event implements its I3DComponent counterpart, so handlers attached through the
    ''' interface receive it.
    ''' </summary>
    Public Event pointPicked As I3DComponent.pointPickedEventHandler Implements I3DComponent.pointPicked

    Public Event measurement As I3DComponent.measurementEventHandler Implements I3DComponent.measurement

    Public Event rightMouseButtonDown As I3DComponent.rightMouseButtonDownEventHandler Implements I3DComponent.rightMouseButtonDown

    Public Event middleMouseButtonDown As I3DComponent.middleMouseButtonDownEventHandler Implements I3DComponent.middleMouseButtonDown

    Public Event middleMouseButtonUp As I3DComponent.middleMouseButtonUpEventHandler Implements I3DComponent.middleMouseButtonUp

    Public Event mouseWheel As I3DComponent.mouseWheelEventHandler Implements I3DComponent.mouseWheel

    Public Event measurementAdded As I3DComponent.measurementAddedEventHandler Implements I3DComponent.measurementAdded

#End Region

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated calls do nothing. Managed teardown runs only when disposing is
        ' True.
        If Not Me._isDisposed Then
            If disposing Then

                ' Runs before the fields below are set to Nothing.
                Me.RemoveAllViewports()

                ' The COM objects and the three maps are released only on this branch, so their
                ' teardown depends on _viewPorts being set.
                If Me._viewPorts IsNot Nothing Then


                    Me._viewPorts = Nothing

                    ' FinalReleaseComObject drops the wrapper's reference count to zero. The
                    ' fields are then set to Nothing so no later call reaches the released
                    ' wrapper.
                    Runtime.InteropServices.Marshal.FinalReleaseComObject(Me._document)
                    Runtime.InteropServices.Marshal.FinalReleaseComObject(Me._wepstepWindow)
                    Me._document = Nothing
                    Me._wepstepWindow = Nothing

                    Me._nodeIndexMap.Clear()
                    Me._nodeIndexMap = Nothing
                    Me._groupMembers.Clear()
                    Me._groupMembers = Nothing
                    Me._idAliases.Clear()
                    Me._idAliases = Nothing
                End If

                ' These collections are cleared on every managed dispose, so they must be non-null
                ' here.
                Me._grids.Clear()
                Me._grids = Nothing
                Me._actors.Clear()
                Me._actors = Nothing
                Me._actorOffsets.Clear()
                Me._actorOffsets = Nothing
            End If

            ' Set even when disposing is False.
            Me._isDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub InitializationReady() Implements I3DComponent.InitializationReady

        ' The next key 1000 query will call fitAll again.
        _isCameraStored = False
    End Sub

    Public Sub HideCoordinateSystemPoint() Implements I3DComponent.HideCoordinateSystemPoint

    End Sub

    Public Sub HidePivotPoint() Implements I3DComponent.HidePivotPoint

    End Sub

    Public Sub ShowCoordinateSystemPoint(transformationMatrix As Matrix4, color As Color) Implements I3DComponent.ShowCoordinateSystemPoint

    End Sub

    Public Sub ShowPivotPoint(transformationMatrix As Matrix4, color As Color) Implements I3DComponent.ShowPivotPoint

    End Sub

    ''' <summary>
    ''' Provide data of desired property.
    ''' </summary>
    Public Function GetDoublePropertyData(propertyKey As ULong) As Double() Implements I3DComponent.GetDoublePropertyData
        ' Key 0 returns the frustum planes. Key 1000 and every other key return Nothing.
        Select Case propertyKey
            Case 0
                ' Six elements, indices 0 to 5, filled in place by getFrustumPlanes.
                Dim planes(5) As Double
                _wepstepWindow.getActiveViewport().getFrustumPlanes(planes)
                Return planes

            Case 1000
                If Not _isCameraStored Then
                    _wepstepWindow.fitAll()
                End If
        End Select

        Return Nothing
    End Function

    Public Sub SetOptimizationFactor(factor As Single) Implements I3DComponent.SetOptimizationFactor
        ' The factor is passed through without a range check.
        _wepstepWindow.mPerfomanceControlValue = factor
    End Sub

End Class
