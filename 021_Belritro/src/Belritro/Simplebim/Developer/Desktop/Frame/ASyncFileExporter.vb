' Runs one export by handing a data model view to a decubifier module and, when that module
' reports progress, relaying its events to a BackgroundWorker. StartExport stores the worker,
' hooks the module's progress events through the WithEvents field, then calls Decubify, so events
' raised during that call reach the handlers. Section-start events create the ProgressReporter
' that later step events use to turn relative progress into a worker percentage.
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Desktop.Common
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.DataCube

Namespace Belritro.simplebim.Developer.Desktop.Frame
    Public Class ASyncFileExporter

#Region "fields"

        Private _backgrounWorker As BackgroundWorker

        Private WithEvents _cubifierReporter As IWithProgressReporting
        Private _progressReporter As ProgressReporter
        Private _isProgressingWithProgress As Boolean
        Private _idProgressBar As Integer

#End Region

#Region "lifecycle"
        Friend Sub New()
            _idProgressBar = 0
        End Sub
#End Region

#Region "public methods"

        Friend Sub StartExport(ByRef backgroundWorker As BackgroundWorker, ByRef bcf As DockFrame, ByRef dmv As DataModelView.ModelView, ByRef [module] As IDecubifierModule)
            _backgrounWorker = backgroundWorker

            If TypeOf [module] Is IWithProgressReporting Then
                ' Assigning the WithEvents field attaches the Handles methods, so it must happen
                ' before Decubify or early events are lost; modules without progress reporting
                ' export without any progress updates.
                Me._cubifierReporter = CType([module], IWithProgressReporting)
                _isProgressingWithProgress = True
            End If

            [module].Decubify(dmv)
        End Sub

#End Region

#Region "cubify"


#End Region

#Region "handle events"

        Private Sub OnMessage(message As String) Handles _cubifierReporter.ProgressInfoChanged
            ' Messages go out with percentage zero, since _idProgressBar is set to zero and never
            ' changed.
            _backgrounWorker.ReportProgress(_idProgressBar, message)
        End Sub

        Private Sub OnTaskStepsCompleted() Handles _cubifierReporter.ProgressSectionCompleted
            _backgrounWorker.ReportProgress(_idProgressBar, GB.GeneralHelper.Language.LOC(8152))
        End Sub

        Private Sub OnTaskStarted(max As Integer, type As Integer) Handles _cubifierReporter.ProgressSectionStarted
            _progressReporter = New ProgressReporter(max, type)
        End Sub

        ''' <summary>
        ''' A progress step was completed by the cubifier
        ''' </summary>
        Private Sub TaskCompleted(relprogress As Integer) Handles _cubifierReporter.TaskStepsCompleted
            ' Needs an earlier ProgressSectionStarted event, otherwise _progressReporter is still
            ' Nothing here.
            _backgrounWorker.ReportProgress(_progressReporter.GetProgressStep(relprogress), String.Empty)
        End Sub
#End Region

    End Class
End Namespace
