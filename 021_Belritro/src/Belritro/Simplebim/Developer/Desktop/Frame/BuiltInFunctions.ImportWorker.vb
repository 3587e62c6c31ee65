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



#Region "ImportBackgroundWorker"

    Private Sub ImportBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles _importWorker.DoWork
        Dim importer As New ModelLoading.LayerLoader()
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        ' CType throws InvalidCastException if Layers is not a GuidCollection; on the worker
        ' thread that surfaces as e.Error in the completed handler.
        Dim modelGuids As GuidCollection = CType(_dravaRexequence.Layers, GuidCollection)
        importer.LoadLayers(worker, _parentFrame, _model, _cubifierModule, modelGuids)
        ' Cancellation is checked only after LoadLayers returns, so a cancel request takes effect when
        ' the importer stops. Setting e.Cancel makes the completed handler see e.Cancelled.
        If worker.CancellationPending Then
            e.Cancel = True
        End If
    End Sub


    Private Sub ImportBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles _importWorker.RunWorkerCompleted
        ' Error is checked before Cancelled, so a failed job counts as failed even if cancellation
        ' was also requested.
        If e.Error IsNot Nothing Then
            Messages.ShowError(Localization.IMPORT_FAILED & _cubifierModule.Name, e.Error.Message, _parentFrame)
            DiscardImportedModel()
            EndImport()
            Trace.TraceError("" & e.Error.Message)
            ' Listeners are notified after the model is discarded, with no model in the arguments,
            ' and before CloseImport.
            OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Failed, Nothing, _cancelImportProgress, e.Error.Message, e.Error))
            CloseImport()
        ElseIf e.Cancelled Then
            DiscardImportedModel()
            EndImport()
            Trace.TraceInformation("")
            OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Cancelled, Nothing, _cancelImportProgress, String.Empty))
            CloseImport()
        Else
            ' The model file is recorded before CompleteImport so that it sees the imported file's path.
            _parentFrame.ModelFileName = _importFileName
            CompleteImport()
        End If
    End Sub

#End Region



End Class
End Namespace
