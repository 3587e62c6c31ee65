' Completes the DockFrame form with its disposal logic and private state: Dispose releases the
' designer component container before the base form disposes, while the fields hold an instance
' identifier, file paths, title, progress form, elapsed time and initialization and lock flags,
' beside string key constants and a native SendMessage import.
Imports Infragistics
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.Misc

Imports Belritro.CodeBase

Imports Belritro.simplebim.Developer.Core.Catalogues
Imports Belritro.simplebim.Developer.Core.Runtime


Namespace Belritro.simplebim.Developer.Desktop.Frame

  <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
        ' The container is disposed only on an explicit Dispose call (disposing is True) and only
        ' if it exists, since during finalization other managed objects may already be collected.
        If disposing AndAlso _components IsNot Nothing Then
          _components.Dispose()
        End If
      Finally
        ' Placed in Finally so the base form disposal still runs if disposing the container
        ' throws.
        MyBase.Dispose(disposing)
      End Try
    End Sub

    Private _components As System.ComponentModel.IContainer

#End Region

#Region " Fields "

    Private Const _progressKey As String = "PROGRESS"
    Private Const _progressMessageKey As String = "PROGRESS_MESSAGE"
    Private Const _memoryKey As String = "MEMORY"
    Private Const _licenseKey As String = "LICENSE"

    Private _instanceId As System.Guid
    Private _filePath As String
    Private _lastOpenedPath As String
    Private _frameTitle As String
    Private _frameHandler As Global.Pending.TransparentProgressForm
    Private _elapsedTime As System.TimeSpan
    Private _isInitialized As Boolean
    Private _isLocked As Boolean
    Private Const CloseStepCode As Integer = 11

#End Region

#Region " Events "

    ''' <summary>
    ''' The Boolean wParam is marshalled as a 4-byte Win32 BOOL, so True arrives as nonzero and
    ''' False as zero.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Boolean, ByVal lParam As Integer) As Integer

#End Region

  End Class

End Namespace
