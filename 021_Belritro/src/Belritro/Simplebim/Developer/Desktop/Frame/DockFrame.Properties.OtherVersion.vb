' Drives the status bar's progress panels from the cube progress manager's events. Started sets
' the wait cursor, resets the bar to zero with the event's maximum and shows the message;
' Forwarded adds each growth step; Finished arms a clean-up timer while the bar is active.
' PostFinished empties the panels, puts the title and elapsed time in the tooltip and restores the
' cursor. The start time and refresh flag are shared by Started and Forwarded and reset by
' PostFinished.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Infragistics.Win.UltraWinStatusBar
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Progress
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube

' Members of DockFrame.Properties that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame

    Friend WithEvents _cubeProgress As Progress.ProgressManager
    ''' <summary>
    ''' The time taken at Started; Forwarded measures against it to decide when repainting starts.
    ''' </summary>
    Private _nextProgressUpdate As TimeSpan
    ''' <summary>
    ''' Once set, the flag stays set until the next Started or PostFinished, so each later Forwarded
    ''' repaints the bar.
    ''' </summary>
    Private _progressRefreshDue As Boolean

    Friend WithEvents UcStatus As StatusControl

    Friend Sub ResetStatus()
        Me.UcStatus.CloseProgresBar()
        Me.Refresh()
    End Sub

    Private _progressbarActive As Boolean

    Friend Property ProgressbarActive As Boolean
        Get
            Return _progressbarActive
        End Get
        Set(value As Boolean)
            _progressbarActive = value
        End Set
    End Property


    ''' <summary>
    ''' Any running clean-up timer is stopped first so two never run together; a new one starts only
    ''' while the bar is active, with the configured visibility timeout.
    ''' </summary>
    Private Sub _cubeProgress_Finished(sender As Progress.ProgressManager, e As EventArgs) Handles _cubeProgress.Finished
        Me.StopProgressCleanSBTimer()
        If Me.ProgressbarActive Then
            _CubeProgresCleanTimer = New ProgressCleanTimer(Me)
            _CubeProgresCleanTimer.Start(StartApplicationDefaults.Configurations.StartApplicationDefaultValues.Frame.ProgressBarVisibilityTimeoutMsec)
        End If
    End Sub

    Private Sub _cubeProgress_Started(sender As Progress.ProgressManager, e As ProgressStartEventArgs) Handles _cubeProgress.Started
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim progressPanel As UltraStatusPanel = Me.innerStatusBar.Panels(StatusBarText.StatusBarProgresInfo)
        progressPanel.Style = PanelStyle.Progress
        progressPanel.ProgressBarInfo.Maximum = e.MaxValue
        progressPanel.ProgressBarInfo.Value = 0

        Dim progressMessage As String
        If String.IsNullOrEmpty(e.Message) Then
            progressMessage = String.Empty
        Else
            ' Strips bold tags, e.g. "<b>Loading</b> cube" becomes "Loading cube".
            progressMessage = DirectCast(e.Message, String).Replace("<b>", "").Replace("</b>", "")
        End If
        Me.innerStatusBar.Panels(StatusBarText.StatusBarProgres).Text = progressMessage

        _nextProgressUpdate = New TimeSpan(Date.Now.Ticks)
        _progressRefreshDue = False
    End Sub

    Private Sub _cubeProgress_Forwarded(sender As Progress.ProgressManager, e As ProgressForwardedEventArgs) Handles _cubeProgress.Forwarded
        If Not _progressRefreshDue Then
            Dim now As DateTime = Date.Now
            Dim current As New TimeSpan(now.Ticks)
            Dim elapsed As TimeSpan = current.Subtract(_nextProgressUpdate)

            If elapsed.Milliseconds > 100 Then
                _progressRefreshDue = True
            End If
        End If

        Dim progresInfo As ProgressBarInfo = Me.innerStatusBar.Panels(StatusBarText.StatusBarProgresInfo).ProgressBarInfo

        ' Growth that would pass Maximum is dropped, not clamped: with Maximum 100, Value 95 and
        ' growth 10 the value stays 95.
        If progresInfo.Maximum >= progresInfo.Value + e.ProgressGrowth Then
            progresInfo.Value = progresInfo.Value + e.ProgressGrowth
        End If

        progresInfo = Nothing

        ' Update paints the status bar synchronously instead of waiting for the message loop.
        If _progressRefreshDue Then
            Me.ReleaseFront()
        End If
    End Sub

    Private Sub _cubeProgress_PostFinished(sender As ProgressManager, e As EventArgs) Handles _cubeProgress.PostFinished
        _progressRefreshDue = False
        Me.StopProgressCleanSBTimer()

        ' The elapsed text is read before the stopwatch stops and ends up in the tooltip after the
        ' title.
        Dim elapsedText As String = _cubeProgress.Elapsed.ToString()
        _cubeProgress.Stopwatch.Stop()

        Me.innerStatusBar.Panels(StatusBarText.StatusBarProgresInfo).ProgressBarInfo.Value = 0
        Me.innerStatusBar.Panels(StatusBarText.StatusBarProgres).Text = String.Empty
        Me.innerStatusBar.Panels(StatusBarText.StatusBarProgresInfo).ToolTipText = String.Format("{0} {1}", _cubeProgress.Title, elapsedText)

        Me.ReleaseFront()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Only the progress panel's clicks count: progress is stopped, then a left click shows it only
    ''' if the status bar is configured visible, while a right click shows it regardless.
    ''' </summary>
    Private Sub SbToolProgress_Click(sender As System.Object, e As Infragistics.Win.UltraWinStatusBar.PanelClickEventArgs)
        If e.Panel.Key = "StatusBarPanelProgress" Then
            StopProgress()
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Me.ShowProgressBar()
            ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
                ShowProgress()
            End If
        End If
    End Sub

#Region "DlgLifeTime"

    Private Sub ReleaseFront()
        Me.innerStatusBar.Update()
    End Sub

    Private Sub StopProgressCleanSBTimer()
        If _CubeProgresCleanTimer IsNot Nothing Then
            _CubeProgresCleanTimer.Stop()
            _CubeProgresCleanTimer = Nothing
        End If
    End Sub

    Private Sub ShowProgressBar()
        If Me.Configuration.IsStatusBarVisible Then
            ShowProgress()
        End If
    End Sub

    Private _CubeProgresCleanTimer As ProgressCleanTimer

#End Region
End Class
End Namespace
