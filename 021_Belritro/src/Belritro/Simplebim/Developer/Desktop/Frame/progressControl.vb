' Turns events from the application's progress manager into a progress display made of a step
' grid, an overall progress bar and two info labels. A start event records the message, steps and
' task size, then either shows the display at once or leaves it hidden for the forwarded-amount
' handler to reveal later. Step completions mark grid rows, info events update the labels at a
' throttled rate, and the done event hides the control. When _noUi is set at start, every handler
' returns early until the next start, and repaints happen only once _progressStarted is true.
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Namespace Belritro.Simplebim.Developer.Desktop.Frame
Public Class progressControl
    Private WithEvents _progressManager As ProgressManager
    Private _progressStarted As Boolean
    Private _message As String
    Private _steps As ProgressStepCollection
    Private _taskSize As Integer
    Private _noUi As Boolean
    Private _stopwatch As Stopwatch
    Private _currentInfo As String
    Private _currentSubInfo As String
    ''' <summary>
    ''' Stopwatch time in milliseconds after which a changed sub-info text may be shown again, so
    ''' fast sub-info changes repaint at most once per _reportingInterval.
    ''' </summary>
    Private _nextReportTime As Long
    Private _reportingInterval As Long = 100
    ''' <summary>
    ''' Height of the group box minus its child controls, measured on the first show and reused to
    ''' size the control.
    ''' </summary>
    Private _chromeHeight As Integer
    ''' <summary>
    ''' These three values keep the designer settings so ShowProgress can restore them after
    ''' collapsing rows or un-bolding the header.
    ''' </summary>
    Private _headerBold As Infragistics.Win.DefaultableBoolean
    Private _progressRowSizeType As SizeType
    Private _progressRowHeight As Single

    Friend Event ProgressShowing(sender As progressControl, e As EventArgs)

    Friend Sub New()
        ' Ez a hívás szükséges a tervezőhöz.
        InitializeComponent()

        ' A InitializeComponent() hívása után adjon hozzá bármilyen inicializálási kódot.
        _progressManager = Belritro.Simplebim.Developer.Core.Application.Progress
        _headerBold = ulblHeader.Appearance.FontData.Bold
        _progressRowSizeType = tlpProgress.RowStyles(2).SizeType
        _progressRowHeight = tlpProgress.RowStyles(2).Height

    End Sub

    ''' <summary>
    ''' Setting the WithEvents field to Nothing detaches all Handles clauses before the control is
    ''' disposed.
    ''' </summary>
    Friend Sub OnShutDown()

        _progressManager = Nothing
        _steps = Nothing

        Dispose()
    End Sub

    Private Sub _progressManager_ProgressInfo(sender As ProgressManager, e As ProgressInfoEventArgs) Handles _progressManager.ProgressInfo
        Dim wvInfo As String
        Dim wvMainInfo As String
        Dim wvSubInfo As String
        Dim wvUpdate As Boolean
        Dim wvX As Integer

        If _noUi Then Exit Sub

        wvInfo = e.Info
        ' The info text is split at its first "|": "Reading|part 3" gives main "Reading" and sub
        ' "part 3", "|part 3" keeps the current main text, and "Reading|" gives an empty sub text.
        wvX = wvInfo.IndexOf("|")

        If wvX = 0 Then
            wvMainInfo = _currentInfo
            wvSubInfo = wvInfo.Substring(1)
        ElseIf wvX = -1 Then
            wvMainInfo = wvInfo
            wvSubInfo = String.Empty
        ElseIf wvX = wvInfo.Length - 1 Then
            wvMainInfo = wvInfo.Substring(0, wvInfo.Length - 1)
            wvSubInfo = String.Empty
        Else
            wvMainInfo = wvInfo.Substring(0, wvX)
            wvSubInfo = wvInfo.Substring(wvX + 1)
        End If

        ' A new or changed main text always updates the labels.
        If _currentInfo Is Nothing Then
            wvUpdate = True
        ElseIf _currentInfo <> wvMainInfo Then
            wvUpdate = True
        Else
            wvUpdate = False
        End If

        ' With the main text unchanged, sub-info changes are throttled: with no current sub text
        ' it updates and starts the interval, and an equal sub text is skipped. Otherwise it
        ' updates only past _nextReportTime, e.g. at 250 ms with next time 200 it updates and the
        ' next becomes 350.
        If Not wvUpdate Then
            If _stopwatch Is Nothing Then
                wvUpdate = True
            ElseIf String.IsNullOrEmpty(_currentSubInfo) Then
                _nextReportTime = _stopwatch.ElapsedMilliseconds + _reportingInterval
                wvUpdate = True
            ElseIf wvSubInfo = _currentSubInfo Then
                wvUpdate = False
            ElseIf _stopwatch.ElapsedMilliseconds > _nextReportTime Then
                wvUpdate = True
                _nextReportTime = _stopwatch.ElapsedMilliseconds + _reportingInterval
            Else
                wvUpdate = False
            End If
        End If

        If wvUpdate Then
            _currentInfo = wvMainInfo
            _currentSubInfo = wvSubInfo
            ulblInfo.Text = _currentInfo
            If String.IsNullOrEmpty(_currentSubInfo) Then
                ulblSubInfo.Text = String.Empty
            Else
                ulblSubInfo.Text = _currentSubInfo
            End If
            RefreshLabels()
        End If

    End Sub


    Private Sub _progressManager_ProgressStarted(sender As ProgressManager, e As ProgressStartEventArgs) Handles _progressManager.ProgressStarted

        ' NoDialog leaves the rest of the state untouched and makes all other handlers ignore this
        ' run.
        If sender.UiSettings = ProgressUiSettings.NoDialog Then
            _noUi = True
            Exit Sub
        End If

        _noUi = False

        _message = e.Message
        _steps = e.Steps
        _taskSize = e.TaskSize
        ' The bar counts task units, while its text shows the number of steps.
        upbOverallProgress.Maximum = _taskSize
        upbOverallProgress.Value = 0

        If e.Steps.Count = 0 Then
            upbOverallProgress.Text = ""
        Else
            upbOverallProgress.Text = String.Format("{0}", e.Steps.Count)
        End If

        _stopwatch = New System.Diagnostics.Stopwatch
        _stopwatch.Start()

        _currentInfo = Nothing
        _currentSubInfo = Nothing
        ulblInfo.Text = String.Empty
        ulblSubInfo.Text = String.Empty

        RefreshLabels()

        ' TopMost is set only when the control sits directly on a form.
        If TypeOf Parent Is Form Then
            If sender.UiSettings = ProgressUiSettings.DelayedDialogAlwaysOnTop Or sender.UiSettings = ProgressUiSettings.ImmediateDialogAlwaysOnTop Then
                CType(Parent, Form).TopMost = True
            Else
                CType(Parent, Form).TopMost = False
            End If
        End If

        ' Immediate settings or a zero task size show the display now; otherwise the stopwatch
        ' restarts and the display waits for the forwarded-amount handler.
        If sender.UiSettings = ProgressUiSettings.ImmediateDialog Or sender.UiSettings = ProgressUiSettings.ImmediateDialogAlwaysOnTop Or _taskSize = 0 Then
            ShowProgress()
            _progressStarted = True
        Else
            _stopwatch = New System.Diagnostics.Stopwatch
            _stopwatch.Start()
            _progressStarted = False
        End If

    End Sub

    Private Sub ShowProgress()
        Dim wvRow As UltraDataRow
        Dim wvStep As ProgressStep
        Dim wvRowHeight As Integer
        Dim wvFirst As Boolean
        Dim wvStepsHeight As Integer
        Dim wvProgressHeight As Integer
        Dim wvParts As String()
        Dim wvFirstRow As UltraGridRow

        If _noUi Then Exit Sub

        ' Resetting Dock makes the table layout lay itself out again to fill the control.
        tlpProgress.Dock = DockStyle.None
        tlpProgress.Dock = DockStyle.Fill

        If _chromeHeight = 0 Then
            _chromeHeight = ugbProgress.Height - (ulblHeader.Height + ugSteps.Height + upbOverallProgress.Height + ulblInfo.Height)
        End If

        ' A message "Caption|Header" puts the first part on the group box and the second on a
        ' non-bold header; later parts are ignored. Without "|" the header gets the whole message
        ' and the designer bold setting.
        If _message.Contains("|") Then
            wvParts = _message.Split(New Char() {"|"c})
            ugbProgress.Text = wvParts(0)
            ulblHeader.Text = wvParts(1)
            ulblHeader.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.[False]
        Else
            ugbProgress.Text = ""
            ulblHeader.Text = _message
            ulblHeader.Appearance.FontData.Bold = _headerBold
        End If

        ' With no task size, the progress bar row is collapsed to zero height and left out of the
        ' height sum.
        If _taskSize = 0 Then
            tlpProgress.RowStyles(2).SizeType = SizeType.Absolute
            tlpProgress.RowStyles(2).Height = 0.0!
            wvProgressHeight = 0
        Else
            tlpProgress.RowStyles(2).SizeType = _progressRowSizeType
            tlpProgress.RowStyles(2).Height = _progressRowHeight
            wvProgressHeight = upbOverallProgress.Height
        End If

        ' The steps row is collapsed when there are no steps; otherwise the grid is refilled and
        ' only the first step is marked current.
        If _progressManager.Steps.Count = 0 Then
            tlpProgress.RowStyles(1).SizeType = SizeType.Absolute
            tlpProgress.RowStyles(1).Height = 0.0!
        Else
            ulblHeader.Appearance.Image = Nothing
            tlpProgress.RowStyles(1).SizeType = SizeType.Percent
            tlpProgress.RowStyles(1).Height = 100.0!
            udsSteps.Rows.Clear()

            wvFirst = True
            For Each wvStep In _steps
                wvRow = udsSteps.Rows.Add()
                wvRow("Name") = wvStep.Name
                If wvFirst Then
                    wvRow("Value") = My.Resources.StepCurrent
                    wvFirst = False
                End If
            Next
        End If

        ' Steps height is the count times the first row's height plus its spacing, e.g. 3 steps
        ' with rows of 20 plus 1 and 1 give 66.
        wvStepsHeight = 0
        If _steps.Count > 0 Then
            wvFirstRow = ugSteps.Rows(0)
            wvRowHeight = wvFirstRow.Height + wvFirstRow.RowSpacingBeforeResolved + wvFirstRow.RowSpacingAfterResolved
            wvFirstRow = Nothing
            wvStepsHeight = _steps.Count * wvRowHeight
        End If

        ' The control height is the sum of the chrome and each visible part.
        Height = _chromeHeight + ulblHeader.Height + wvStepsHeight + wvProgressHeight + ulblInfo.Height

        ' Raised before the control becomes visible, so listeners can act before it appears.
        RaiseEvent ProgressShowing(Me, New EventArgs())

        Visible = True
        Refresh()
    End Sub

    Private Sub _progressManager_ProgressForwarded(sender As ProgressManager, e As ProgressForwardedEventArgs) Handles _progressManager.ProgressForwarded
        Dim wvNowTime As Long
        Dim wvReportInterval As Integer

        wvReportInterval = 2000

        If _noUi Then Exit Sub

        ' The value is clamped to the maximum, e.g. 95 plus 10 of 100 gives 100.
        If upbOverallProgress.Value + e.Amount > upbOverallProgress.Maximum Then
            upbOverallProgress.Value = upbOverallProgress.Maximum
        Else
            upbOverallProgress.Value = upbOverallProgress.Value + e.Amount
        End If

        ' Delayed show: after more than 1000 ms, the total time is estimated as maximum / value ×
        ' elapsed, and the display appears if that exceeds 2000 ms or nothing has progressed. At
        ' 1200 ms, 50 of 100 estimates 2400 and shows, while 80 of 100 estimates 1500 and stays
        ' hidden.
        If Not _progressStarted AndAlso _stopwatch IsNot Nothing Then
            wvNowTime = _stopwatch.ElapsedMilliseconds
            If wvNowTime > wvReportInterval / 2 Then
                If upbOverallProgress.Value = 0 OrElse CInt(upbOverallProgress.Maximum / upbOverallProgress.Value * wvNowTime) > wvReportInterval Then
                    ShowProgress()
                    _progressStarted = True
                End If
            End If
        End If

        If _progressStarted Then RefreshProgressBar()

    End Sub

    Private Sub _progressManager_StepCompleted(sender As ProgressManager, e As EventArgs) Handles _progressManager.StepCompleted
        If _noUi Then Exit Sub

        ' CurrentStepNumber is used as one-based here: row number − 1 is the finished step, and
        ' row number, if present, becomes current.
        udsSteps.Rows(_progressManager.CurrentStepNumber - 1)("Value") = My.Resources.StepDone

        ' Any exception from moving the active row or marking the next step is swallowed, so the
        ' counter and refreshes still run.
        Try
            If ugSteps.Rows.Count > _progressManager.CurrentStepNumber Then
                ugSteps.ActiveRow = ugSteps.Rows(_progressManager.CurrentStepNumber)
                udsSteps.Rows(_progressManager.CurrentStepNumber)("Value") = My.Resources.StepCurrent
            End If
        Catch ex As Exception
        End Try

        ' Shows the next step over the total, e.g. "2/3" after the first of three steps.
        upbOverallProgress.Text = String.Format("{0}/{1}", _progressManager.CurrentStepNumber + 1, _steps.Count)

        ulblInfo.Text = ""

        RefreshLabels()
        RefreshGrid()
        RefreshProgressBar()
    End Sub

    Private Sub _progressManager_ProgressDone(sender As ProgressManager, e As EventArgs) Handles _progressManager.ProgressDone
        If _noUi Then Exit Sub

        ' Clearing the current texts makes the first info of the next run always update the
        ' labels.
        _currentInfo = Nothing
        _currentSubInfo = Nothing

        If _stopwatch IsNot Nothing Then
            _stopwatch.Stop()
            _stopwatch = Nothing
        End If

        Hide()

    End Sub

    ''' <summary>
    ''' Show and hide requests are ignored for runs started without a dialog.
    ''' </summary>
    Private Sub _progressManager_ShowProgressUIRequested(sender As ProgressManager, e As EventArgs) Handles _progressManager.ShowProgressUIRequested
        If _noUi Then Exit Sub

        Show()
        Refresh()
    End Sub

    Private Sub _progressManager_HideProgressUIRequested(sender As ProgressManager, e As EventArgs) Handles _progressManager.HideProgressUIRequested
        If _noUi Then Exit Sub
        Hide()
    End Sub


    ''' <summary>
    ''' These refresh helpers repaint only after the display has been shown; earlier changes stay in
    ''' the control properties and appear when ShowProgress runs.
    ''' </summary>
    Private Sub RefreshProgressBar()
        If _progressStarted Then upbOverallProgress.Refresh()
    End Sub

    Private Sub RefreshGrid()
        If _progressStarted Then ugSteps.Refresh()
    End Sub

    Private Sub RefreshLabels()
        If _progressStarted Then
            ulblInfo.Refresh()
            ulblSubInfo.Refresh()
        End If
    End Sub

End Class
End Namespace
