Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions
#Region "Private Members"
    ''' <summary>
    ''' The dock frame instance
    ''' </summary>
    ''' <summary>
    ''' This field is cleared when an import fails.
    ''' </summary>
    Private _modelToBeImported As DataModel.Model
    ''' <summary>
    ''' This field carries the success flag that is reported in the import completion event
    ''' arguments.
    ''' </summary>
    Private _importSuccessfull As Boolean
#End Region

#Region "Public Events"
    ''' <summary>
    ''' Is invoked when a model file import is completed.
    ''' </summary>
    Public Event ModelFileImportCompleted As ModelFileImportCompletedEventHandler


    Public Event ModelFileExportCompleted As ModelFileExportCompletedEventHandler
#End Region

#Region "Model Creation"
    ''' <summary>
    ''' Returns a new empty model instance.
    ''' </summary>
    ''' <param name="name">The name to be assigned to the model.</param>
    ''' <param name="modelViewGuid">The guid to be assigned to the automatically generated view of the model</param>
    ''' <param name="layer">The layer in which that the model shall be placed.</param>
    ''' <returns>On success a model instance is returned. On failure Nothing.</returns>
    Public Function CreateNewModel(ByVal name As String, ByVal modelViewGuid As Guid, Optional ByVal layer As IModelLayer = Nothing) As DataModel.Model
        'Check the workspace state.
        If _parentFrame.WorkspaceManager.IsRunningState() Then
            ' When the workspace is busy, the user is informed and the caller gets Nothing, so
            ' callers must handle a Nothing result.
            Messages.ShowInfo(My.Resources.WorkspaceBusyTitle, My.Resources.WorkspaceBusyCreateModel, _parentFrame)
            Return Nothing
        End If

        ' Without a workspace the method returns Nothing without any dialog.
        If _parentFrame.CubePlayer.HasCube = False Then
            Return Nothing
        End If

        'Create a new empty model.
        Dim key As ModelKey
        Dim newModel As DataModel.Model
        ' The model behind the currently displayed view is removed from the side model set before
        ' the new model is created. When no view is displayed, nothing is removed.
        If _parentFrame.ModelPlayer.HasActiveModel Then
            key = _parentFrame.ModelPlayer.ActiveModel.Key
            _parentFrame.CubePlayer.CloseModel(_parentFrame.Cube.Models.Item(key))
        End If
        newModel = _parentFrame.CubePlayer.NewModel()
        newModel.Name = name

        ' A failure to add the model to the layer is logged and swallowed, so the model is still
        ' returned and still gets a default view.
        If layer Is Nothing = False Then
            ReportInformation("Adding model to layer ...")
            Try
                layer.Process(newModel)
                ReportInformation("Export. Done.")
            Catch ex As Exception
                ReportError("Exception at adding model in layer" & vbCrLf & ex.Message)
            End Try
        End If

        Dim defaultModelView As DataModelView.ModelView = _parentFrame.CubePlayer.AddModelView(modelViewGuid, newModel)
        ' The new default view replaces the one shown in the viewer.
        If defaultModelView IsNot Nothing Then
            _parentFrame.ModelPlayer.ActivateModelView(defaultModelView.InstanceGuid)
        End If

        'Set the model to be the initial model.
        _parentFrame.Cube.Metadata.SetItem("DataModel.CurrentModelID", CStr(newModel.Key.Value))
        Return newModel
    End Function

    ''' <summary>
    ''' Returns a new empty model instance for a side model.
    ''' </summary>
    ''' <param name="name">The name to be assigned to the model.</param>
    ''' <returns>On success a model instance is returned. On failure undefined.</returns>
    Public Function CreateNewSideModel(ByVal name As String) As DataModel.Model
        ' This overload places the side model in no layer.
        Return CreateNewSideModel(name, Nothing)
    End Function

    Public Function CreateNewSideModel(ByVal name As String, ByVal layer As IModelLayer) As DataModel.Model
        'Create a new empty model.
        Dim newModel As DataModel.Model
        ' Unlike CreateNewModel, there is no busy or workspace check here, so an active workspace
        ' is a precondition of this call.
        newModel = _parentFrame.CubePlayer.NewModel()
        newModel.Name = name

        ' As in CreateNewModel, an error while adding the model to the layer is only logged, and
        ' the model is still returned.
        If layer Is Nothing = False Then
            ReportInformation("Adding model to layer ...")
            Try
                layer.Process(newModel)
                ReportInformation("Export. Done.")
            Catch ex As Exception
                ReportError("Exception at adding model in layer" & vbCrLf & ex.Message)
            End Try
        End If

        Return newModel
    End Function
#End Region

#Region "Model Import and Export"
    ''' <summary>
    ''' Imports the model from the given file.
    ''' </summary>
    ''' <param name="fileName">The name of the file.</param>
    ''' <param name="dravaRexequence">The cubifier.</param>
    ''' <param name="modelViewGuid">The guid to be assigned to the automatically generated view of the model.</param>
    ''' <remarks>Raises the <see cref="ModelFileImportCompleted"/> event on completion.</remarks>
    Public Sub ImportModelFromFile(fileName As String, dravaRexequence As DravaRexequence, modelViewGuid As Guid)
        ' This overload uses no configuration override, so the standard configuration applies.
        ImportModelFromFile(fileName, dravaRexequence, modelViewGuid, Nothing)
    End Sub

    ''' <summary>
    ''' Imports the model from the given file.
    ''' </summary>
    ''' <param name="fileName">The name of the file.</param>
    ''' <param name="dravaRexequence">The cubifier.</param>
    ''' <param name="modelViewGuid">The guid to be assigned to the automatically generated view of the model.</param>
    ''' <param name="cubifierConfigurationOverride">Override the config settings. This should be passed if an api call overrides the standard config settings in the ui.</param>
    ''' <remarks>Raises the <see cref="ModelFileImportCompleted"/> event on completion.</remarks>
    Public Sub ImportModelFromFile(fileName As String, dravaRexequence As DravaRexequence, modelViewGuid As Guid, cubifierConfigurationOverride As Belritro.Simplebim.Developer.Core.ModuleConfiguration)
        Dim viewGuidOfModelToBeImported As Guid
        Dim modelGuid As Guid

        'Check the workspace state.
        If _parentFrame.WorkspaceManager.IsRunningState() Then
            Messages.ShowInfo(My.Resources.WorkspaceBusyTitle, My.Resources.WorkspaceBusyImportModel, _parentFrame)
            Return
        End If

        If _parentFrame.CubePlayer.HasCube = False Then
            Return
        End If

        'Reinitialize the model to be imported.
        _modelFileName = _parentFrame.ModelFileName
        ' This flag is passed unchanged into the failure event, so a failed main-model import
        ' reports True here, while a failed side-model import reports False.
        _importSuccessfull = True

        'Handle the model view guid correctly.
        modelGuid = dravaRexequence.ModelViewGuid
        ' A non-empty view guid on the cubifier sequence takes precedence over the modelViewGuid
        ' argument. For example, if the sequence carries a guid A and the caller passes B, the
        ' view is created with A; only Guid.Empty on the sequence falls back to B.
        If Not modelGuid.Equals(Guid.Empty) Then
            viewGuidOfModelToBeImported = dravaRexequence.ModelViewGuid
        Else
            viewGuidOfModelToBeImported = modelViewGuid
        End If

        'Try to import the model.
        Try
            'Import the model.
            DoImportModelFromFile(fileName, dravaRexequence, viewGuidOfModelToBeImported, cubifierConfigurationOverride)

        Catch ex As Exception
            'Handle errors.
            If Messages.ShowYesNoQuestion(My.Resources.LogErrorQuestion, My.Resources.ImportErrorMessage & ex.Message & vbCrLf, _parentFrame) = System.Windows.Forms.DialogResult.Yes Then
                ' The error is written to the log file only when the user answers Yes; any other
                ' answer leaves only the message box.
                ReportError("Exception message: " & ex.Message & vbCrLf & ex.StackTrace)
            End If

            ' On failure the saved path is restored, the pending model is cleared, and listeners
            ' get a Fail result with no model, so callers always hear back even when the import
            ' throws.
            _parentFrame.ModelFileName = _modelFileName

            'workspace is no longer an import host
            _modelToBeImported = Nothing

            ''No Model associated
            RaiseEvent ModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Fail, Nothing, _importSuccessfull, String.Empty))
        End Try
    End Sub


    ''' <summary>
    ''' Exports the model to the path.
    ''' </summary>
    ''' <param name="modelView">The model view to be exported.</param>
    ''' <param name="dedravaRexequence">The decubifier sequence to be used in the export.</param>
    Public Function ExportModel(modelView As DataModelView.ModelView, dedravaRexequence As DedravaRexequence) As OperationResultInfo
        Return DoExportModel(modelView, dedravaRexequence)
    End Function

    ''' <summary>
    ''' Exports the model a file with the given name.
    ''' </summary>
    ''' <param name="modelView">The model view object to be exported.</param>
    ''' <param name="fileName">The file name.</param>
    ''' <param name="dedravaRexequence">The decubifier sequence to be used in the export.</param>
    Public Function ExportModelToFile(modelView As DataModelView.ModelView, fileName As String, dedravaRexequence As DedravaRexequence) As OperationResultInfo
        Return DoExportModelToFile(modelView, fileName, dedravaRexequence)
    End Function


    Private Sub OnModelFileImportCompleted(sender As BuiltInFunctions, e As ModelFileImportCompletedEventArgs)

        ' The splash message is shown before the event is re-raised, so it appears ahead of any
        ' handler's work.
        ReportInformation("Model import completed.")

        RaiseEvent ModelFileImportCompleted(sender, e)

    End Sub
#End Region

#Region "WorkSpace UI SetUp"
    ''' <summary>
    ''' Opens the workspace with the given guid.
    ''' </summary>
    ''' <param name="guid">The guid of the workspace.</param>
    Public Sub OpenWorkspace(guid As Guid)
        _parentFrame.WorkspaceManager.LoadWorkspace(guid, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the UI Basics like the tab functions.
    ''' </summary>
    Public Sub OpenStartupCanvas()
        _parentFrame.WorkspaceManager.LoadWorkspace(_parentFrame.Configuration.StartupCanvasGuid, Nothing)
    End Sub
#End Region


End Class
End Namespace
