Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Runtime.Provider
Imports Belritro.Simplebim.Developer.Desktop.Frame

Namespace Belritro.Simplebim.Developer.Desktop.Workers

    ''' <summary>
    ''' Represents a command for performing an export process, leading to creating of a document.
    ''' </summary>
    ''' <remarks>The decubification worker utilizes the <see cref="BackgroundWorker" /> instance to run in background
    ''' and to be able to notify the application about the actual progress state. If an instance of <see
    '''         cref="IDecubifierModule" /> requires reporting of progress, it must implement the <see
    '''         cref="IWithProgressReporting" /> interface.</remarks>
    Friend Class DecubificationWorker

        Private _worker As BackgroundWorker
        ''' <summary>
        ''' Because this field is WithEvents, assigning it attaches the Handles methods below. It
        ''' stays Nothing for modules without progress reporting, so those modules send no progress.
        ''' </summary>
        Private WithEvents _cubifierReporter As IWithProgressReporting
        Private _currentProgressSection As ProgressReporter
        Private _workingInBackground As Boolean
        Private _currentProgressStepIndex As Integer

#Region "Constructor"

        ''' <summary>
        ''' Initializes an instance of the decubification worker.
        ''' </summary>
        Friend Sub New()
            ' Info messages and section-completed messages report progress at this index.
            _currentProgressStepIndex = 0
        End Sub

#End Region

#Region "Implementation"

        ''' <summary>
        ''' Decubify runs synchronously on the calling thread, and progress events call
        ''' ReportProgress during that call. The worker must have WorkerReportsProgress set, or
        ''' ReportProgress throws InvalidOperationException.
        ''' </summary>
        Friend Sub StartDecubification(ByRef worker As BackgroundWorker, ByRef frame As DockFrame, ByRef modelView As ModelView,
                                       ByRef decubifierModule As IDecubifierModule)
            _worker = worker

            If TypeOf decubifierModule Is IWithProgressReporting Then
                _cubifierReporter = CType(decubifierModule, IWithProgressReporting)
                _workingInBackground = True
            End If

            ' Call this from the worker's DoWork handler so that the reports reach
            ' ProgressChanged.
            decubifierModule.Decubify(modelView)
        End Sub

#End Region

#Region "Private event handlers"

        Private Sub OnCubifierModuleProgressInfoChanged(ByVal description As String) _
            Handles _cubifierReporter.ProgressInfoChanged
            _worker.ReportProgress(_currentProgressStepIndex, description)
        End Sub

        Private Sub OnCubifierModuleProgressSectionCompleted() _
            Handles _cubifierReporter.ProgressSectionCompleted
            _worker.ReportProgress(_currentProgressStepIndex, LocalizedStrings.PrintFinishingPleaseWait)
        End Sub

        Private Sub OnCubifierModuleProgressSectionStarted(ByVal numberOfSteps As Integer, ByVal firstStepIndex As Integer) _
            Handles _cubifierReporter.ProgressSectionStarted
            ' A new section replaces the previous reporter, and later step indexes are translated
            ' through it.
            _currentProgressSection = New ProgressReporter(numberOfSteps, firstStepIndex)
        End Sub

        Private Sub OnCubifierModuleTaskStepCompleted(ByVal stepIndex As Integer) _
            Handles _cubifierReporter.TaskStepsCompleted
            ' Requires ProgressSectionStarted to have run first. Otherwise _currentProgressSection
            ' is Nothing and this line throws.
            _worker.ReportProgress(_currentProgressSection.GetProgressStep(stepIndex), String.Empty)
        End Sub

#End Region

    End Class

End Namespace
