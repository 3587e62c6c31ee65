' Compiled only when the WEBSTEP constant equals 1, this part of the engine class handles teardown
' and declares the events raised through the I3DComponent interface. Public Dispose calls the
' protected overload with True, then suppresses finalization. A boolean field makes teardown run
' only once.
#If WEBSTEP = 1 Then
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Desktop.Geometry3D
Imports WebStep
Imports AxWebStep4DirectX
Imports System.Windows.Forms
Imports System
Imports System.Runtime.InteropServices
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Desktop.Geometry3D.I3DComponent
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports DataCubeCOM = Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.Threading

Partial Public Class CadFaster3DEngine

    Implements I3DComponent
    Implements ICF_NotificationEvent
    Implements ICF_Notification

    ''' <summary>
    ''' The _isEngineReady field is the run-once guard: it is set True after the first pass, so
    ''' later calls do nothing. References are released only when disposing is True; a False call
    ''' just sets the flag.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _isEngineReady Then
            If (disposing) Then
                ' RunEngineUpdate is called while the viewports, document and window are still
                ' alive, before they are cleared and released below.
                RunEngineUpdate(Me)
                ViewPorts = Nothing
                ' FinalReleaseComObject brings the wrapper's reference count to zero. The fields
                ' are then set to Nothing so later code cannot reach released wrappers.
                Marshal.FinalReleaseComObject(_document)
                Marshal.FinalReleaseComObject(_wepstepWindow)
                _document = Nothing
                _wepstepWindow = Nothing
            End If

            _isEngineReady = True
        End If
    End Sub

    Public Overloads Sub Dispose()
        Dispose(True)
        ' The cleanup has already run in Dispose(True), so the finalizer is not needed.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' This clears the loading flag once initialization has finished.
    ''' </summary>
    Public Sub InitializationReady()
        _isLoading = False
    End Sub

#Region " Events "

    Public Event windowIsReady As I3DComponent.windowIsReadyEventHandler Implements I3DComponent.windowIsReady
    Public Event readyForUse As I3DComponent.readyForUseEventHandler Implements I3DComponent.readyForUse


    Public Event leaveWindow As I3DComponent.leaveWindowEventHandler Implements I3DComponent.leaveWindow
    Public Event enterWindow As I3DComponent.enterWindowEventHandler Implements I3DComponent.enterWindow


    Public Event doubleClick As I3DComponent.doubleClickEventHandler Implements I3DComponent.doubleClick


    Public Event navigating As I3DComponent.navigatingEventHandler Implements I3DComponent.navigating

    Public Event stoppedNavigating As I3DComponent.stoppedNavigatingEventHandler Implements I3DComponent.stoppedNavigating

    Public Event leftMouseButtonDown As I3DComponent.leftMouseButtonDownEventHandler Implements I3DComponent.leftMouseButtonDown
    Public Event leftMouseButtonUp As I3DComponent.leftMouseButtonUpEventHandler Implements I3DComponent.leftMouseButtonUp


    ''' <summary>
    ''' Because this event is Private, outside code can attach handlers only through an I3DComponent
    ''' reference.
    ''' </summary>
    Private Event mouseMove As I3DComponent.mouseMoveEventHandler Implements I3DComponent.mouseMove

    Public Event rightMouseButtonUp As I3DComponent.rightMouseButtonUpEventHandler Implements I3DComponent.rightMouseButtonUp


    Public Event dragAndDropLeave As I3DComponent.dragAndDropLeaveEventHandler Implements I3DComponent.dragAndDropLeave


    Public Event viewportChanged As I3DComponent.viewportChangedEventHandler Implements I3DComponent.viewportChanged


    Public Event modelIsReady As I3DComponent.modelIsReadyEventHandler Implements I3DComponent.modelIsReady

    Public Event pointPicked As I3DComponent.pointPickedEventHandler Implements I3DComponent.pointPicked


    Public Event paint As I3DComponent.paintEventHandler Implements I3DComponent.paint

    ''' <summary>
    ''' This event is not part of I3DComponent, and Friend limits it to this assembly.
    ''' </summary>
    Friend Event InternalNotified As InternalEventHandler
#End Region

End Class
#End If
