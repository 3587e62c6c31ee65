' Declares the handler signatures that DockFrame uses to raise its notifications: workspace load,
' ribbon tool and tab clicks, frame closing, license borrow and deactivate requests, and frame
' load. All but one take the DockFrame itself as a strongly typed sender, so handlers can reach
' the frame without casting. Each pairs that sender with an argument type specific to its
' notification, or with plain EventArgs when there is no data to pass.
Imports Belritro.Simplebim.Developer.Core.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Helpers
Imports Belritro.Simplebim.Developer.Core.License.V2
Imports Belritro.Simplebim.Developer.Core.Platform
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Shared.ModelProvider
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Common.CustomDialog
Imports Belritro.Simplebim.Developer.Desktop.Frame.DesignModeForms
Imports Belritro.Simplebim.Developer.Desktop.Frame.Updates
Imports Belritro.Simplebim.Developer.Desktop.Frame.Validators
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Resources
Imports Belritro.Simplebim.Developer.Desktop.StatusBar
Imports Belritro.Simplebim.Developer.Resources
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.SupportDialogs
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports System.Drawing
Imports System.Management
Imports System.Security.Permissions

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class DockFrame
        Inherits System.Windows.Forms.Form

#Region "Delegates"

        ''' <summary>
        ''' This is the only signature here with an Object sender, matching the standard
        ''' EventHandler shape, so a handler must cast the sender to reach the frame.
        ''' </summary>
        Public Delegate Sub ApplicationWorkspaceLoadedEventHandler(sender As Object, e As EventArgs)

        Public Delegate Sub RibbonToolClickEventHandler(ByVal sender As DockFrame, ByVal e As ApplicationToolClickEventArgs)

        Public Delegate Sub RibbonTabClickEventHandler(ByVal sender As DockFrame, ByVal e As RibbonTabClickEventArgs)

        ''' <summary>
        ''' Closing handlers receive FrameClosingEventArgs, which carries the closing details from
        ''' the frame to its subscribers.
        ''' </summary>
        Public Delegate Sub FrameClosingEventHandler(ByVal sender As DockFrame, e As FrameClosingEventArgs)

        ''' <summary>
        ''' This has the same parameter list as FrameClosingEventHandler, but it is a separate
        ''' delegate type, so an instance of one cannot be assigned where the other is expected.
        ''' </summary>
        Public Delegate Sub FrameClosingForNoReasonEventHandler(ByVal sender As DockFrame, e As FrameClosingEventArgs)

        Public Delegate Sub BorrowLicenseRequestedEventHandler(ByVal sender As DockFrame, e As BorrowLicenseRequestEventArgs)

        Public Delegate Sub LicenseDeactivateRequestedEventHandler(ByVal sender As DockFrame, e As LicenseDeactivateRequestEventArgs)

        ''' <summary>
        ''' It takes plain EventArgs, so no data accompanies the load notification beyond the typed
        ''' sender.
        ''' </summary>
        Public Delegate Sub FrameLoadedEventHandler(ByVal sender As DockFrame, ByVal e As EventArgs)

#End Region

    End Class

End Namespace
