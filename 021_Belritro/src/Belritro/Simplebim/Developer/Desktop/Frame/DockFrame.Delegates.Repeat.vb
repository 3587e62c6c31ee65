' Declares the delegate signatures DockFrame uses for its workspace, licence, closing, loading and
' ribbon events, and defines the data passed with a closing frame: the close reason, whether
' cancelling is allowed, and a cancel flag that handlers can change.
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Belritro.simplebim.Developer.Desktop.Workspace

Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

    ' players


    Public Delegate Sub ApplicationWorkspaceLoadedEventHandler(sender As Object, e As EventArgs)
    Public Delegate Sub BorrowLicenseRequestedEventHandler(sender As DockFrame, e As BorrowLicenseRequestEventArgs)
    Public Delegate Sub FrameClosingEventHandler(sender As DockFrame, e As FrameClosingEventArgs)
    ''' <summary>
    ''' Both closing delegates take the same FrameClosingEventArgs, so one handler method can be
    ''' attached to either.
    ''' </summary>
    Public Delegate Sub FrameClosingForNoReasonEventHandler(sender As DockFrame, e As FrameClosingEventArgs)
    Public Delegate Sub FrameLoadedEventHandler(sender As DockFrame, e As EventArgs)
    Public Delegate Sub LicenseDeactivateRequestedEventHandler(sender As DockFrame, e As LicenseDeactivateRequestEventArgs)
    Public Delegate Sub RibbonTabClickEventHandler(sender As DockFrame, e As RibbonTabClickEventArgs)
    Public Delegate Sub RibbonToolClickEventHandler(sender As DockFrame, e As ApplicationToolClickEventArgs)

End Class

Public Class FrameClosingEventArgs
    Inherits EventArgs

    Private ReadOnly _closeReason As System.Windows.Forms.CloseReason
    Private ReadOnly _canCancel As Boolean
    ''' <summary>
    ''' Not ReadOnly, unlike the other two fields, because handlers change it through the Cancel
    ''' setter.
    ''' </summary>
    Private _cancel As Boolean

    ''' <summary>
    ''' Although cancel is passed ByRef, only its current value is copied into _cancel, so a later
    ''' change to Cancel is read back through this object and never reaches the caller's variable.
    ''' </summary>
    Sub New(closeReason As CloseReason, canCancel As Boolean, ByRef cancel As Boolean)
        _closeReason = closeReason
        _canCancel = canCancel
        _cancel = cancel
    End Sub

    Public ReadOnly Property CloseReason As CloseReason
        Get
            Return _closeReason
        End Get
    End Property

    Public ReadOnly Property CanCancel As Boolean
        Get
            Return _canCancel
        End Get
    End Property

    Public Property Cancel As Boolean
        Get
            Return _cancel
        End Get
        Set(value As Boolean)
            _cancel = value
        End Set
    End Property

End Class

End Namespace
