Imports Belritro.Simplebim.Developer.Desktop.Geometry3D



Partial Public Class CadFaster3DEngine
    Implements I3DComponent, WebStep.ICF_NotificationEvent, WebStep.ICF_Notification


#Region "Mouse events"

    ''' <summary>
    ''' Represents the method that will handle the <see cref="M:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.remove_leftMouseButtonDownAfter(Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.leftMouseButtonDownAfterEventHandler)" /> event.
    ''' </summary>
    ''' <param name="arguments">The <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.leftMouseButtonDownAfterEventArguments" /> instance containing the event data.</param>
    ''' <remarks>
    ''' When registered, the handler is called whenever the left mouse button is (single) clicked after the finger is released from the mouse button
    ''' and the default handler that handles left click is executed.
    ''' </remarks>
    Public Event leftMouseButtonDownAfter As I3DComponent.leftMouseButtonDownAfterEventHandler Implements I3DComponent.leftMouseButtonDownAfter

    ''' <summary>
    ''' Represents the method that will handle the <see cref="M:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.remove_leftMouseButtonUp(Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.leftMouseButtonUpEventHandler)" /> event.
    ''' </summary>
    ''' <param name="arguments">The <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.leftMouseButtonUpEventArguments" /> instance containing the event data.</param>
    ''' <returns><b>true</b> if the processing of the action that triggered the event shall be interrupted, otherwise <b>false</b>.</returns>
    ''' <remarks>When registered, the handler is called when the finger is released from the mouse button. The event is not triggered if the mouse has been moved.</remarks>
    Public Event leftMouseButtonUp As I3DComponent.leftMouseButtonUpEventHandler Implements I3DComponent.leftMouseButtonUp

    ''' <summary>
    ''' Represents the method that will handle the <see cref="M:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.remove_dragAndDropLeave(Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.dragAndDropLeaveEventHandler)" /> event.
    ''' </summary>
    ''' <param name="arguments">The <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.dragAndDropLeaveEventArguments" /> instance containing the event data.</param>
    ''' <remarks>
    ''' When registered, the handler is called when the user finished attempt to drag (drop) something and the mouse cursor is going to leave
    ''' the FrameWindow (see <see cref="E:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.windowSizeChanged" />).
    ''' </remarks>
    Public Event dragAndDropLeave As I3DComponent.dragAndDropLeaveEventHandler Implements I3DComponent.dragAndDropLeave

    ''' <summary>
    ''' Represents the method that will handle the <see cref="M:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.remove_mouseMove(Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.mouseMoveEventHandler)" /> event.
    ''' </summary>
    ''' <param name="arguments">The <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.mouseMoveEventArguments" /> instance containing the event data.</param>
    ''' <remarks>
    ''' When registered, the handler is called whenever the mouse moves inside the control,
    ''' or panel (dockpanel).
    ''' </remarks>
    Private Event mouseMove As I3DComponent.mouseMoveEventHandler Implements I3DComponent.mouseMove

    ''' <summary>
    ''' See <see cref="E:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.mouseMoveBefore" /> for details.
    ''' </summary>
    ''' <param name="arguments">See <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.mouseMoveBeforeEventArguments" /> for details.</param>
    ''' <returns>See <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.mouseMoveBeforeEventArguments" /> for details.</returns>
    Public Event mouseMoveBefore As I3DComponent.mouseMoveBeforeEventHandler Implements I3DComponent.mouseMoveBefore

    ''' <summary>
    ''' Represents the method that will handle the <see cref="M:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.remove_rightMouseButtonUp(Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.rightMouseButtonUpEventHandler)" /> event.
    ''' </summary>
    ''' <param name="arguments">The <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.rightMouseButtonUpEventArguments" /> instance containing the event data.</param>
    ''' <returns><b>true</b> if the processing of the action that triggered the event shall be interrupted, otherwise <b>false</b>.</returns>
    ''' <remarks>
    ''' When registered, the handler is called when the finger is released from the right mouse button.
    ''' The event is not triggered if the mouse has been moved.
    ''' </remarks>
    Public Event rightMouseButtonUp As I3DComponent.rightMouseButtonUpEventHandler Implements I3DComponent.rightMouseButtonUp

    ''' <summary>
    ''' Represents the method that will handle the <see cref="M:Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.remove_enterWindow(Belritro.Simplebim.Developer.Desktop.Geometry3D.I3DComponent.enterWindowEventHandler)" /> event.
    ''' </summary>
    ''' <param name="arguments">The <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.enterWindowEventArguments" /> instance containing the event data.</param>
    ''' <remarks>
    ''' When registered, the handler is called when the user points to the <see cref="T:Belritro.Simplebim.Developer.Desktop.Geometry3D.Panel3D" />.
    ''' </remarks>
    Public Event enterWindow As I3DComponent.enterWindowEventHandler Implements I3DComponent.enterWindow

    ''' <summary>
    ''' Passes the viewer's model-ready notification on to subscribers. The handler signature
    ''' comes from the I3DComponent.modelIsReadyEventHandler delegate, so the arguments, and
    ''' whether a handler can ask for the default processing to stop, are set by that delegate
    ''' and not here. The Implements clause binds this event to I3DComponent.modelIsReady, so
    ''' changing its delegate type here breaks the interface implementation.
    ''' </summary>
    Public Event modelIsReady As I3DComponent.modelIsReadyEventHandler Implements I3DComponent.modelIsReady

#End Region


End Class
