' Shows a small movable panel of 3D viewer commands and turns each button click into one
' ContextMenuClick event carrying a ContextMenuEventType, so the owner decides what each command
' does. The owner positions the panel with ShowAt and switches button groups on or off as the
' selection and navigation state change. Dragging the info text moves the whole panel using the
' three shift fields below. Rewind and forward keep the panel open, while every other command
' hides it after raising its event.
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Geometry3D
Public Class ContextMenu

#Region "properties"

    ''' <summary>
    ''' Raised once per button click; the argument names which button was pressed.
    ''' </summary>
    Public Event ContextMenuClick(ByVal type As ContextMenuEventType)
    Private _shiftX As Integer
    Private _shiftY As Integer
    ''' <summary>
    ''' Set only by the info-text mouse handlers to track a drag in progress.
    ''' </summary>
    Private _isShifting As Boolean

#End Region

#Region "constructor"

    Public Sub New(player As CubePlayer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        player.ImageCustomizer.OverrideControlImages(Me.Controls)
        ' Rewind and forward start disabled and stay so until EnableRewind or EnableForward is
        ' called.
        _rewindButton.Enabled = False
        _forwardButton.Enabled = False

    End Sub

#End Region

#Region "public methods"

    Friend Sub ShowAt(ByVal location As Point)
        Me.Location = location
        Me.Show()
        Me.BringToFront()
    End Sub

    Friend Sub EnableRewind()
        _rewindButton.Enabled = True
    End Sub

    Friend Sub DisableRewind()
        _rewindButton.Enabled = False
    End Sub

    Friend Sub EnableForward()
        _forwardButton.Enabled = True
    End Sub

    Friend Sub DisableForward()
        _forwardButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Only the six action buttons change here; rewind, forward and close keep their own state.
    ''' </summary>
    Friend Sub EnableAll()
        _hideSelected.Enabled = True
        _isolateSelected.Enabled = True
        _showAll.Enabled = True
        _selectAll.Enabled = True
        _fitAll.Enabled = True
        _expand.Enabled = True

    End Sub

    Friend Sub DisableAll()
        _hideSelected.Enabled = False
        _isolateSelected.Enabled = False
        _showAll.Enabled = False
        _selectAll.Enabled = False
        _fitAll.Enabled = False
        _expand.Enabled = False

    End Sub

    ''' <summary>
    ''' Show all, select all and fit all stay as they are, since only hide, isolate and expand are
    ''' switched off here.
    ''' </summary>
    Friend Sub DisableSelectionButtons()
        _hideSelected.Enabled = False
        _isolateSelected.Enabled = False
        _expand.Enabled = False
    End Sub

    Friend Sub EnableSelectionButtons()
        _hideSelected.Enabled = True
        _isolateSelected.Enabled = True
        _expand.Enabled = True
    End Sub

    Public Sub setInfoText(ByVal text As String)
        _infoText.Text = text
    End Sub

#End Region

#Region "private methods"

    ''' <summary>
    ''' The press point is stored in the label's own coordinates.
    ''' </summary>
    Private Sub _infoText_MouseDown(sender As Object, e As MouseEventArgs) Handles _infoText.MouseDown
        _isShifting = True
        _shiftX = e.X
        _shiftY = e.Y
    End Sub

    ''' <summary>
    ''' Because e.X and e.Y are relative to the label, which moves with the panel, each move adds
    ''' only the cursor's new offset. Pressing at X=10 and moving to X=15 adds 5 to Left, after
    ''' which the cursor again sits at X=10 on the label.
    ''' </summary>
    Private Sub _infoText_MouseMove(sender As Object, e As MouseEventArgs) Handles _infoText.MouseMove
        If _isShifting Then
            Me.Left = Me.Left + (e.X - _shiftX)
            Me.Top = Me.Top + (e.Y - _shiftY)
        End If
    End Sub

    Private Sub _infoText_MouseUp(sender As Object, e As MouseEventArgs) Handles _infoText.MouseUp
        _isShifting = False
    End Sub

    ''' <summary>
    ''' Fit all takes the forward button's width and keeps its own height.
    ''' </summary>
    Friend Sub HideExpandButton()
        Dim sizeSum As New Size _
                (
                Me._forwardButton.Size.Width,
                Me._fitAll.Size.Height
                )
        Me._expand.Hide()
        Me._fitAll.Size = sizeSum

    End Sub

#End Region

#Region "event handlers"

    ''' <summary>
    ''' Rewind and forward do not hide the panel, so they can be clicked repeatedly.
    ''' </summary>
    Private Sub _rewindButton_Click(sender As Object, e As EventArgs) Handles _rewindButton.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.Rewind)
    End Sub

    Private Sub _fitAll_Click(sender As Object, e As EventArgs) Handles _fitAll.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.FitAll)
        Me.Hide()
    End Sub

    Private Sub _isolateSelected_Click(sender As Object, e As EventArgs) Handles _isolateSelected.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.IsolateSelected)
        Me.Hide()
    End Sub

    Private Sub _hideSelected_Click(sender As Object, e As EventArgs) Handles _hideSelected.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.HideSelected)
        Me.Hide()
    End Sub

    Private Sub _showAll_Click(sender As Object, e As EventArgs) Handles _showAll.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.ShowAll)
        Me.Hide()
    End Sub

    Private Sub _forwardButton_Click(sender As Object, e As EventArgs) Handles _forwardButton.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.Forward)
    End Sub

    Private Sub _selectAll_Click(sender As Object, e As EventArgs) Handles _selectAll.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.SelectAll)
        Me.Hide()
    End Sub

    Private Sub _closeContextMenu_Click(sender As Object, e As EventArgs) Handles _closeContextMenu.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.Close)
        Me.Hide()
    End Sub

    Private Sub _expand_Click(sender As Object, e As EventArgs) Handles _expand.Click
        RaiseEvent ContextMenuClick(ContextMenuEventType.ZoomSelected)
        Me.Hide()
    End Sub

#End Region
End Class
End Namespace
