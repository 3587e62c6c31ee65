Imports System.ComponentModel
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions


#Region "DockFrame"

    Private _isTemporary As Boolean

    Private _model As DataCube.DataModel.Model

    Private _dravaRexequence As DravaRexequence

    Private _importFileName As String
    Private _exportFileName As String
    Private _exportFormatName As String

    '''<summary>
    ''' File handled by export.
    '''</summary>
    Private _exportedFile As FileInfo

    Private _modelFilePath As String
    Private _cancelImportProgress As Boolean

    Private _importFileNameList As String


#End Region


#Region "ProgressChange"

    ''' <summary>
    ''' Blank or whitespace status updates only the percentage, and a non-blank status updates only
    ''' the message while its percentage is ignored.
    ''' </summary>
    Private Sub ProgressChange(ByVal status As String, ByVal percentage As Integer)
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

#Region "ImportBackgroundWorker"

    Private Sub ImportBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim importer As New ModelLoading.LayerLoader()
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        ' CType throws InvalidCastException if ModelGuids is not a GuidCollection; on the worker
        ' thread that surfaces as e.Error in the completed handler.
        Dim modelGuids As GuidCollection = CType(_dravaRexequence.ModelGuids, GuidCollection)
        importer.LoadLayers(worker, _parentFrame, _model, _cubifierModule, modelGuids)
        ' Cancellation is checked only after LoadLayers returns, so a cancel request takes effect when
        ' the importer stops. Setting e.Cancel makes the completed handler see e.Cancelled.
        If worker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub

    Private Sub ImportBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' Reports whose UserState is not a string are traced and never reach the progress display.
        If TypeOf e.UserState Is String Then
            ProgressChange(e.UserState.ToString(), e.ProgressPercentage)
        Else
            Trace.TraceError("")
        End If
    End Sub

    Private Sub ImportBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Error is checked before Cancelled, so a failed job counts as failed even if cancellation
        ' was also requested.
        If e.Error IsNot Nothing Then
            Messages.ShowError(Localization.IMPORT_FAILED & _cubifierModule.Name, e.Error.Message, _parentFrame)
            DiscardImportedModel()
            EndImport()
            Trace.TraceError("" & e.Error.Message)
            ' Listeners are notified after the model is discarded, with no model in the arguments,
            ' and before CloseImport.
            OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Failed, Nothing, _cancelImportProgress, e.Error))
            CloseImport()
        ElseIf e.Cancelled Then
            DiscardImportedModel()
            EndImport()
            Trace.TraceInformation("")
            OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Cancelled, Nothing, _cancelImportProgress))
            CloseImport()
        Else
            ' FilePath is set before CompleteImport so that it sees the imported file's path.
            _model.FilePath = _importFileName
            If Not String.IsNullOrEmpty(_importFileNameList) Then
                _model.Description = "" & Replace(_importFileNameList, "", "")
            End If
            CompleteImport()
        End If
    End Sub

#End Region

#Region "ExportBackgroundWorker"

    Private Sub ExportBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim exporter As New ASyncFileExporter()
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        exporter.StartExport(worker, _parentFrame, _modelView, _decubifierModule)
        If worker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub

    Private Sub ExportBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        If TypeOf e.UserState Is String Then
            ProgressChange(e.UserState.ToString(), e.ProgressPercentage)
        Else
            Trace.TraceError("")
        End If
    End Sub

    Private Sub ExportBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' The UI is reset before the outcome branches, so this runs for failure, cancellation and
        ' success alike.
        EndExport()
        _parentFrame.ImportModelProcessBar.Hide()
        _parentFrame.EndOperation(_isTemporary)
        If e.Error IsNot Nothing Then
            ' The clipboard is written only when the user answers Yes.
            If Messages.ShowYesNoQuestion(Localization.EXPORT_FAILED_CAPTION, String.Format(Localization.EXPORT_FAILED_COPY_QUESTION, e.Error.Message, Environment.NewLine, Environment.NewLine), _parentFrame) = DialogResult.Yes Then
                Clipboard.SetText(String.Format("", e.Error.Message, Environment.NewLine, e.Error.StackTrace))
            End If
            Trace.TraceError("" & e.Error.Message)
            RaiseEvent ModelFileExportCompleted(Me, New ModelFileExportCompletedEventArgs(OperationResult.Failed, e.Error, _exportedFile))
        ElseIf e.Cancelled Then
            Trace.TraceInformation("")
            RaiseEvent ModelFileExportCompleted(Me, New ModelFileExportCompletedEventArgs(OperationResult.Cancelled, _exportedFile))
        Else
            ' Recent exports are recorded only on success.
            _parentFrame.RecentExports.Add(_exportFormatName, _modelFilePath)
            RaiseEvent ModelFileExportCompleted(Me, New ModelFileExportCompletedEventArgs(OperationResult.Succeeded, _exportedFile))
        End If
    End Sub

#End Region

#Region "BackgroundWorker"

    ''' <summary>
    ''' WorkerReportsProgress and WorkerSupportsCancellation must be True, or ReportProgress and
    ''' CancelAsync throw InvalidOperationException. The bar is shown before the worker starts so
    ''' that early reports have it to update.
    ''' </summary>
    Private Sub RunBackgroundWorker()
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

End Class
End Namespace
