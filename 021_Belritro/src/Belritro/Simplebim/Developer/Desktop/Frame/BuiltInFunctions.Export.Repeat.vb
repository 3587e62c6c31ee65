' Handles three jobs on the dock frame: opening a cube file with a default layer, completing a
' pending model import, and exporting a model view through a decubifier module found by the guid
' in a DedravaRexequence. The export paths share one pattern: find the module, copy the sequence's
' configuration into it when it accepts one, save the frame's busy flag in _hasUnsavedChanges,
' force the frame busy, run the export, then restore the saved flag. ConfigureDecubifierModule and
' RunModelFileExport do the work synchronously and return an OperationResultInfo.
' StartModelFileExport stores the view, module and file names in fields, then starts a
' BackgroundWorker.
#Region "Imports statements"
Option Strict On
Option Explicit On
Option Infer Off


Imports System.IO
Imports System.ComponentModel

Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube.Layers


#End Region


Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

#Region "Methods"

#Region "Import model from file"


    ''' <summary>
    ''' Kontroluje validitu zadané cesty
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <remarks></remarks>
    Friend Sub ImportLayerFile(ByVal filePath As String, ByVal defaultLayer As ICubeLayer)

        ' A null or empty path returns at once. A path that does not exist is tried again against
        ' the application directory, and a path still missing there is dropped without any
        ' message.
        Dim fi As FileInfo

        If String.IsNullOrEmpty(filePath) Then
            Return
        End If

        fi = New FileInfo(filePath)

        If Not fi.Exists Then

            ' The IsNullOrEmpty guard above makes Substring(0, 1) safe here.
            If filePath.Substring(0, 1) <> ":" Then
                filePath = String.Format("", filePath)
            End If

            ' Plain concatenation, so the result depends on how the directory path and the
            ' formatted path join.
            filePath = My.Application.Info.DirectoryPath & filePath
            fi = New FileInfo(filePath)

            If Not fi.Exists Then
                ' Setting the path to Nothing is the only thing that stops the open below.
                filePath = Nothing
            End If

        End If

        If filePath IsNot Nothing Then
            ' Exceptions from opening are caught and reported as an error message.
            Try
                OpenCubeFromFileWithLayer(Me, filePath, defaultLayer)
            Catch ex As Exception
                ReportErrorMessage(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Finishes the running progress, then, if an operation is pending, adds the model as a new
    ''' view to the cube and activates it. It records the source name from the temp-file module if
    ''' there is one, otherwise from the last opened path. Both success and failure raise the
    ''' import-completed event.
    ''' </summary>
    Private Sub ExecuteModelImport()

        Dim fi As FileInfo
        Dim modelName As String
        Dim wasPending As Boolean
        Dim importedView As ModelView
        Dim importedModel As Model

        FinishProgress(GetDockFrameGuid(_dockFrame))
        InvokeTertiaryAction(GetActiveModelView(_dockFrame))

        Try
            If _isOperationPending Then
                SetFrameBusy(_dockFrame, _hasUnsavedChanges)
                importedView = DirectCast(AddModelViewToCube(GetCubePlayer(_dockFrame), _cubeGuid, _model), ModelView)
                ActivateModelViewObject(GetModelPlayer(_dockFrame), importedView)

                If _tempFileCubifierModule IsNot Nothing Then
                    ApplyStringSetting(GetActiveModelView(_dockFrame), ReadTempFileModelName(_tempFileCubifierModule))
                Else
                    ApplyStringPair(GetActiveModelView(_dockFrame), _lastOpenedPath, ReadCubifierMruName(_dravaRexequence))
                End If
            End If

            ' The model and pending flag are read before ExecuteInitialization, so the success
            ' event carries the values from that moment.
            importedModel = _model
            wasPending = _isOperationPending
            ExecuteInitialization(Me)
            ResumeModelEvents(importedModel)

            ' Reads the field again after initialization, not wasPending, so it uses whatever
            ' state initialization left.
            If _isOperationPending Then
                fi = New FileInfo(CStr(GetModelName(importedModel)))
                ' For example, a model name of "C:\data\site.ifc" gives the metadata value "site".
                modelName = Path.GetFileNameWithoutExtension(fi.Name)
                SetMetadataItem(GetCubeMetadata(GetCubePlayerCube(GetCubePlayer(_dockFrame))), "", modelName)
            End If

            HandleModelFileImportCompleted(Me, Me, New ModelFileImportCompletedEventArgs(OperationResult.Success, importedModel, wasPending))
        Catch ex As Exception
            ShowErrorMessage(String.Format("", ReadModuleName(_cubifierModule)), ex.Message, _dockFrame)
            ExecuteInitialization(Me)
            RunPendingAction(Me)
            ReportErrorMessage(String.Format("", ex.Message))
            IsStateValid(ReadDockFrameStatus(_dockFrame))
            ' The failure event passes no model and reads _isOperationPending after the recovery
            ' calls above.
            HandleModelFileImportCompleted(Me, Me, New ModelFileImportCompletedEventArgs(OperationResult.Failure, Nothing, _isOperationPending, ex))
        End Try

    End Sub

#End Region

#Region "ExportModelAsFile"

    ''' <summary>
    ''' Runs the decubifier on the view with no file name step and no progress start of its own. It
    ''' returns Failure for an unknown guid, Success when decubifying completes, and a result built
    ''' from the exception otherwise.
    ''' </summary>
    Private Function ConfigureDecubifierModule(ByVal modelView As ModelView, ByVal dedravaRexequence As DedravaRexequence) As OperationResultInfo

        Dim decubifier As IDecubifierModule
        Dim result As OperationResultInfo = Nothing

        decubifier = DirectCast(FindDecubifierByGuid(ReadDockFrameModuleLoader(_dockFrame), ReadDecubifierGuid(dedravaRexequence)), IDecubifierModule)

        If decubifier Is Nothing Then
            Return New OperationResultInfo(OperationResult.Failure)
        End If

        If TypeOf decubifier Is IWithModuleConfiguration Then
            CopyModuleConfiguration(ReadDecubifierConfiguration(dedravaRexequence), ReadModuleConfiguration(DirectCast(decubifier, IWithModuleConfiguration)))
        End If

        ' The busy flag is saved before the frame is forced busy, so both the success and the
        ' catch branch can restore the earlier state.
        _hasUnsavedChanges = IsFrameBusy(_dockFrame)
        SetFrameBusy(_dockFrame, True)

        Try
            DecubifyModelView(decubifier, modelView)

            ' Progress is finished only if something started it, which may be the module itself.
            If ReadProgressIsRunning(GetDockFrameGuid(_dockFrame)) Then
                FinishProgress(GetDockFrameGuid(_dockFrame))
            End If

            SetFrameBusy(_dockFrame, _hasUnsavedChanges)
            result = New OperationResultInfo(OperationResult.Success)
        Catch ex As Exception
            If ReadProgressIsRunning(GetDockFrameGuid(_dockFrame)) Then
                FinishProgress(GetDockFrameGuid(_dockFrame))
            End If
            SetFrameBusy(_dockFrame, _hasUnsavedChanges)
            ReportErrorMessage(ex.Message)
            result = New OperationResultInfo(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The synchronous file export. An empty fileName means the user is asked for one. An empty
    ''' answer gives Cancelled, and a module that is not a file module gives Failure.
    ''' </summary>
    Private Function RunModelFileExport(ByVal modelView As ModelView, ByVal fileName As String, ByVal dedravaRexequence As DedravaRexequence) As OperationResultInfo

        Dim decubifier As IDecubifierModule
        Dim result As OperationResultInfo = Nothing
        Dim fileDecubifier As IFileDecubifierModule
        Dim fi As FileInfo
        Dim proposedName As String

        decubifier = DirectCast(FindDecubifierByGuid(ReadDockFrameModuleLoader(_dockFrame), ReadDecubifierGuid(dedravaRexequence)), IDecubifierModule)

        If decubifier Is Nothing Then
            Return New OperationResultInfo(OperationResult.Failure)
        End If

        ' Only file dedravarex can export to a file. Other modules give Failure, just like an
        ' unknown module guid.
        If Not TypeOf decubifier Is IFileDecubifierModule Then
            Return New OperationResultInfo(OperationResult.Failure)
        End If

        If TypeOf decubifier Is IWithModuleConfiguration Then
            CopyModuleConfiguration(ReadDecubifierConfiguration(dedravaRexequence), ReadModuleConfiguration(DirectCast(decubifier, IWithModuleConfiguration)))
        End If

        fileDecubifier = DirectCast(decubifier, IFileDecubifierModule)

        If String.IsNullOrEmpty(fileName) Then
            proposedName = CStr(ProposeFileName(fileDecubifier, GetModelName(ReadModelViewModel(modelView))))

            ' If the first prompt with the proposed name throws, the error is reported and the
            ' prompt is retried with no proposal. An exception from the retry is not caught and
            ' reaches the caller.
            Try
                fileName = CStr(ComposeFileOperation(Me, ReadFileDecubifierFilter(fileDecubifier), proposedName, ReadDefaultFileExtension(fileDecubifier)))
            Catch ex As Exception
                ReportErrorMessage("" & proposedName)
                fileName = CStr(ComposeFileOperation(Me, ReadFileDecubifierFilter(fileDecubifier), String.Empty, ReadDefaultFileExtension(fileDecubifier)))
            End Try

            If fileName = String.Empty Then
                Return New OperationResultInfo(OperationResult.Cancelled)
            End If

            ' This runs only after the user has picked a file, not when the caller supplied the
            ' name.
            ExecuteDockFrameAction(_dockFrame)
        End If

        ' The target file must be set on the module before DecubifyModelView, which writes through
        ' that module.
        SetFileDecubifierFileName(fileDecubifier, fileName)

        _hasUnsavedChanges = IsFrameBusy(_dockFrame)
        SetFrameBusy(_dockFrame, True)

        fi = New FileInfo(fileName)
        StartProgress(GetDockFrameGuid(_dockFrame), "" & fi.Name, 0)
        ' The interface is disabled for the whole export, and both branches below enable it again.
        DisableDockFrameInterface(_dockFrame)

        Try
            DecubifyModelView(decubifier, modelView)
            FinishProgress(GetDockFrameGuid(_dockFrame))
            SetFrameBusy(_dockFrame, _hasUnsavedChanges)
            ' Only a successful export sends the file name and the sequence's MRU name to the
            ' active view.
            SendStringPair(GetActiveModelView(_dockFrame), fileName, ReadDecubifierMruName(dedravaRexequence))
            EnableDockFrameInterface(_dockFrame)
            result = New OperationResultInfo(OperationResult.Success)
        Catch ex As Exception
            FinishProgress(GetDockFrameGuid(_dockFrame))
            SetFrameBusy(_dockFrame, _hasUnsavedChanges)
            EnableDockFrameInterface(_dockFrame)
            ReportErrorMessage(ex.Message)
            result = New OperationResultInfo(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Works like RunModelFileExport up to the file choice, but every early exit returns silently
    ''' with no result. After the worker starts, this method returns while the frame is still busy
    ''' and the interface disabled, and nothing here restores them.
    ''' </summary>
    Public Sub StartModelFileExport(ByVal modelView As ModelView, ByVal fileName As String, ByVal dedravaRexequence As DedravaRexequence)

        Dim decubifier As IDecubifierModule
        Dim fileDecubifier As IFileDecubifierModule
        Dim proposedName As String
        Dim progressSteps As ProgressStepCollection

        decubifier = DirectCast(FindDecubifierByGuid(ReadDockFrameModuleLoader(_dockFrame), ReadDecubifierGuid(dedravaRexequence)), IDecubifierModule)

        If decubifier Is Nothing Then
            Return
        End If

        If Not TypeOf decubifier Is IFileDecubifierModule Then
            Return
        End If

        If TypeOf decubifier Is IWithModuleConfiguration Then
            CopyModuleConfiguration(ReadDecubifierConfiguration(dedravaRexequence), ReadModuleConfiguration(DirectCast(decubifier, IWithModuleConfiguration)))
        End If

        fileDecubifier = DirectCast(decubifier, IFileDecubifierModule)

        If String.IsNullOrEmpty(fileName) Then
            proposedName = CStr(ProposeFileName(fileDecubifier, GetModelName(ReadModelViewModel(modelView))))

            Try
                fileName = CStr(ComposeFileOperation(Me, ReadFileDecubifierFilter(fileDecubifier), proposedName, ReadDefaultFileExtension(fileDecubifier)))
            Catch ex As Exception
                ReportErrorMessage("" & proposedName)
                fileName = CStr(ComposeFileOperation(Me, ReadFileDecubifierFilter(fileDecubifier), String.Empty, ReadDefaultFileExtension(fileDecubifier)))
            End Try

            If fileName = String.Empty Then
                Return
            End If

            ExecuteDockFrameAction(_dockFrame)
        End If

        SetFileDecubifierFileName(fileDecubifier, fileName)

        ' These fields keep the export inputs alive after this method returns.
        _currentModelView = modelView
        _decubifierModule = decubifier
        _hasUnsavedChanges = IsFrameBusy(_dockFrame)
        SetFrameBusy(_dockFrame, True)

        ' Modules that report progress supply their own sections. Others get one step so progress
        ' tracking always has at least one entry.
        If TypeOf decubifier Is IWithProgressReporting Then
            progressSteps = DirectCast(ReadProgressSections(DirectCast(decubifier, IWithProgressReporting)), ProgressStepCollection)
        Else
            progressSteps = New ProgressStepCollection()
            progressSteps.Add(New ProgressStep(""))
        End If

        _exportFile = New FileInfo(fileName)
        BeginProgressTracking(GetDockFrameGuid(_dockFrame), "" & _exportFile.Name, 100, progressSteps)
        _exportFileName = fileName
        _cubeFileName = CStr(ReadDecubifierMruName(dedravaRexequence))

        ' A new worker is created for each call, with progress reporting and cancellation turned
        ' on before it is started.
        SetExportWorker(Me, New BackgroundWorker())
        SetWorkerReportsProgress(GetExportWorker(Me), True)
        SetWorkerSupportsCancellation(GetExportWorker(Me), True)

        DisableDockFrameInterface(_dockFrame)
        StartWorkerAsync(GetExportWorker(Me))

    End Sub

#End Region

#End Region
End Class
End Namespace
