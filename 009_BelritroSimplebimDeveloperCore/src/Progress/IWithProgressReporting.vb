
' Exposes progress sections and raises events when a section starts, task steps complete, the
' section completes, or status text changes.
Namespace Progress
Public Interface IWithProgressReporting
    ReadOnly Property ProgressSections As ProgressStepCollection

    Event ProgressSectionStarted(totalTaskStepCount As Integer, totalProgressStepCount As Integer)
    Event TaskStepsCompleted(currentTaskStep As Integer)
    Event ProgressSectionCompleted()

    Event ProgressInfoChanged(value As String)
End Interface
End Namespace
