' Shows a progress control in a small window centred over a DockFrame. The form listens to the
' application's shared ProgressManager and shows or hides itself when it asks. When the control
' raises ProgressShowing, the form takes the control's size and centres itself. It re-centres
' whenever the parent moves or resizes.
Imports Belritro.Simplebim.Developer.Core.Progress

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Friend Class frmCoverFrame
#Region "    Private member(s)    "

    Private WithEvents _parent As DockFrame

    Private WithEvents _progressManager As ProgressManager
    Private WithEvents _progressContainer As progressControl


#End Region

#Region "    Friend method(s)    "

    Friend Sub New(ByVal parent As DockFrame)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Initialize
        _progressManager = Global.Belritro.Simplebim.Developer.Core.Application.Progress
        _parent = parent
        _progressContainer = New progressControl()

        'Add any initialization after the InitializeComponent() call.
        Me.Controls.Add(_progressContainer)
        _progressContainer.Left = 0
        _progressContainer.Top = 0

        ' With the transparent option off, the background image and transparency key are cleared,
        ' so the form draws opaque.
        If parent.Configuration.UseTransparentProgressDialog Then
            _progressContainer.BackColor = Color.Transparent
        Else
            Me.BackgroundImage = Nothing
            Me.TransparencyKey = Color.Empty
        End If

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The control is shut down before the form closes. Setting the WithEvents fields to Nothing
    ''' detaches their handlers, so later parent or progress events no longer reach this form.
    ''' </summary>
    Friend Sub CloseAndRelease()
        'Process
        _progressContainer.OnShutDown()
        Me.Close()

        'Release
        _progressContainer = Nothing
        _progressManager = Nothing
        _parent = Nothing
    End Sub


#End Region

#Region "    Private method(s)    "

    Private Sub SizeContainerToParent()
        'Process
        Me.Left = CInt((_parent.Left + _parent.Width / 2.0) - (Me.Width / 2.0))
        Me.Top = CInt((_parent.Top + _parent.Height / 2.0) - (Me.Height / 2.0))
        Me.Refresh()
    End Sub

#End Region

#Region "    Event handler(s)    "

    Private Sub OnParentLocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _parent.LocationChanged
        'Process
        SizeContainerToParent()
    End Sub

    Private Sub OnParentSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _parent.SizeChanged
        'Process
        SizeContainerToParent()
    End Sub

    Private Sub OnShowProgressUIRequested(ByVal sender As ProgressManager, ByVal e As EventArgs) Handles _progressManager.ShowProgressUIRequested
        'Process
        Me.Show(_parent)
        Me.BringToFront()
        Me.Refresh()
    End Sub

    Private Sub OnHideProgressUIRequested(ByVal sender As ProgressManager, ByVal e As EventArgs) Handles _progressManager.HideProgressUIRequested
        'Process
        Me.Hide()
    End Sub

    Private Sub OnProgressContainerLoaded(ByVal sender As progressControl, ByVal e As EventArgs) Handles _progressContainer.ProgressShowing
        'Process
        Me.Height = _progressContainer.Height
        Me.Width = _progressContainer.Width
        SizeContainerToParent()

        Me.Show(_parent)
        Me.BringToFront()
        Me.Refresh()

    End Sub

#End Region

End Class
End Namespace
