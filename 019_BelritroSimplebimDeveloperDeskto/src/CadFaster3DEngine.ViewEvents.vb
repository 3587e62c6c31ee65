Imports System.Drawing
Imports WebStep
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D.Engine.API
Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D.Types.Scene
Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D.Types.JsonSupport
Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D.Types.SceneView

Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D.Engine
Imports cfCollectionPointerDimension = Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.cfCollectionPointerDimension
Imports cfBool = Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.cfBool

Partial Public Class CadFaster3DEngine
    Implements WebStep.ICF_NotificationEvent
    Implements WebStep.ICF_Notification
    Implements Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent

#Region "Events"

    ''' <summary>
    ''' Events declared without an access modifier are Public, and Implements binds this one to
    ''' I3DComponent.navigating, so handlers added through the interface or through the class join
    ''' the same invocation list.
    ''' </summary>
    Event navigating As I3DComponent.navigatingEventHandler Implements I3DComponent.navigating
    Event stoppedNavigating As I3DComponent.stoppedNavigatingEventHandler Implements I3DComponent.stoppedNavigating
    ''' <summary>
    ''' Handlers must match I3DComponent.viewportChangedEventHandler, so any change to that delegate
    ''' in the interface changes what subscribers here must accept.
    ''' </summary>
    Event viewportChanged As I3DComponent.viewportChangedEventHandler Implements I3DComponent.viewportChanged
    Event windowIsReady As I3DComponent.windowIsReadyEventHandler Implements I3DComponent.windowIsReady
    ''' <summary>
    ''' windowIsReady and readyForUse are separate events, so a subscriber to one receives nothing
    ''' when the other is raised.
    ''' </summary>
    Event readyForUse As I3DComponent.readyForUseEventHandler Implements I3DComponent.readyForUse

    ''' <summary>
    ''' Friend and not part of I3DComponent, so only code in this assembly can subscribe, and hosts
    ''' holding the interface never see it. Handlers must match BridgeEventCallback.
    ''' </summary>
    Friend Event bridgeEvent As BridgeEventCallback
    ''' <summary>
    ''' Unlike the Friend bridgeEvent above, this event is Public and reachable through
    ''' I3DComponent.
    ''' </summary>
    Event doubleClick As I3DComponent.doubleClickEventHandler Implements I3DComponent.doubleClick
    ''' <summary>
    ''' In Visual Basic only code inside this class can raise this event with RaiseEvent;
    ''' subscribers can only attach and detach handlers.
    ''' </summary>
    Event paint As I3DComponent.paintEventHandler Implements I3DComponent.paint

#End Region

End Class
