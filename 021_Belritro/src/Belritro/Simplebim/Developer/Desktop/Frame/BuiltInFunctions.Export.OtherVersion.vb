' Runs a model-file export through a decubifier module on a background worker, and finishes a
' model import by opening the model it produced. StartModelFileExport resolves the module, copies
' the sequence's configuration into it, asks for a file name when none is given, and stores the
' view, module, file and sequence name in the fields below. It then forces preview on, opens the
' progress window, disables the frame and starts the worker. OpenModel closes the progress window,
' wires up a newly created model, activates it and raises the import-completed event with either
' success or failure.
Imports System.ComponentModel
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common

' Members of BuiltInFunctions.Export that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

    ''' <summary>
    ''' State shared between starting an operation and the completion code that runs after the
    ''' worker, so each must be set before the worker starts.
    ''' </summary>
    Dim parentFrame As DockFrame

    Dim operationId As Guid
    Dim currentModel As Model
    Dim exportModelView As ModelView
    Dim importSequence As DravaRexequence
    Dim cubifierModule As ICubifierModule
    Dim tempFileCubifierModule As ITempFileCubifierModule
    Dim decubifierModule As IDecubifierModule
    Dim exportFileName As String
    Dim exportFileInfo As FileInfo
    Dim exportSequenceName As String
    Dim isNewModel As Boolean
    Dim importFileName As String

#Region " Public methods "

    Public Sub StartModelFileExport(modelView As ModelView, fileName As String, dedravaRexequence As DedravaRexequence)

        Dim decubifier As IDecubifierModule
        Dim fileDecubifier As IFileDecubifierModule
        Dim defaultFileName As String
        Dim progressSteps As ProgressStepCollection

        ' Exits without a message when the sequence's module is missing or cannot write to a file.
        decubifier = DirectCast(parentFrame.FrameModules.GetModule(dedravaRexequence.FrameModuleID), IDecubifierModule)

        If decubifier Is Nothing Then

            Exit Sub

        End If

        If Not TypeOf decubifier Is IFileDecubifierModule Then

            Exit Sub

        End If

        If TypeOf decubifier Is IWithModuleConfiguration Then

            Call dedravaRexequence.ModuleConfiguration.CopyTo(DirectCast(decubifier, IWithModuleConfiguration).ModuleConfiguration)

        End If

        fileDecubifier = DirectCast(decubifier, IFileDecubifierModule)

        ' With no file name, a default is derived from the model's file name. If the dialog throws
        ' with that default, the default is shown in a message box and the user is asked again
        ' with no default.
        If String.IsNullOrEmpty(fileName) Then

            defaultFileName = fileDecubifier.GetDefaultFileName(modelView.Model.FileName)

            Try

                fileName = AskExportFileName(fileDecubifier.FileFilter, defaultFileName, fileDecubifier.DefaultExtension)

            Catch ex As Exception

                Call MessageBox.Show("Az elemzés eredménye kimeneti fájlnév:" & defaultFileName)
                fileName = AskExportFileName(fileDecubifier.FileFilter, String.Empty, fileDecubifier.DefaultExtension)

            End Try

            ' An empty answer cancels the export before any field or frame state changes.
            If fileName = String.Empty Then

                Exit Sub

            End If

            Call parentFrame.Refresh()

        End If

        fileDecubifier.FileName = fileName

        exportModelView = modelView
        decubifierModule = decubifier

        ' The old preview flag is saved because OpenModel puts it back, but only for a new model.
        previousPreviewRequested = parentFrame.IsPreviewRequested
        parentFrame.IsPreviewRequested = True

        ' Modules that report progress supply their own steps; any other module gets a single
        ' export step.
        If TypeOf decubifier Is IWithProgressReporting Then

            progressSteps = DirectCast(decubifier, IWithProgressReporting).ProgressSteps

        Else

            progressSteps = New ProgressStepCollection()
            progressSteps.Add(New ProgressStep(My.Resources.ExportStepName))

        End If

        exportFileInfo = New FileInfo(fileName)

        Call parentFrame.ProgressWindow.Open(String.Format("{0}", My.Resources.ExportingFile, exportFileInfo.Name), 100, progressSteps)

        exportFileName = fileName
        exportSequenceName = dedravaRexequence.Name

        worker = New BackgroundWorker()
        worker.WorkerSupportsCancellation = True
        worker.WorkerReportsProgress = True

        ' The frame is disabled before the worker starts, so no input reaches it while the export
        ' runs.
        Call parentFrame.DisableUI()
        Call worker.RunWorkerAsync()

    End Sub

#End Region

    Private Sub OpenModel()

        Dim loadedModel As Model
        Dim view As ModelView
        Dim openedAsNew As Boolean
        Dim modelName As String

        Call parentFrame.ProgressWindow.Close()
        Call parentFrame.RecentFiles.Refresh()
        Call parentFrame.Refresh()

        Try

            ' Only a new model gets a model view, a recent-file entry and a project name; an
            ' existing model is just activated.
            If isNewModel Then

                parentFrame.IsPreviewRequested = previousPreviewRequested

                view = parentFrame.Workspace.CreateModelView(operationId, currentModel)
                Call parentFrame.ModelViews.Add(view)

                ' Without a temp-file cubifier, the import is recorded with its sequence name;
                ' otherwise the cubifier's source file is recorded.
                If tempFileCubifierModule Is Nothing Then

                    Call parentFrame.RecentFiles.AddImport(importFileName, importSequence.Name)

                Else

                    Call parentFrame.RecentFiles.AddFile(tempFileCubifierModule.SourceFileName)

                End If

            End If

            loadedModel = currentModel
            openedAsNew = isNewModel

            Call UpdateUserInterface()
            Call loadedModel.Activate()

            If isNewModel Then

                ' The project name is the model file's name without its extension: "house.ifc"
                ' gives "house".
                modelName = Path.GetFileNameWithoutExtension(New FileInfo(loadedModel.FileName).Name)
                Call parentFrame.Workspace.Project.Properties.SetValue("", modelName)

            End If

            Call OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Success, loadedModel, openedAsNew))

        Catch ex As Exception

            Call Logger.LogError(My.Resources.ImportErrorIn & cubifierModule.ToString(), ex.Message, parentFrame)
            Call UpdateUserInterface()
            Call ReleaseImport()
            Call MessageBox.Show("Import sikertelen." & ex.Message)
            Call parentFrame.innerStatusBar.Clear()

            Call OnModelFileImportCompleted(Me, New ModelFileImportCompletedEventArgs(OperationResult.Failed, Nothing, isNewModel, ex))

        End Try

    End Sub

End Class
End Namespace
