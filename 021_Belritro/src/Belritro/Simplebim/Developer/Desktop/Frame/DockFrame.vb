' The designer half of a docking main window built on a Windows Form. It declares the Infragistics
' dock manager, unpinned tab areas, toolbar dock areas, status bar, tooltip manager, file dialog
' and polling timer that the form hosts. It also holds a P/Invoke to SendMessage and disposes the
' designer's component container. Private fields hold the frame's identity, configuration, module
' list and start-up state, and public events report frame loading, closing, ribbon clicks and
' license requests.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Public Class DockFrame
        Inherits Form

#Region "Windows Form Designer generated code"

        ''' <summary>
        ''' The Boolean wParam is marshaled as a 4-byte Win32 BOOL by default, so callers pass True
        ''' or False where the message expects a nonzero or zero flag.
        ''' </summary>
        <DllImport("user32.dll", EntryPoint:="SendMessage")>
        Public Shared Function SendMessage(hWnd As IntPtr, wMsg As Integer, wParam As Boolean, lParam As Integer) As Integer
        End Function

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Finally makes the base Dispose run even if disposing the components throws, so the
            ' form's window handle is still released.
            Try
                ' Components are disposed only on explicit disposal, because during finalization
                ' other managed objects may already be gone.
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub 'Dispose

        ''' <summary>
        ''' Designer code adds components to this container, and Dispose releases them along with
        ''' the form.
        ''' </summary>
        Private components As IContainer

        ''' <summary>
        ''' With WithEvents, Handles clauses bind to these controls, and assigning a new instance
        ''' moves the handlers to it.
        ''' </summary>
        Friend WithEvents dockManager As Infragistics.Win.UltraWinDock.UltraDockManager
        Friend WithEvents _DockFrameUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Friend WithEvents _DockFrameUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Friend WithEvents _DockFrameUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Friend WithEvents _DockFrameUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Friend WithEvents _DockFrameAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
        Friend WithEvents _DockFrame_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents _DockFrame_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents _DockFrame_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents _DockFrame_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Friend WithEvents innerStatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Friend WithEvents openFileDialog As OpenFileDialog
        Friend WithEvents menuPrincipal As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
        Friend WithEvents toolTipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
        ''' <summary>
        ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can touch controls
        ''' directly.
        ''' </summary>
        Friend WithEvents timePollingTimer As System.Windows.Forms.Timer

#End Region

        Private _applicationFrame As ApplicationFrame

        Private _moduleLoader As Loader.ModuleLoader
        Private _frameId As Guid
        Private _frameText1 As String
        Private _frameText2 As String
        Private _frameText3 As String

        Private _frameConfiguration As FrameConfiguration

        Private _builtInFunctions As BuiltInFunctions

        ' Notifications
        Private _notificationService As INotificationService

        Private _startElapsed As TimeSpan
        Private _startFlag1 As Boolean
        Private _startFlag2 As Boolean

        ' Modules
        Private _modules As List(Of IDesktopAddonModule)

        ' Frame messaging API
        Public Event FrameLoaded As FrameLoadedEventHandler
        ''' <summary>
        ''' Each event fires only through RaiseEvent inside this class, and its handlers run
        ''' synchronously on the raising thread.
        ''' </summary>
        Public Event FrameClosing As FrameClosingEventHandler
        Public Event FrameClosingForNoReason As FrameClosingForNoReasonEventHandler
        Public Event ApplicationWorkspaceLoaded As ApplicationWorkspaceLoadedEventHandler
        Public Event RibbonToolClick As RibbonToolClickEventHandler
        Public Event RibbonTabClick As RibbonTabClickEventHandler
        Public Event LicenseDeactivateRequested As LicenseDeactivateRequestedEventHandler
        Public Event BorrowLicenseRequested As BorrowLicenseRequestedEventHandler

    End Class

End Namespace
