' Declares the input and viewport events that CadFaster3DEngine exposes through I3DComponent.
' Consumers that hold the engine as that interface can subscribe to drag-and-drop, hot tracking,
' area selection, key, window-leave and left-button notifications. Each event uses a delegate type
' defined on I3DComponent, so the interface fixes the handler signatures.
#Region "Imports directives"
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Components.Data
Imports Belritro.Simplebim.Developer.Components.Windows.Input
Imports Belritro.Simplebim.Developer.DataAccess
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Kernel
Imports Belritro.Simplebim.Developer.Math
Imports Belritro.Simplebim.Developer.Windows.Media
Imports Belritro.Simplebim.Developer.Windows.Media.Imaging
Imports JalroNia.Core.Application
Imports JalroNia.Core.Application.Presentations
Imports JalroNia.Core.DataCube
Imports JalroNia.Core.DataCube.Model
Imports JalroNia.Core.DataCube.Model.Item.Connection
Imports JalroNia.Core.DataCube.Model.Item.Constraints
#End Region
Partial Public Class CadFaster3DEngine
    Implements I3DComponent, WebStep.ICF_NotificationEvent, WebStep.ICF_Notification

    ''' <summary>
    ''' Each Implements clause binds one event to one interface member. Renaming an event or
    ''' changing its handler type therefore requires the matching change on I3DComponent.
    ''' </summary>
    Public Event dragAndDrop As I3DComponent.dragAndDropEventHandler Implements I3DComponent.dragAndDrop
    Public Event dragAndDropEnter As I3DComponent.dragAndDropEnterEventHandler Implements I3DComponent.dragAndDropEnter
    Public Event hotTrack As I3DComponent.hotTrackEventHandler Implements I3DComponent.hotTrack
    Public Event areaSelection As I3DComponent.areaSelectionEventHandler Implements I3DComponent.areaSelection
    ''' <summary>
    ''' Key presses come as a separate down and up pair, so a subscriber that tracks held keys needs
    ''' handlers for both.
    ''' </summary>
    Public Event keyDown As I3DComponent.keyDownEventHandler Implements I3DComponent.keyDown
    Public Event keyUp As I3DComponent.keyUpEventHandler Implements I3DComponent.keyUp
    Public Event viewportCreated As I3DComponent.viewportCreatedEventHandler Implements I3DComponent.viewportCreated
    Public Event leaveWindow As I3DComponent.leaveWindowEventHandler Implements I3DComponent.leaveWindow
    ''' <summary>
    ''' The left button is the only mouse button with its own down event among these declarations.
    ''' </summary>
    Public Event leftMouseButtonDown As I3DComponent.leftMouseButtonDownEventHandler Implements I3DComponent.leftMouseButtonDown
End Class
