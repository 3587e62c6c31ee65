Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ' The import steps ImportModelFromFile (BuiltInFunctions.ModelImportExport) and the import worker's handlers
    ' (BuiltInFunctions.ImportWorker) call and no piece declared: start the worker that cubifies the file and
    ' runs the sequence's layers (ModelLoading.LayerLoader), then show the model or drop it.
    Partial Public Class BuiltInFunctions

        Private _importModelViewGuid As Guid

        ''' <summary>
        ''' Asks for the file when none is given (the cubifier's filter), prepares the cubifier with
        ''' the sequence's configuration (or the override) and starts the import worker on a new
        ''' model. A cancelled dialog imports nothing.
        ''' </summary>
        Private Sub DoImportModelFromFile(fileName As String, dravaRexequence As DravaRexequence, modelViewGuid As Guid, cubifierConfigurationOverride As Belritro.Simplebim.Developer.Core.ModuleConfiguration)
            Dim cubifier As ICubifierModule = _parentFrame.ModuleLoader.GetCubifier(dravaRexequence.CubifierGuid)
            Dim fileCubifier As IFileCubifierModule = TryCast(cubifier, IFileCubifierModule)

            If TypeOf cubifier Is IWithModuleConfiguration Then
                DirectCast(cubifier, IWithModuleConfiguration).Configuration.Override(If(cubifierConfigurationOverride, dravaRexequence.CubifierConfiguration))
            End If

            If fileCubifier IsNot Nothing Then
                If String.IsNullOrEmpty(fileName) Then
                    fileName = Me.OpenFileDialogEx2(fileCubifier.FileFilter)
                    If String.IsNullOrEmpty(fileName) Then
                        Return
                    End If
                End If
                fileCubifier.FileName = fileName
            End If

            Dim prepared As PrepareResult = cubifier.Prepare()
            If prepared.Result <> OperationResult.OK Then
                RaiseEvent ModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(prepared.Result, Nothing, True, prepared.FailReason, prepared.InnerException))
                Return
            End If

            _cubifierModule = cubifier
            _tempFileCubifierModule = TryCast(cubifier, ITempFileCubifierModule)
            _dravaRexequence = dravaRexequence
            _importFileName = fileName
            _importModelViewGuid = modelViewGuid
            _model = _parentFrame.CubePlayer.NewModel()

            _parentFrame.DisableUI()
            _importWorker = New BackgroundWorker()
            _importWorker.WorkerReportsProgress = True
            _importWorker.WorkerSupportsCancellation = True
            _importWorker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' The imported model gets its view, which becomes the active one; listeners hear of the
        ''' model.
        ''' </summary>
        Private Sub CompleteImport()
            Dim view As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelView = _parentFrame.CubePlayer.AddModelView(_importModelViewGuid, _model)
            Dim importedModel As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model = _model
            EndImport()
            If view IsNot Nothing Then
                _parentFrame.ModelPlayer.ActivateModelView(view.InstanceGuid)
            End If
            _parentFrame.SetFrameTitle()
            OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Success, importedModel, True, String.Empty))
            CloseImport()
        End Sub

        Private Sub DiscardImportedModel()
            If _model IsNot Nothing Then
                _parentFrame.CubePlayer.CloseModel(_model)
            End If
        End Sub

        Private Sub EndImport()
            If _tempFileCubifierModule IsNot Nothing Then
                _tempFileCubifierModule.Cleanup()
            End If
            _parentFrame.EnableUI()
        End Sub

        Private Sub CloseImport()
            _model = Nothing
            _cubifierModule = Nothing
            _tempFileCubifierModule = Nothing
            _dravaRexequence = Nothing
            _importWorker = Nothing
        End Sub

    End Class

End Namespace
