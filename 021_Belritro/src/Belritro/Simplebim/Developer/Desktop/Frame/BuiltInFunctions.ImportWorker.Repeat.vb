' Runs model import and export as BackgroundWorker jobs for the workspace frame, and turns their
' progress and completion events into UI updates. Each DoWork handler hands the worker to a loader
' or an exporter, then marks the job cancelled if a cancel was requested before that call
' returned. The progress handlers read a string UserState: a non-empty string updates the progress
' window, and an empty one advances the frame's step counter and title. The completion handlers
' branch on error, cancellation or success and pass the result to listeners. All handlers share
' _mainFrame, _model and the module fields, which ReleaseResources clears.
Imports System.io
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Common
Imports ModelLoading

Namespace Belritro.simplebim.Developer.Desktop.Frame


    ''' <summary>
    ''' This part of BuiltInFunctions class contains the background import and export
    ''' operations for the simplebim core.
    ''' </summary>
    Partial Public Class BuiltInFunctions

#Region "Model Open"

        ''' <summary>
        '''     Main workspace frame object
        ''' </summary>
        Dim _mainFrame As DockFrame

        ''' <summary>
        '''     Switches the main frame to the other window state and back again
        ''' </summary>
        Private Sub CycleWindowState()
            ' Moving the frame into the opposite state and back, with a refresh after each change,
            ' leaves its final state as it was but lays it out twice; a minimized frame is left
            ' alone.
            Select Case _mainFrame.WindowState

                Case FormWindowState.Normal
                    _mainFrame.WindowState = FormWindowState.Maximized
                    RefreshFrame(_mainFrame)
                    _mainFrame.WindowState = FormWindowState.Normal
                    RefreshFrame(_mainFrame)
                    Exit Select
                Case FormWindowState.Minimized
                    Exit Select
                Case FormWindowState.Maximized
                    _mainFrame.WindowState = FormWindowState.Normal
                    RefreshFrame(_mainFrame)
                    _mainFrame.WindowState = FormWindowState.Maximized
                    RefreshFrame(_mainFrame)
                    Exit Select

            End Select
        End Sub

#End Region

#Region "System file import"

        ''' <summary>
        ''' The do work method
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="o"></param>
        Private Sub ImportModelInBackground(ByVal e As Object, ByVal o As DoWorkEventArgs)
            ' e is the sender here and o the DoWork arguments. A new LayerLoader is made for each
            ' run, so no loader state carries over between imports.
            Dim importer As New LayerLoader
            Dim worker As BackgroundWorker = CType(e, BackgroundWorker)
            ' LoadLayers runs on the worker thread and gets the worker so it can report progress
            ' and see a cancel request. A failing CType to GuidCollection, or an exception from
            ' the load, is caught by BackgroundWorker and arrives in o.Error of the completed
            ' event.
            importer.LoadLayers(worker, _mainFrame, _model, _cubifierModule, CType(ReadCubifierLayers(_dravaRexequence), GuidCollection))
            ' Setting Cancel after LoadLayers returns is what sends OnImportCompleted into its
            ' Cancelled branch; without it, a load that stopped early would be reported as a
            ' success.
            If worker.CancellationPending Then o.Cancel = True
        End Sub

        ''' <summary>
        ''' The import progress method
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="o"></param>
        Private Sub ReportImportProgress(ByVal e As Object, ByVal o As ProgressChangedEventArgs)
            ' Only string UserState values count as progress. Nothing or any other type falls to
            ' the error report below, because TypeOf Nothing Is String is False.
            If TypeOf (o.UserState) Is String Then
                ' A non-empty string is a message for the progress window, shown together with the
                ' current percentage.
                If o.UserState.ToString <> "" Then
                    If Not String.IsNullOrEmpty(o.UserState.ToString) Then
                        SetProgressMessage(GetProgressWindow(), o.UserState.ToString)
                    End If
                    SetProgressPercentage(GetProgressWindow(), o.ProgressPercentage)
                Else
                    ' An empty string advances the frame's step position, and the title then shows
                    ' the next one-based step out of the total. For example, with five steps and
                    ' the position now at 2, 2 + 1 = 3 is within 5, so the title carries 3 and 5.
                    ' Once the position reaches 5, 6 exceeds 5 and the title is left unchanged.
                    AdvanceProgress(GetDockFrameGuid(_mainFrame))
                    If GetProgressPosition(GetDockFrameGuid(_mainFrame)) + 1 <= GetItemCount(GetProgressSteps(GetDockFrameGuid(_mainFrame))) Then
                        SetFormText(_mainFrame, _defaultExtension & "" &
                                    (GetProgressPosition(GetDockFrameGuid(_mainFrame)) + 1) & "" &
                                    GetItemCount(GetProgressSteps(GetDockFrameGuid(_mainFrame))) & "")
                    End If
                End If
            Else
                ReportErrorMessage("")
            End If
        End Sub

        ''' <summary>
        ''' The work completed method
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="o"></param>
        Private Sub OnImportCompleted(ByVal e As Object, ByVal o As RunWorkerCompletedEventArgs)

            If o.Error IsNot Nothing Then
                ' On failure the module name heads an error box owned by the frame. The same reset
                ' sequence as a cancel follows: initialization, the pending action, the status
                ' message, the completion handler with General_Error and the current pending flag,
                ' and finally EndImportOperation.
                ShowErrorMessage(ReadModuleName(_cubifierModule) & "", o.Error.Message, _mainFrame)
                ExecuteInitialization(Me)
                RunPendingAction(Me)
                ReportErrorMessage("" & o.Error.Message)
                HandleModelFileImportCompleted(Me, Me,
                    New ModelFileImportCompletedEventArgs(OperationResult.General_Error, Nothing, _isOperationPending, o.Error))
                EndImportOperation(Me)
            ElseIf o.Cancelled Then
                ' A cancel takes the failure path without the dialog and passes a Cancelled
                ' result.
                ExecuteInitialization(Me)
                RunPendingAction(Me)
                ReportInformationMessage("")
                HandleModelFileImportCompleted(Me, Me,
                    New ModelFileImportCompletedEventArgs(OperationResult.Cancelled, Nothing, _isOperationPending))
                EndImportOperation(Me)
            Else
                ' Only on success is the model named after the imported file path before
                ' ProcessImportedModel takes over; EndImportOperation is not called in this
                ' branch.
                SetModelName(_model, _importFilePath)
                ProcessImportedModel(Me)
            End If

        End Sub

#End Region
#Region "Model exporters"

        ''' <summary>
        ''' The work method for the async system file
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="o"></param>
        Private Sub ExportModelInBackground(ByVal e As System.Object, ByVal o As System.ComponentModel.DoWorkEventArgs)
            ' Works like the import worker, but an ASyncFileExporter writes the current model view
            ' through the decubifier module, and the same cancel rule applies after StartExport
            ' returns.
            Dim exporter As New ASyncFileExporter
            Dim worker As BackgroundWorker = CType(e, BackgroundWorker)
            exporter.StartExport(worker, _mainFrame, _currentModelView, _decubifierModule)
            If worker.CancellationPending Then o.Cancel = True
        End Sub

        ''' <summary>
        ''' The progress work method for the system file
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="o"></param>
        Private Sub ReportExportProgress(ByVal e As System.Object, ByVal o As System.ComponentModel.ProgressChangedEventArgs)
            ' Same handling as ReportImportProgress: a non-empty string updates the progress
            ' window, an empty string advances the frame step and title, and anything else is
            ' reported as an error.
            If TypeOf (o.UserState) Is String Then
                If o.UserState.ToString <> "" Then
                    If Not String.IsNullOrEmpty(o.UserState.ToString) Then
                        SetProgressMessage(GetProgressWindow(), o.UserState.ToString)
                    End If
                    SetProgressPercentage(GetProgressWindow(), o.ProgressPercentage)
                Else
                    AdvanceProgress(GetDockFrameGuid(_mainFrame))
                    If GetProgressPosition(GetDockFrameGuid(_mainFrame)) + 1 <= GetItemCount(GetProgressSteps(GetDockFrameGuid(_mainFrame))) Then
                        SetFormText(_mainFrame, _defaultExtension & "" &
                                    (GetProgressPosition(GetDockFrameGuid(_mainFrame)) + 1) & "" &
                                    GetItemCount(GetProgressSteps(GetDockFrameGuid(_mainFrame))) & "")
                    End If
                End If
            Else
                ReportErrorMessage("")
            End If
        End Sub

        ''' <summary>
        ''' The completed work method for the export
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="o"></param>
        Private Sub OnExportCompleted(ByVal e As System.Object, ByVal o As System.ComponentModel.RunWorkerCompletedEventArgs)

            ' These three calls run for every outcome, before the branch below, with the busy
            ' state taken from _hasUnsavedChanges.
            PrepareExportCompletion(Me)
            FinishProgress(GetDockFrameGuid(_mainFrame))
            SetFrameBusy(_mainFrame, _hasUnsavedChanges)

            ' The error and cancel branches each raise ModelFileExportCompleted and exit, so the
            ' success code below runs only when neither applies.
            If o.Error IsNot Nothing Then

                'Offer to copy the error details
                Dim result As DialogResult = ShowYesNoQuestion("",
                                                               "" & o.Error.Message & Environment.NewLine & Environment.NewLine & "",
                                                               _mainFrame)

                If result = DialogResult.Yes Then
                    ' Yes copies the message and the stack trace on separate lines, while the
                    ' dialog itself shows only the message.
                    CopyTextToClipboard(o.Error.Message & Environment.NewLine & o.Error.StackTrace)
                End If

                ReportErrorMessage("" & o.Error.Message)
                RaiseEvent ModelFileExportCompleted(Me,
                                                    New ModelFileExportCompletedEventArgs(OperationResult.General_Error, o.Error, _exportFile))
                Exit Sub
            ElseIf o.Cancelled Then
                ReportInformationMessage("")
                RaiseEvent ModelFileExportCompleted(Me,
                    New ModelFileExportCompletedEventArgs(OperationResult.Cancelled, _exportFile))
                Exit Sub
            End If

            ' On success the export file name and the cube file name go to the active model view
            ' before listeners get the Success result.
            SendStringPair(GetActiveModelView(_mainFrame), _exportFileName, _cubeFileName)
            RaiseEvent ModelFileExportCompleted(Me,
                New ModelFileExportCompletedEventArgs(OperationResult.Success, _exportFile))

        End Sub

#End Region

#Region "Background worker"

        ''' <summary>
        ''' Creates and starts the background worker
        ''' </summary>
        Private Sub InitializeWorker()
            _backgroundWorker = New BackgroundWorker
            ' ReportProgress and CancelAsync throw InvalidOperationException when these flags are
            ' off, so both are set before the worker starts.
            _backgroundWorker.WorkerReportsProgress = True
            _backgroundWorker.WorkerSupportsCancellation = True
            ' RunWorkerAsync raises DoWork on a thread-pool thread and returns at once.
            _backgroundWorker.RunWorkerAsync()
        End Sub

        Private Sub OnWorkerDoWork(ByVal e As Object, ByVal o As DoWorkEventArgs)
        End Sub

        Private Sub OnWorkerProgressChanged(ByVal e As Object, ByVal o As ProgressChangedEventArgs)
        End Sub

        Private Sub OnWorkerRunWorkerCompleted(ByVal e As Object, ByVal o As RunWorkerCompletedEventArgs)
        End Sub

#End Region

        ''' <summary>
        ''' Sets the object instances to nothing, to prevent event triggers.
        ''' </summary>
        Friend Sub ReleaseResources()
            ' Only the references are cleared here; nothing is disposed or cancelled. The progress
            ' and completion handlers above read _mainFrame and the module fields, so this belongs
            ' after the background jobs have completed.
            _mainFrame = Nothing
            _model = Nothing
            _currentModelView = Nothing
            _dravaRexequence = Nothing
            _cubifierModule = Nothing
            _tempFileCubifierModule = Nothing
            _decubifierModule = Nothing
            _importWorker = Nothing
            _asyncModelFileExporter = Nothing
            _backgroundWorker = Nothing
        End Sub

    End Class

End Namespace
