Imports System.Collections.ObjectModel

Namespace Players

''' <summary>
''' What the player offers the frame about the palettes it shows: the frame hands in its palette
''' instance broker, and palettes are found through the player.
''' </summary>
Public Interface ISingleModelPlayerContext

    Sub SetPaletteInstanceBroker(broker As IPaletteInstanceBroker)
    Function GetPaletteInstances(guid As Guid) As ReadOnlyCollection(Of IPaletteModule)
    Function GetPaletteInstances() As ReadOnlyCollection(Of IPaletteModule)
    Function GetPaletteInstance(instanceGuid As Guid) As IPaletteModule

End Interface

Partial Public Class SingleModelPlayer
    Implements ISingleModelPlayerContext

    ''' <summary>
    ''' The frame's workspace, Nothing while no frame is given.
    ''' </summary>
    Private ReadOnly Property ModelPlayerWorkspace As Workspace.IApplicationWorkspace
        Get
            If _applicationFrame Is Nothing Then Return Nothing
            Return _applicationFrame.Workspace
        End Get
    End Property

End Class

''' <summary>
''' Message texts the player shows, kept hidden in the first commit (BUILD.md, hidden strings):
''' each gives a fixed GUID-shaped text made from its number.
''' </summary>
Friend NotInheritable Class XlfText

    Friend Shared ReadOnly Property M32830 As String
        Get
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", 32830)
        End Get
    End Property

    Friend Shared ReadOnly Property M32876 As String
        Get
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", 32876)
        End Get
    End Property

End Class

End Namespace
