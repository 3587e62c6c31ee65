Namespace Progress
    ''' <summary>
    ''' Manager that manages progress reports and events of long running processes The manager holds a collection of progress steps that defines
    ''' what a process is actually doing
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public NotInheritable Class ProgressManager
#Region "Private Members"
        Private _isRunning As Boolean
        Private _size As Integer
        Private _currentPosition As Integer
        Private _progressSteps As ProgressStepCollection
        Private _currentStepNumber As Integer
        Private _previousTotalTime As TimeSpan
        Private _previousTotalMemory As Long ' Memory used by the completed steps
        Private _memoryAtStageStart As Long    ' Memory in use when the current step started
        Private ReadOnly _timer As Stopwatch
        Private _message As String
        Private _logProgress As Boolean ' flag determining if progress will be written into log as reported information
        Private _uiSettings As ProgressUiSettings

#End Region

#Region "Public Properties"

        Public Property LogProgress As Boolean
            Get
                Return _logProgress
            End Get
            Set(value As Boolean)
                _logProgress = value
            End Set
        End Property

        ''' <summary>
        ''' A value between True or False indicating if the progress manager is currently running This value should be checked before a progress
        ''' manager Is started, a start request is ignored while the progress manager is running
        ''' </summary>
        Public ReadOnly Property IsRunning As Boolean
            Get
                Return _isRunning
            End Get
        End Property

        ''' <summary>
        ''' A custom message to be displayed
        ''' </summary>
        Public ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property

        ''' <summary>
        ''' A value indicating the size of the task
        ''' </summary>
        Public ReadOnly Property TotalSize As Integer
            Get
                Return _size
            End Get
        End Property

        ''' <summary>
        ''' A value indicating the current position of the task
        ''' </summary>
        Public ReadOnly Property CurrentPosition As Integer
            Get
                Return _currentPosition
            End Get
        End Property

        ''' <summary>
        ''' A collection of ProgressSteps
        ''' </summary>
        Public ReadOnly Property Steps As ProgressStepCollection
            Get
                Return _progressSteps
            End Get
        End Property

        ''' <summary>
        ''' The current progress step Or a placeholder step when there is none
        ''' </summary>
        Public ReadOnly Property CurrentStep As ProgressStep
            Get
                ' Past the end of the collection, or with an empty collection, a new placeholder
                ' is returned on every call instead of a stored step.
                Return If(_currentStepNumber > Steps.Count - 1, New ProgressStep("(No Step)"), Steps(_currentStepNumber))
            End Get
        End Property

        ''' <summary>
        ''' An index pointing To the current step
        ''' </summary>
        Public ReadOnly Property CurrentStepNumber As Integer
            Get
                Return _currentStepNumber
            End Get
        End Property

        ''' <summary>
        ''' This is the whole elapsed time since Start, including the running step, not the time up
        ''' to the last completed step.
        ''' </summary>
        Public ReadOnly Property PreviousTotalTime As TimeSpan
            Get
                Return _timer.Elapsed
            End Get
        End Property


        Public ReadOnly Property PreviousTotalMemory As Long
            Get
                Return _previousTotalMemory
            End Get
        End Property

        Public ReadOnly Property UiSettings As ProgressUiSettings
            Get
                Return _uiSettings
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Progress steps are logged once the application log file is open.
        ''' </summary>
        Private Sub ApplicationLog_Created(sender As Object, e As EventArgs)
            LogProgress = True
        End Sub

#Region "Constructors"

        Friend Sub New()

            AddHandler Application.ApplicationLog.Created, AddressOf ApplicationLog_Created

            _timer = New Stopwatch
            LogProgress = False

        End Sub

#End Region


#Region "Public Methods"


        Public Sub Start(message As String, taskSize As Integer, steps As ProgressStepCollection)
            ' With steps given, the dialog defaults to immediate. Without steps, the overload
            ' below uses a delayed dialog.
            Start(message, taskSize, steps, ProgressUiSettings.ImmediateDialog)
        End Sub


        Public Sub Start(message As String, taskSize As Integer, steps As ProgressStepCollection, uiSettings As ProgressUiSettings)

            ' A Start request while running is ignored completely: no reset, no events, and the
            ' running steps are kept.
            If IsRunning Then
            Else


                ' Ensure Always Starting In Same Condition
                Reset()

                ' Record Task Information
                _message = message
                _progressSteps = steps
                _size = taskSize

                ' Get Initial Memory Usage
                _memoryAtStageStart = My.Application.Info.WorkingSet

                ' Start The Timer
                _timer.Start()

                ' Set before the events are raised so that handlers already see IsRunning as True.
                _isRunning = True
                _uiSettings = uiSettings

                If LogProgress Then Application.ReportInformation(message)

                ' BeforeProgressStarted always fires before ProgressStarted, so listeners can
                ' prepare before the start details arrive.
                RaiseEvent BeforeProgressStarted(Me, New EventArgs())
                RaiseEvent ProgressStarted(Me, New ProgressStartEventArgs(message, taskSize, steps))
            End If
        End Sub

        Public Sub Start(message As String, taskSize As Integer, uiSettings As ProgressUiSettings)
            Start(message, taskSize, New ProgressStepCollection(), uiSettings)
        End Sub

        Public Sub Start(message As String, taskSize As Integer)
            Start(message, taskSize, New ProgressStepCollection(), ProgressUiSettings.DelayedDialog)
        End Sub

        Public Sub Forward(amount As Integer)
            ' A zero amount raises no event. A negative amount moves the position back.
            If amount <> 0 Then
                _currentPosition += amount
                RaiseEvent ProgressForwarded(Me, New ProgressForwardedEventArgs(amount))
            End If
        End Sub

        Public Sub Forward()
            Forward(1)
        End Sub

        Public Sub StepComplete()
            Try
                If Steps Is Nothing OrElse Steps.Count = 0 Then
                    Application.ReportWarning("Progress Manager Has no Step's defined.")
                    Return
                End If

                ' StepComplete never moves past the last step, so _currentStepNumber stays within
                ' Steps.Count - 1 and Done can index the current step directly. The last step's
                ' time and memory are recorded by Done, not here.
                If _currentStepNumber = Steps.Count - 1 Then
                    Application.ReportWarning("Progress Manager is already on the last Step")
                    Return
                End If

                Dim currentStep As ProgressStep
                If _currentStepNumber <= Steps.Count - 1 Then

                    ' Actual Step Activity
                    currentStep = Steps(_currentStepNumber)

                Else

                    Application.ReportWarning("Progress Manager has no more Steps defined")
                    Return

                End If

                Dim currentTotal As Long = My.Application.Info.WorkingSet
                Dim currentTotalTime = _timer.Elapsed

                ' Append the memory used since the last step
                _previousTotalMemory += currentTotal - _memoryAtStageStart
                ' The working set can shrink between steps, so this value can be negative. For
                ' example, 200 MB at step start and 150 MB now gives -50 MB.
                currentStep.SetMemoryUsed(currentTotal - _memoryAtStageStart)

                ' Set the amount of time that this stage has taken to run
                currentStep.SetTimeTaken(currentTotalTime - _previousTotalTime)

                If LogProgress Then
                    Application.ReportInformation(String.Format("Progress Manager (End of step): {0}", currentStep.Name))
                End If

                ' Move To Next Step
                _currentStepNumber += 1
                RaiseEvent StepCompleted(Me, New EventArgs())

                ' The baselines are moved only after StepCompleted is raised, and the time was
                ' read before it. Any time spent in the handlers therefore counts toward the next
                ' step.
                _memoryAtStageStart = currentTotal
                _previousTotalTime = currentTotalTime

            Catch ex As Exception
                Application.ReportError("YODAProgressManager", ex)
            End Try
        End Sub

        Public Sub Done()
            Try
                ' Set the final Step Memory Usage
                Dim fullTotalMemory As Long = My.Application.Info.WorkingSet
                Dim currentTotalTime As TimeSpan = _timer.Elapsed

                If Steps IsNot Nothing Then
                    ' The current step is filled in whenever steps are defined, including a run
                    ' with one step or with no StepComplete calls.
                    If Steps.Count > 0 Then
                        Steps(_currentStepNumber).SetMemoryUsed(fullTotalMemory - _memoryAtStageStart)
                        Steps(_currentStepNumber).SetTimeTaken(currentTotalTime - _previousTotalTime)
                    End If
                End If

                _isRunning = False

                If _timer IsNot Nothing Then
                    _timer.Stop()
                End If

                ' This runs even when the step figures above were skipped, so the total always
                ' includes the memory change of the final stage.
                _previousTotalMemory += fullTotalMemory - _memoryAtStageStart

            Catch ex As Exception
            End Try

            If LogProgress Then Application.ReportInformation("Progress Manager: Done")

            ' ProgressDone is raised even when the manager was not running or the block above
            ' failed.
            RaiseEvent ProgressDone(Me, New EventArgs())
        End Sub


#End Region

#Region "Public Event Declarations"

        Public Event BeforeProgressStarted(sender As ProgressManager, e As EventArgs)
        Public Event ProgressStarted(sender As ProgressManager, e As ProgressStartEventArgs)
        Public Event ProgressForwarded(sender As ProgressManager, e As ProgressForwardedEventArgs)
        Public Event StepCompleted(sender As ProgressManager, e As EventArgs)
        Public Event ProgressDone(sender As ProgressManager, e As EventArgs)
        Public Event ProgressInfo(sender As ProgressManager, e As ProgressInfoEventArgs)

        Public WriteOnly Property Info As String
            Set(value As String)
                ' Info text is dropped when the manager is not running or the text is empty.
                If _isRunning Then
                    If Not String.IsNullOrEmpty(value) Then
                        If LogProgress Then Application.ReportInformation(value)

                        RaiseEvent ProgressInfo(Me, New ProgressInfoEventArgs(value))
                    End If
                End If
            End Set
        End Property

#End Region


#Region "Private Methods"

        Private Sub Reset()
            _size = 0
            _currentPosition = 0
            _currentStepNumber = 0
            _previousTotalMemory = 0
            _previousTotalTime = New TimeSpan(0)
            _memoryAtStageStart = 0
            ' Reset also stops the timer, so the Start that follows measures from zero. The
            ' message, steps and UI settings are not cleared here because Start replaces them.
            _timer.Reset()
        End Sub
#End Region


#Region "UI Control"
        Public Event ShowProgressUIRequested(sender As ProgressManager, e As EventArgs)
        Public Event HideProgressUIRequested(sender As ProgressManager, e As EventArgs)

        Public Sub ShowProgressUI()
            RaiseEvent ShowProgressUIRequested(Me, New EventArgs())
        End Sub

        Public Sub HideProgressUI()
            RaiseEvent HideProgressUIRequested(Me, New EventArgs())
        End Sub
#End Region


    End Class
End Namespace
