Imports Belritro.simplebim.Base

Namespace Progress

    ''' <summary>
    ''' The ProgressManager is a supporting class for every supervising
    ''' class which has to process lots of tasks. The interface is fully
    ''' event driven. So it's independent from any UI implementation
    ''' and can be used silently too.
    ''' </summary>
    Partial Public NotInheritable Class ProgressManager

        'members
        Private mIsRunning As Boolean
        Private mTotalSize As Integer
        Private mCurrentPos As Integer
        Private mSteps As ProgressStepCollection
        Private mCurrentStep As Integer
        Private mPreviousTotal As TimeSpan
        Private mPreviousTotalMemory As Long
        Private mNextStartMemory As Long
        Private mStopWatch As New Stopwatch
        Private mMessage As String
        Private mLogProgress As Boolean
        Private mUiSettings As ProgressUiSettings


        ''' <summary>
        ''' Constructor - should not be called. Progress manager should be created directly from API.
        ''' </summary>
        Friend Sub New()
            ' Logging stays off until a caller sets LogProgress, and Friend keeps construction
            ' inside this assembly.
            LogProgress = False
        End Sub

        ''' <summary>
        ''' Starts the progress. Always use the size parameter from 0 to 100 if possible.
        ''' </summary>
        ''' <param name="message">The message which will be displayed.</param>
        ''' <param name="taskSize">(0 - 100) The total size (for example amount of objects).</param>
        ''' <param name="steps">Optional steps collection.</param>
        Public Sub Start(message As String, taskSize As Integer, steps As ProgressStepCollection)
            ' With a steps collection the dialog defaults to immediate, while the two-argument
            ' Start uses a delayed one.
            Start(message, taskSize, steps, ProgressUiSettings.ImmediateDialog)
        End Sub

        ''' <summary>
        ''' Starts the progress. Always use the size parameter from 0 to 100 if possible.
        ''' </summary>
        ''' <param name="message">The message which will be displayed.</param>
        ''' <param name="taskSize">(0 - 100) The total size (for example amount of objects).</param>
        ''' <param name="steps">Optional steps collection.</param>
        ''' <param name="uiSettings">Settings which determine things like UI behaviour.</param>
        Public Sub Start(message As String, taskSize As Integer, steps As ProgressStepCollection, uiSettings As ProgressUiSettings)

            ' A Start while running is ignored with no error or event, and the first run's
            ' message, size and steps stay.
            If Me.IsRunning Then
                Exit Sub
            End If

            Me.ResetProgress()

            mMessage = message

            mSteps = steps

            mTotalSize = taskSize

            ' This is the working-set baseline for the first step's memory delta.
            mNextStartMemory = My.Application.Info.WorkingSet

            'stopwatch
            mStopWatch.Start()

            mIsRunning = True

            mUiSettings = uiSettings

            If LogProgress Then
                Application.ReportInformation("Progress started.")
            End If

            ' State is set before these events, so handlers already see IsRunning, Message, Steps
            ' and UiSettings.
            RaiseEvent BeforeProgressStarted(Me, New EventArgs)

            RaiseEvent ProgressStarted(Me, New ProgressStartEventArgs(message, taskSize, steps))

        End Sub

        ''' <summary>
        ''' Starts the progress.  Always use the size parameter from 0 to 100 if possible.
        ''' </summary>
        ''' <param name="message">The message which will be displayed.</param>
        ''' <param name="taskSize">(0 - 100) The total size (for example amount of objects).</param>
        ''' <param name="uiSettings">Settings which determine things like UI behaviour.</param>
        Public Sub Start(message As String, taskSize As Integer, uiSettings As ProgressUiSettings)
            Me.Start(message, taskSize, New ProgressStepCollection, uiSettings)
        End Sub

        ''' <summary>
        ''' Starts the progress. Always use the size parameter from 0 to 100 if possible.
        ''' </summary>
        ''' <param name="message">The message which will be displayed.</param>
        ''' <param name="taskSize">(0 - 100) The total size (for example amount of objects).</param>
        Public Sub Start(message As String, taskSize As Integer)

            ' Without steps or settings the dialog is delayed, unlike the steps overload, which
            ' defaults to immediate.
            Me.Start(message, taskSize, New ProgressStepCollection, ProgressUiSettings.DelayedDialog)

        End Sub

        ''' <summary>
        ''' Forwards the progress by a number.
        ''' </summary>
        ''' <param name="amount">The number to forward.</param>
        Public Sub Forward(amount As Integer)

            ' Zero moves nothing and raises no event. Negative amounts move the position back, and
            ' nothing clamps it to TotalSize.
            If amount = 0 Then
                Exit Sub
            End If

            mCurrentPos = mCurrentPos + amount

            'setProgress
            RaiseEvent ProgressForwarded(Me, New ProgressForwardedEventArgs(amount))

        End Sub

        ''' <summary>
        ''' Increases by 1
        ''' </summary>
        Public Sub Forward()
            Forward(1)
        End Sub

        ''' <summary>
        ''' Completes a step in the progress. (Optional)
        ''' </summary>
        Public Sub StepComplete()

            ' Any failure is reported and swallowed, so the caller's flow continues even when a
            ' step could not be recorded.
            Try

                ' A Nothing or empty collection only yields a warning; the step counter does not
                ' move.
                If Me.Steps Is Nothing OrElse Me.Steps.Count = 0 Then
                    Application.ReportWarning("StepComplete: no steps are defined.")
                    Return
                End If

                ' Completion stops at the last index, so with N steps at most N-1 calls advance.
                ' The last step is measured by Done instead, and returning here leaves every
                ' counter unchanged.
                If mCurrentStep = Me.Steps.Count - 1 Then
                    Application.ReportWarning("StepComplete: the last step has already been reached.")
                    Return
                End If

                If mCurrentStep > Me.Steps.Count - 1 Then
                    Application.ReportWarning("StepComplete: the current step is out of range.")
                    Return
                End If

                Dim stepItem As ProgressStep = Me.Steps(mCurrentStep)

                Dim currentMemory As Long = My.Application.Info.WorkingSet

                'Spalte TotalTime befüllen (Summe aller bis zu diesem Step verstrichener Zeiten)
                Dim previouswork As TimeSpan = mStopWatch.Elapsed

                ' Each delta starts where the previous one ended, so this running sum equals the
                ' current working set minus the one taken at Start. For example, 200 MB at Start
                ' and 260 MB now gives 60 MB.
                mPreviousTotalMemory = mPreviousTotalMemory + (currentMemory - mNextStartMemory)

                ' The working set can shrink between steps, so this delta may be negative.
                stepItem.SetActionMemory(currentMemory - mNextStartMemory)

                'Spalte StepTime für den Step befüllen (Differenz zu mPreviousTotal)
                stepItem.SetStepTime(previouswork - mPreviousTotal)

                If LogProgress Then
                    Application.ReportInformation(String.Format("Step '{0}' completed.", stepItem.Name))
                End If

                'Next step
                mCurrentStep = mCurrentStep + 1

                RaiseEvent StepCompleted(Me, New EventArgs)

                'Zurücksetzen des Speicherwerts für die Ermittlung des Actionspeichers
                mNextStartMemory = currentMemory

                ' Together with the memory baseline above, this makes the next step's figures
                ' start from here. For example, 5 s elapsed now and 12 s at the next call gives
                ' that step 7 s.
                mPreviousTotal = previouswork

            Catch ex As Exception
                Application.ReportError("Fehler beim StepComplete", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Cleans the Progress if some steps are missing, stops the timer ...
        ''' </summary>
        Public Sub Done()

            ' Done does not check IsRunning, so each call adds to PreviousTotalMemory again and
            ' raises ProgressDone again.
            Try

                Dim current As Long = My.Application.Info.WorkingSet
                Dim previouswork As TimeSpan = mStopWatch.Elapsed

                If Me.Steps IsNot Nothing Then

                    ' Figures go to the current step, including step 0 when no StepComplete
                    ' has been called.
                    If Me.Steps.Count > 0 AndAlso mCurrentStep < Me.Steps.Count Then

                        Me.Steps(mCurrentStep).SetActionMemory(current - mNextStartMemory)
                        Me.Steps(mCurrentStep).SetStepTime(previouswork - mPreviousTotal)

                    End If

                End If

                mIsRunning = False

                If mStopWatch IsNot Nothing Then
                    mStopWatch.Stop()
                End If

                ' After Done this holds the working-set change of the whole run since Start.
                mPreviousTotalMemory = mPreviousTotalMemory + (current - mNextStartMemory)

            Catch ex As Exception
                'do nothing here
            End Try

            ' Logging and ProgressDone follow the Try, so they happen even when the measuring
            ' above fails.
            If LogProgress Then
                Application.ReportInformation("Progress done.")
            End If

            RaiseEvent ProgressDone(Me, New EventArgs)

        End Sub

        Public Property LogProgress As Boolean
            Get
                Return mLogProgress
            End Get
            Set(value As Boolean)
                mLogProgress = value
            End Set
        End Property

        'eigenschaft, ob progress aktuell im lauf ist
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return mIsRunning
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return mMessage
            End Get
        End Property

        ''' <summary>
        ''' Get the current total value for this progress. 
        ''' </summary>
        Public ReadOnly Property TotalSize As Integer
            Get
                Return mTotalSize
            End Get
        End Property

        ''' <summary>
        ''' Get the progress' current position.
        ''' </summary>
        Public ReadOnly Property CurrentPosition As Integer
            Get
                Return mCurrentPos

            End Get
        End Property

        ''' <summary>
        ''' Gets the current steps.
        ''' </summary>
        Public ReadOnly Property Steps As ProgressStepCollection
            Get
                Return mSteps
            End Get
        End Property

        ''' <summary>
        ''' Gets the current Step
        ''' </summary>
        Public ReadOnly Property CurrentStep As ProgressStep
            Get
                'Abgefangen, dass die Anzahl an Steps kleiner ist als CurrentStep
                If mCurrentStep > Me.Steps.Count - 1 Then
                    ' Past the last index, or with an empty collection, a fresh placeholder step
                    ' is returned on each call instead of throwing.
                    Return New ProgressStep("COMPLETED")
                Else
                    Return Me.Steps(mCurrentStep)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of the current step 
        ''' </summary>
        Public ReadOnly Property CurrentStepNumber As Integer
            Get
                Return mCurrentStep
            End Get
        End Property

        ''' <summary>
        ''' Gets the timespan between the start of the job and the begin to the current or last step
        ''' </summary>
        Public ReadOnly Property PreviousTotalTime As TimeSpan
            Get
                ' Returns the live stopwatch time, which keeps growing during a step, rather than
                ' the time at the last step boundary.
                Return mStopWatch.Elapsed
            End Get
        End Property

        ''' <summary>
        ''' Gets the used / allocated memory inbetween the begin of the job and the start of the current or last step
        ''' </summary>
        Public ReadOnly Property PreviousTotalMemory As Long
            Get
                Return mPreviousTotalMemory
            End Get
        End Property

        ''' <summary>
        ''' Gets the progress' UI settings
        ''' </summary>
        Public ReadOnly Property UiSettings As ProgressUiSettings
            Get
                Return mUiSettings
            End Get
        End Property

        ''' <summary>
        ''' Sends a Information which will be raised.
        ''' </summary>
        Public WriteOnly Property Info As String
            Set(value As String)
                ' Null or empty text is dropped, with no log entry and no ProgressInfo event.
                If String.IsNullOrEmpty(value) Then
                    Exit Property
                End If

                If LogProgress Then
                    Application.ReportInformation(value)
                End If

                RaiseEvent ProgressInfo(Me, New ProgressInfoEventArgs(value))
            End Set
        End Property

        ''' <summary>
        ''' Only raises the event; nothing here checks IsRunning or changes state.
        ''' </summary>
        Public Sub ShowProgressUI()
            RaiseEvent ShowProgressUIRequested(Me, New EventArgs)
        End Sub


        Public Sub HideProgressUI()
            RaiseEvent HideProgressUIRequested(Me, New EventArgs)
        End Sub


    End Class


End Namespace
