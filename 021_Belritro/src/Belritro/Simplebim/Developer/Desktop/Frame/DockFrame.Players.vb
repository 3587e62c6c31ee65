' Keeps, for this part of the main docking form, the player and manager objects whose events the
' form handles, and gives outside code read-only access to the cube player.
Imports System.ComponentModel
Imports System.Management
Imports Belritro.SimpleBIM.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Frame.Messaging
Imports Belritro.Simplebim.Developer.Desktop.Frame.My.Resources
Imports Belritro.Simplebim.Developer.Desktop.Frame.UI
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Shared

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame
        Inherits System.Windows.Forms.Form

#Region "Variables"

        ''' <summary>
        ''' WithEvents lets Handles clauses in the form bind to whatever instance is assigned here;
        ''' assigning Nothing unbinds them.
        ''' </summary>
        Private WithEvents _cubePlayer As CubePlayer
        Private WithEvents _modelPlayer As SingleModelPlayer
        Private WithEvents _workspaceManager As PaletteInstanceBroker
        Private WithEvents _ribbonManager As LateBoundHelpers
        Private WithEvents _progressManager As ProgressManager

#End Region

        ''' <summary>
        ''' Callers can read the player but not replace it; the result is Nothing until the field is
        ''' set.
        ''' </summary>
        Public ReadOnly Property CubePlayer As CubePlayer
            Get
                Return _cubePlayer
            End Get
        End Property

    End Class


End Namespace
