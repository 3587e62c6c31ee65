' Gives the player its drag-and-drop, workspace-opening, palette and messaging entry points. Drag
' data is unwrapped from an IDataObject. Opening a workspace first asks the module loader whether
' the GUID exists, then either raises OpenWorkspaceRequested or shows a warning. Palette queries
' are forwarded to the broker stored by SetPaletteInstanceBroker, falling back to empty
' collections or Nothing when none is set, and broker add/remove notifications are re-raised with
' the player as sender. The key-based SendMessage overloads build a MetadataCollection and funnel
' into the two overloads that raise MessageSent.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Application.Modules
Imports Belritro.Simplebim.Developer.Core.Application.Workspaces
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.[Event]
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Application.Clients
Imports Belritro.Simplebim.Developer.Desktop.Application.Workspaces
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Belritro.Simplebim.Developer.Desktop.Windows
Imports Belritro.Simplebim.Developer.Desktop.Workspace
Imports Belritro.Simplebim.Developer.Dimension
Imports Belritro.Simplebim.Developer.Dimension.Runtime
Imports Belritro.Simplebim.Developer.Math

Namespace Players
Partial Public Class SingleModelPlayer
#Region "Public declarations"
#End Region

#Region "Shared part"
#End Region

#Region "Private declarations"


#End Region

#Region "Public methods"

    ''' <summary>
    ''' Returns Nothing when the data holds no DragDropWrapper format, so callers must check the
    ''' result before using it.
    ''' </summary>
    Public Shared Function GetDragDropWrapper(data As IDataObject) As DragDropWrapper
        If data.GetDataPresent(GetType(DragDropWrapper)) Then
            Return CType(data.GetData(GetType(DragDropWrapper)), DragDropWrapper)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' On False the ByRef wrapper is left exactly as the caller passed it, not reset to Nothing.
    ''' </summary>
    Public Shared Function TryGetDragDropWrapper(data As IDataObject, ByRef wrapper As DragDropWrapper) As Boolean
        If data.GetDataPresent(GetType(DragDropWrapper)) Then
            wrapper = CType(data.GetData(GetType(DragDropWrapper)), DragDropWrapper)
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Private subroutines and functions"

    ''' <summary>
    ''' Delegates with a Nothing configuration, so the request carries no module configuration.
    ''' </summary>
    Public Overloads Function OpenWorkspace(guid As Guid) As Boolean
        Return OpenWorkspace(guid, Nothing)
    End Function

    Public Overloads Function OpenWorkspace(guid As Guid, configuration As ModuleConfiguration) As Boolean
        ' A True result only means the request event was raised; the actual opening is left to
        ' whoever handles OpenWorkspaceRequested.
        If _moduleLoader.WorkspaceExists(guid) Then
            RaiseEvent OpenWorkspaceRequested(Me, New OpenWorkspaceRequestEventArgs(guid, configuration))
            Return True
        Else
            ' The warning is owned by the application frame's form when a frame exists, otherwise
            ' it has no owner window.
            Messages.ShowWarning(My.Resources.WarningModuleNotExistsWithGUID, guid.ToString(), If(_applicationFrame Is Nothing, Nothing, _applicationFrame.Form))
            Return False
        End If
    End Function
#End Region

#Region "IPaletteInstanceBroker implementation"

    ''' <summary>
    ''' Until a broker is set here, the palette queries below return an empty collection or Nothing
    ''' instead of failing.
    ''' </summary>
    Public Sub SetPaletteInstanceBroker(broker As IPaletteInstanceBroker) Implements ISingleModelPlayerContext.SetPaletteInstanceBroker
        _paletteInstanceBroker = broker
    End Sub

    Public Overloads Function GetPaletteInstances(guid As Guid) As ReadOnlyCollection(Of IPaletteModule) Implements ISingleModelPlayerContext.GetPaletteInstances

        Dim result As ReadOnlyCollection(Of IPaletteModule)

        ' A fresh empty read-only collection is returned rather than Nothing, so callers can
        ' iterate without a null check.
        If _paletteInstanceBroker Is Nothing
            result = New ReadOnlyCollection(Of IPaletteModule)(New List(Of IPaletteModule))
        Else
            result = _paletteInstanceBroker.GetPaletteInstances(guid)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Same empty fallback as the GUID overload, but asks the broker for every palette instance.
    ''' </summary>
    Public Overloads Function GetPaletteInstances() As ReadOnlyCollection(Of IPaletteModule) Implements ISingleModelPlayerContext.GetPaletteInstances

        Dim result As ReadOnlyCollection(Of IPaletteModule)

        If _paletteInstanceBroker Is Nothing
            result = New ReadOnlyCollection(Of IPaletteModule)(New List(Of IPaletteModule))
        Else
            result = _paletteInstanceBroker.GetPaletteInstances()  
        End If

        Return result

    End Function

    Public Function GetPaletteInstance(instanceGuid As Guid) As IPaletteModule Implements ISingleModelPlayerContext.GetPaletteInstance

        Dim result As IPaletteModule

        ' Unlike the collection queries, this also requires ModelPlayerWorkspace; without it the
        ' result is Nothing even when a broker is set.
        If ModelPlayerWorkspace IsNot Nothing Then
            If _paletteInstanceBroker IsNot Nothing Then
                result = _paletteInstanceBroker.GetPaletteInstance(instanceGuid)
            Else
                result = Nothing
            End If
        Else
            result = Nothing
        End If

        Return result

    End Function

    ''' <summary>
    ''' Re-raises with the player as sender and the broker's event args unchanged, so subscribers
    ''' only need to listen to the player.
    ''' </summary>
    Private Sub _paletteInstanceBroker_PaletteInstanceAdded(sender As IPaletteInstanceBroker, e As PaletteEventArgs)

        RaiseEvent PaletteInstanceAdded(Me, e)

    End Sub

   Private Sub _paletteInstanceBroker_PaletteInstanceRemoved(sender As IPaletteInstanceBroker, e As PaletteEventArgs)

        RaiseEvent PaletteInstanceRemoved(Me, e)

   End Sub


#End Region

    ''' <summary>
    ''' One of the two overloads that actually raise MessageSent; all key-based overloads end up
    ''' here or in the GUID variant.
    ''' </summary>
    Public Sub SendMessage(message As Developer.Core.DataCube.Identification.MetadataCollection)
        RaiseEvent MessageSent(Me, New MessageEventArgs(message))
    End Sub

    Public Sub SendMessage(messageGuid As Guid, message As Developer.Core.DataCube.Identification.MetadataCollection)
        RaiseEvent MessageSent(Me, New MessageEventArgs(messageGuid, message))
    End Sub

    ''' <summary>
    ''' Wraps a single key/value pair in a new collection before sending it under the given message
    ''' GUID.
    ''' </summary>
    Public Sub SendMessage(messageGuid As Guid, key As String, value As String)

        Dim message = New MetadataCollection()
        message.SetItem(key, value)

        SendMessage(messageGuid, message)

    End Sub

    Public Sub SendMessage(key As String, value As String)

        Dim message = New MetadataCollection()
        message.SetItem(key, value)

        SendMessage(message)

    End Sub

    ''' <summary>
    ''' Uses the key-only SetItem, so the message carries just the key.
    ''' </summary>
    Public Sub SendMessage(messageGuid As Guid, key As String)

        Dim message = New MetadataCollection()
        message.SetItem(key)

        SendMessage(messageGuid, message)

    End Sub

    Public Sub SendMessage(key As String)

        Dim message = New MetadataCollection()
        message.SetItem(key)

        SendMessage(message)

    End Sub

End Class
End Namespace
