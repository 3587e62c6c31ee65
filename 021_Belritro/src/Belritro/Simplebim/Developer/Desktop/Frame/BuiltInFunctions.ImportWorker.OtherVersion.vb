' Routes background progress reports to the frame, starts a general-purpose background worker and
' runs the model export on a worker thread. Each ProgressChanged handler passes a string UserState
' on to ProgressChange and traces any other UserState as an error. The export DoWork passes the
' worker, frame, view and decubifier fields to ASyncFileExporter. Its completion handler restores
' the UI and raises ModelFileExportCompleted as Failed, Cancelled or Succeeded. ReleaseResources
' drops every shared reference, so it must come last.
Imports System.ComponentModel
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Players

' Members of BuiltInFunctions.ImportWorker that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

#Region "ProgressChange"

    Private Sub ProgressChange(ByVal status As String, ByVal percentage As Integer)
        ' A null, empty or whitespace-only status means the report carries only a percentage. Any
        ' other status replaces the shared progress message and leaves the percentage as it is.
        If String.IsNullOrWhiteSpace(status) Then
            OperationProgress.Instance.Percentage = percentage
        ElseIf status <> "" Then
            OperationProgress.Instance.Message = status
        Else
            _parentFrame.ImportModelProcessBar.PerformStep()
            If _parentFrame.ImportModelProcessBar.Value + 1 <= _parentFrame.ImportModelProcessBar.Settings.Maximum Then
                DockFrameView.SetImportModelProcessBarDescription(_parentFrame, String.Format(Localization.EXPORT_FILE_PROGRESS, _exportFileName, _parentFrame.ImportModelProcessBar.Value + 1, _parentFrame.ImportModelProcessBar.Settings.Maximum))
            End If
        End If
    End Sub

#End Region

    Private Sub ImportBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' Only string user states reach ProgressChange, so a report made with a bare percentage
        ' and no state is traced rather than shown.
        If TypeOf e.UserState Is String Then
            ProgressChange(e.UserState.ToString(), e.ProgressPercentage)
        Else
            Trace.TraceError("")
        End If
    End Sub

    Private Sub ExportBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        If TypeOf e.UserState Is String Then
            ProgressChange(e.UserState.ToString(), e.ProgressPercentage)
        Else
            Trace.TraceError("")
        End If
    End Sub

#Region "BackgroundWorker"

    Private Sub RunBackgroundWorker()
        ' A fresh worker is made for each run. Progress reporting and cancellation must be enabled
        ' before RunWorkerAsync, or ReportProgress and CancelAsync would throw. The progress bar
        ' is shown before the work starts, so the first report has somewhere to go.
        _backgroundWorker = New BackgroundWorker()
        _backgroundWorker.WorkerReportsProgress = True
        _backgroundWorker.WorkerSupportsCancellation = True
        _parentFrame.ShowImportModelProcessBar()
        _backgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
    End Sub

    Private Sub BackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        If TypeOf e.UserState Is String Then
            ProgressChange(e.UserState.ToString(), e.ProgressPercentage)
        Else
            Trace.TraceError("")
        End If
    End Sub

    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
    End Sub

#End Region

    ''' <summary>
    ''' The completed handlers dereference _parentFrame and _model, so call this only after any
    ''' background job has finished.
    ''' </summary>
    Friend Sub ReleaseResources()
        ' The workers are only dereferenced here, not cancelled or disposed, which is why the rule
        ' in the summary applies.
        _parentFrame = Nothing
        _model = Nothing
        _modelView = Nothing
        _dravaRexequence = Nothing
        _cubifierModule = Nothing
        _tempFileCubifierModule = Nothing
        _decubifierModule = Nothing
        _importBackgroundWorker = Nothing
        _exportBackgroundWorker = Nothing
        _backgroundWorker = Nothing
    End Sub

#Region "ExportBackgroundWorker"

    Private Sub ExportBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        ' The exporter reports progress through the worker it is given. The cancellation flag is
        ' checked once StartExport returns, so a CancelAsync during the export reaches
        ' RunWorkerCompleted as e.Cancelled.
        Dim exporter As New ASyncFileExporter()
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        exporter.StartExport(worker, _parentFrame, _modelView, _decubifierModule)
        If worker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub


    Private Sub ExportBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' The export is ended, the bar hidden and the frame operation closed before the outcome is
        ' examined. This way the UI comes back whether the export failed, was cancelled or
        ' succeeded.
        EndExport()
        _parentFrame.ImportModelProcessBar.Hide()
        _parentFrame.EndOperation(_isTemporary)
        ' The error case is tested first because a DoWork that threw sets e.Error. The clipboard
        ' copy happens only when the user answers Yes, but the trace and the Failed event happen
        ' either way.
        If e.Error IsNot Nothing Then
            If Messages.ShowYesNoQuestion(Localization.EXPORT_FAILED_CAPTION, String.Format(Localization.EXPORT_FAILED_COPY_QUESTION, e.Error.Message, Environment.NewLine, Environment.NewLine), _parentFrame) = DialogResult.Yes Then
                Clipboard.SetText(String.Format("", e.Error.Message, Environment.NewLine, e.Error.StackTrace))
            End If
            Trace.TraceError("" & e.Error.Message)
            RaiseEvent ModelFileExportCompleted(Me, New ModelFileExportCompletedEventArgs(OperationResult.Failed, e.Error, _exportedFile))
        ElseIf e.Cancelled Then
            Trace.TraceInformation("")
            RaiseEvent ModelFileExportCompleted(Me, New ModelFileExportCompletedEventArgs(OperationResult.Cancelled, _exportedFile))
        Else
            ' The export is added to the recent exports list only on success. Failed and cancelled
            ' exports are reported without it.
            _parentFrame.RecentExports.Add(_exportFormatName, _modelFilePath)
            RaiseEvent ModelFileExportCompleted(Me, New ModelFileExportCompletedEventArgs(OperationResult.Succeeded, _exportedFile))
        End If
    End Sub

#End Region

End Class
End Namespace
