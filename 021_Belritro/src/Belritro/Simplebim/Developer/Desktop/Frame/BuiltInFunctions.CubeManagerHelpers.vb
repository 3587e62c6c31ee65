' Exposes single member accesses on cubes, the cube manager and player, the dock frame, cubifier
' and decubifier modules, configuration objects, background workers and Windows Forms controls as
' Friend Shared functions of BuiltInFunctions. Each wrapper takes its target object as the first
' argument and forwards to exactly one member or shared call. It adds no checks, conversions or
' state of its own. Some wrappers belong together in order: a stream from GetStream is released by
' DisposeStream, and a worker from GetWorker or GetCubifyWorker is configured before RunWorker.
' GetApplication, GetInfo and GetDirectory chain to reach the folder of the application's
' assembly.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports CoreApplication = Belritro.Simplebim.Developer.Core.Application

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class BuiltInFunctions

        ''' <summary>
        ''' Calls the parameterless Cube.GetStream; the overloads below forward the same call with a
        ''' file path, a ModelCollection, or both, so the overload chosen decides which variant of
        ''' Cube.GetStream runs. DisposeStream is the matching release call in this file.
        ''' </summary>
        Friend Shared Function GetStream(ByVal cube As Cube) As Stream
            Return cube.GetStream()
        End Function

        Friend Shared Function GetStream(ByVal cube As Cube, ByVal models As ModelCollection) As Stream
            Return cube.GetStream(models)
        End Function

        Friend Shared Function GetStream(ByVal cube As Cube, ByVal filePath As String) As Stream
            Return cube.GetStream(filePath)
        End Function

        Friend Shared Function GetStream(ByVal cube As Cube, ByVal filePath As String, ByVal models As ModelCollection) As Stream
            Return cube.GetStream(filePath, models)
        End Function

        ''' <summary>
        ''' Stream.Dispose may be called more than once without error, but a Nothing argument raises
        ''' NullReferenceException here rather than being ignored.
        ''' </summary>
        Friend Shared Sub DisposeStream(ByVal cubeStream As Stream)
            cubeStream.Dispose()
        End Sub

        Friend Shared Sub SetCubeFileName(ByVal manager As CubeManager, ByVal filePath As String)
            manager.SetCubeFileName(filePath)
        End Sub

        Friend Shared Sub NotifyCubeSavedAs(ByVal presenter As CubePlayer)
            presenter.NotifyCubeSavedAs()
        End Sub

        Friend Shared Sub NotifyCubeSaved(ByVal presenter As CubePlayer)
            presenter.NotifyCubeSaved()
        End Sub

        Friend Shared Sub NewCube(ByVal presenter As CubePlayer)
            presenter.NewCube()
        End Sub

        Friend Shared Sub SetReferenceGeometryStorageType(ByVal cube As Cube, ByVal type As GeometryStorageType)
            cube.ReferenceGeometryStorageType = type
        End Sub

        ''' <summary>
        ''' Returns the configured FileInfo without touching the disk; existence is checked
        ''' separately through the FileExists(FileInfo) overload below.
        ''' </summary>
        Friend Shared Function GetBaseline(ByVal configuration As FrameConfiguration) As FileInfo
            Return configuration.BaselineCubeFile
        End Function

        Friend Shared Function GetBaselineLayer(ByVal configuration As FrameConfiguration) As DravaRexequence
            Return configuration.BaselineCubeLayer
        End Function

        Friend Shared Sub LoadBaselineCube(ByVal manager As CubeManager)
            manager.LoadBaselineCube()
        End Sub

        ''' <summary>
        ''' FileInfo.Exists reflects the state cached by this FileInfo instance, which is filled on
        ''' first property access and not refreshed automatically. A file created or deleted after
        ''' that point can be reported wrongly until Refresh is called.
        ''' </summary>
        Friend Shared Function FileExists(ByVal file As FileInfo) As Boolean
            Return file.Exists
        End Function

        ''' <summary>
        ''' Returns My.Application widened to ApplicationBase, whose Info property GetInfo reads;
        ''' GetDirectory then takes AssemblyInfo.DirectoryPath, the folder holding the application's
        ''' assembly.
        ''' </summary>
        Friend Shared Function GetApplication() As ApplicationBase
            Return My.Application
        End Function

        Friend Shared Function GetInfo(ByVal application As ApplicationBase) As AssemblyInfo
            Return application.Info
        End Function

        Friend Shared Function GetDirectory(ByVal info As AssemblyInfo) As String
            Return info.DirectoryPath
        End Function

        Friend Shared Sub OpenActiveModel(ByVal manager As CubeManager)
            manager.OpenActiveModel()
        End Sub

        Friend Shared Function GetModuleLoader(ByVal frame As DockFrame) As ModuleLoader
            Return frame.ModuleLoader
        End Function

        Friend Shared Function GetCubifierGuid(ByVal sequence As DravaRexequence) As Guid
            Return sequence.CubifierGuid
        End Function

        ''' <summary>
        ''' The loader comes from GetModuleLoader(frame), and the key has the Guid type that
        ''' GetCubifierGuid returns.
        ''' </summary>
        Friend Shared Function GetCubifier(ByVal loader As ModuleLoader, ByVal guid As Guid) As ICubifierModule
            Return loader.GetCubifier(guid)
        End Function

        Friend Shared Sub ViewDataCube(ByVal manager As CubeManager)
            manager.ViewDataCube()
        End Sub

        Friend Shared Function GetCubifierConfiguration(ByVal configuration As DravaRexequence) As ModuleConfiguration
            Return configuration.CubifierConfiguration
        End Function

        Friend Shared Function GetModuleConfiguration(ByVal module_ As IWithModuleConfiguration) As ModuleConfiguration
            Return module_.Configuration
        End Function

        ''' <summary>
        ''' config is the instance whose Copy method runs, and configToCopy is passed in, so the two
        ''' arguments are not interchangeable.
        ''' </summary>
        Friend Shared Sub SetModuleConfiguration(ByVal config As ModuleConfiguration, ByVal configToCopy As ModuleConfiguration)
            config.Copy(configToCopy)
        End Sub

        ''' <summary>
        ''' Same shape as SetModuleConfiguration but calls Override on config with configToUse; the
        ''' two ModuleConfiguration methods stay behind separate wrappers.
        ''' </summary>
        Friend Shared Sub OverrideModuleConfiguration(ByVal config As ModuleConfiguration, ByVal configToUse As ModuleConfiguration)
            config.Override(configToUse)
        End Sub

        Friend Shared Function GetLogConfig(ByVal configuration As FrameConfiguration) As LogConfiguration
            Return configuration.Log
        End Function

        ''' <summary>
        ''' Despite the plural name, returns a Boolean flag read from
        ''' LogConfiguration.ModuleConfigurations, not a collection.
        ''' </summary>
        Friend Shared Function GetModuleConfigurations(ByVal logConfiguration As LogConfiguration) As Boolean
            Return logConfiguration.ModuleConfigurations
        End Function

        Friend Shared Function GetName(ByVal module_ As IModule) As String
            Return module_.Name
        End Function

        ''' <summary>
        ''' Calls the shared CoreApplication.ReportModuleConfiguration, so unlike most wrappers here
        ''' it needs no target instance, only a name and a configuration.
        ''' </summary>
        Friend Shared Sub ReportConfiguration(ByVal name As String, ByVal config As ModuleConfiguration)
            CoreApplication.ReportModuleConfiguration(name, config)
        End Sub

        Friend Shared Function GetCubifierFileFilter(ByVal cubifier As IFileCubifierModule) As String
            Return cubifier.FileFilter
        End Function

        Friend Shared Sub UpdateCubifier(ByVal frame As DockFrame)
            frame.UpdateCubifier()
        End Sub

        ''' <summary>
        ''' File.Exists returns False instead of throwing for Nothing, an empty string, an invalid
        ''' path or a path the caller cannot read, so False does not prove the file is absent.
        ''' </summary>
        Friend Shared Function FileExists(ByVal filePath As String) As Boolean
            Return File.Exists(filePath)
        End Function

        Friend Shared Sub SetCubifierFileName(ByVal cubifier As IFileCubifierModule, ByVal filePath As String)
            cubifier.FileName = filePath
        End Sub

        ''' <summary>
        ''' Form.Show with an owner displays the form modelessly and returns at once; the shown form
        ''' stays above its owner and is minimized and closed along with it.
        ''' </summary>
        Friend Shared Sub ShowForm(ByVal form As Form, ByVal owner As IWin32Window)
            form.Show(owner)
        End Sub

        ''' <summary>
        ''' GetLeft, GetWidth, GetTop and GetHeight read the control's bounds in pixels. These are
        ''' relative to its container, or to the screen for a top-level form.
        ''' </summary>
        Friend Shared Function GetLeft(ByVal control As Control) As Integer
            Return control.Left
        End Function

        Friend Shared Function GetWidth(ByVal control As Control) As Integer
            Return control.Width
        End Function

        ''' <summary>
        ''' One-argument Math.Round rounds halves to even: 249.5 becomes 250, and 250.5 also becomes
        ''' 250. The result stays a Double, so it needs conversion to Integer before it can go to
        ''' SetLeft or SetTop.
        ''' </summary>
        Friend Shared Function Round(ByVal value As Double) As Double
            Return Math.Round(value)
        End Function

        Friend Shared Sub SetLeft(ByVal control As Control, ByVal value As Integer)
            control.Left = value
        End Sub

        Friend Shared Function GetTop(ByVal control As Control) As Integer
            Return control.Top
        End Function

        Friend Shared Function GetHeight(ByVal control As Control) As Integer
            Return control.Height
        End Function

        Friend Shared Sub SetTop(ByVal control As Control, ByVal value As Integer)
            control.Top = value
        End Sub

        ''' <summary>
        ''' Control.Update repaints invalidated regions synchronously instead of waiting for a paint
        ''' message, so a control can show changes while the UI thread is still busy.
        ''' </summary>
        Friend Shared Sub UpdateControl(ByVal control As Control)
            control.Update()
        End Sub

        ''' <summary>
        ''' The returned PrepareResult is read through GetStatus, GetFailMessage, GetFailReason and
        ''' GetInner below.
        ''' </summary>
        Friend Shared Function Prepare(ByVal cubifier As ICubifierModule) As PrepareResult
            Return cubifier.Prepare()
        End Function

        ''' <summary>
        ''' Form.Close on a form displayed with Show also disposes it, so that instance cannot be
        ''' shown again afterwards.
        ''' </summary>
        Friend Shared Sub CloseForm(ByVal form As Form)
            form.Close()
        End Sub

        Friend Shared Function GetStatus(ByVal result As PrepareResult) As OperationResult
            Return result.Result
        End Function

        ''' <summary>
        ''' My.Resources resolves the string for the current UI culture; GetCubifyProgressTitle,
        ''' GetLayerProgressTitle, GetDecubifyProgressTitle, GetAutomaticLayer and GetNormalLayer
        ''' read resources the same way.
        ''' </summary>
        Friend Shared Function GetEmptyFailMessage() As String
            Return My.Resources.EmptyFailMessage
        End Function

        ''' <summary>
        ''' GetFailMessage is a method call on the result, while FailReason and InnerException are
        ''' read as properties.
        ''' </summary>
        Friend Shared Function GetFailMessage(ByVal result As PrepareResult) As String
            Return result.GetFailMessage()
        End Function

        Friend Shared Function GetFailReason(ByVal result As PrepareResult) As Exception
            Return result.FailReason
        End Function

        Friend Shared Function GetInner(ByVal result As PrepareResult) As Exception
            Return result.InnerException
        End Function

        Friend Shared Function GetTempFileName(ByVal cubifier As ITempFileCubifierModule) As String
            Return cubifier.TempFileName
        End Function

        ''' <summary>
        ''' Typed as Object, so the caller has to cast the value before using any member of its
        ''' actual type.
        ''' </summary>
        Friend Shared Function GetDravaRexequences(ByVal configuration As FrameConfiguration) As Object
            Return configuration.DravaRexequences
        End Function

        Friend Shared Function GetBaseCubifierGuid(ByVal cubifier As ITempFileCubifierModule) As Guid
            Return cubifier.BaseDravaRexequenceGuid
        End Function

        Friend Shared Function GetProgressSections(ByVal sequence As IWithProgressReporting) As ProgressStepCollection
            Return sequence.ProgressSections
        End Function

        Friend Shared Function GetCubifyProgressTitle() As String
            Return My.Resources.CubifyProgressTitle
        End Function

        ''' <summary>
        ''' GetCount reads Count on the Guid collection from GetLayers, which is zero when the
        ''' sequence has no layers.
        ''' </summary>
        Friend Shared Function GetLayers(ByVal seq As DravaRexequence) As Collection(Of Guid)
            Return seq.Layers
        End Function

        Friend Shared Function GetCount(ByVal collection As Collection(Of Guid)) As Integer
            Return collection.Count
        End Function

        Friend Shared Function GetLayerProgressTitle() As String
            Return My.Resources.LayerProgressTitle
        End Function

        Friend Shared Function GetMessage(ByVal cubifier As ITempFileCubifierModule) As String
            Return cubifier.Message
        End Function

        ''' <summary>
        ''' Passes the title, the number of sub-tasks and the step collection to
        ''' ProgressManager.Start in that order; IsWorking reads IsRunning on the same manager.
        ''' </summary>
        Friend Shared Sub StartProgress(ByVal progress As ProgressManager, ByVal title As String, ByVal subTasks As Integer, _
                                        ByVal sections As ProgressStepCollection)
            progress.Start(title, subTasks, sections)
        End Sub

        Friend Shared Function GetDecubifyProgressTitle() As String
            Return My.Resources.DecubifyProgressTitle
        End Function

        ''' <summary>
        ''' Despite the short name, calls CloseActiveModel on the player.
        ''' </summary>
        Friend Shared Sub Close(ByVal player As CubePlayer)
            player.CloseActiveModel()
        End Sub

        Friend Shared Sub MakeBaseFormVisible(ByVal frame As DockFrame, ByVal formName As String)
            frame.MakeBaseFormVisible(formName)
        End Sub

        Friend Shared Sub DisplayBaseForm(ByVal frame As DockFrame)
            frame.DisplayBaseForm()
        End Sub

        ''' <summary>
        ''' Shared entry point that runs the instance's DoWork with the given worker; the
        ''' BuiltInFunctions instance is passed explicitly because the wrapper itself has none.
        ''' </summary>
        Friend Shared Sub DoWorkHandler(ByVal background As BuiltInFunctions, ByVal worker As BackgroundWorker)
            background.DoWork(worker)
        End Sub

        ''' <summary>
        ''' The two setters below take effect on this worker. ReportProgress throws
        ''' InvalidOperationException when WorkerReportsProgress is False, and CancelAsync does the
        ''' same when WorkerSupportsCancellation is False.
        ''' </summary>
        Friend Shared Function GetWorker(ByVal functions As BuiltInFunctions) As BackgroundWorker
            Return functions.CreateWorker()
        End Function

        Friend Shared Sub SetWorkerReportsProgress(ByVal worker As BackgroundWorker, ByVal value As Boolean)
            worker.WorkerReportsProgress = value
        End Sub

        Friend Shared Sub SetWorkerSupportsCancellation(ByVal worker As BackgroundWorker, ByVal value As Boolean)
            worker.WorkerSupportsCancellation = value
        End Sub

        ''' <summary>
        ''' RunWorkerAsync raises DoWork on a thread-pool thread. It throws
        ''' InvalidOperationException if the worker is still busy, so a second run needs the first
        ''' to have completed or a new worker.
        ''' </summary>
        Friend Shared Sub RunWorker(ByVal worker As BackgroundWorker)
            worker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' Assigns through the model's property setter; 3D and 2D reference geometry are set by
        ''' separate wrappers.
        ''' </summary>
        Friend Shared Sub SetReferenceGeometry3D(ByVal model As Model, ByVal geometry As ReferenceGeometry3D)
            model.ReferenceGeometry3D = geometry
        End Sub

        Friend Shared Sub SetReferenceGeometry2D(ByVal model As Model, ByVal geometry As ReferenceGeometry2D)
            model.ReferenceGeometry2D = geometry
        End Sub

        Friend Shared Function GetModelName(ByVal cubifier As ITempFileCubifierModule) As String
            Return cubifier.ModelName
        End Function

        ''' <summary>
        ''' Despite the name order, forwards the path to CubeManager.SaveCubeAs.
        ''' </summary>
        Friend Shared Sub SaveAsCube(ByVal manager As CubeManager, ByVal file As String)
            manager.SaveCubeAs(file)
        End Sub

        Friend Shared Function GetCubifierMruName(ByVal sequence As DravaRexequence) As String
            Return sequence.MruName
        End Function

        ''' <summary>
        ''' SaveAsLayerMru and SaveAsDecubifierMru both take the name first and the path second, but
        ''' call different CubeManager methods.
        ''' </summary>
        Friend Shared Sub SaveAsLayerMru(ByVal manager As CubeManager, ByVal name As String, ByVal path As String)
            manager.AddSequenceToLayerMru(name, path)
        End Sub

        Friend Shared Sub ResumeEvents(ByVal model As Model)
            model.ResumeEvents()
        End Sub

        ''' <summary>
        ''' Path.GetFileNameWithoutExtension strips the folder and only the last extension:
        ''' "models\site.ifc" gives "site", "site.v2.ifc" gives "site.v2", and Nothing gives
        ''' Nothing.
        ''' </summary>
        Friend Shared Function GetFileName(ByVal file As String) As String
            Return Path.GetFileNameWithoutExtension(file)
        End Function

        Friend Shared Function GetDecubiferGuid(ByVal sequence As DedravaRexequence) As Guid
            Return sequence.DecubifierGuid
        End Function

        Friend Shared Function GetDecubifier(ByVal loader As ModuleLoader, ByVal guid As Guid) As IDecubifierModule
            Return loader.GetDecubifier(guid)
        End Function

        Friend Shared Function GetDecubifierConfiguration(ByVal sequence As DedravaRexequence) As ModuleConfiguration
            Return sequence.DecubifierConfiguration
        End Function

        ''' <summary>
        ''' Returns the Boolean from the decubifier's Decubify for the given view; GetActiveModel
        ''' reads the Model of the same view.
        ''' </summary>
        Friend Shared Function Decubify(ByVal decubifier As IDecubifierModule, ByVal view As ModelView) As Boolean
            Return decubifier.Decubify(view)
        End Function

        Friend Shared Function IsWorking(ByVal progress As ProgressManager) As Boolean
            Return progress.IsRunning
        End Function

        Friend Shared Function GetActiveModel(ByVal view As ModelView) As Model
            Return view.Model
        End Function

        ''' <summary>
        ''' The decubifier builds the proposal from the last used name. GetDecubifierFileFilter and
        ''' GetFileExtension supply its filter and default extension, and SetDialogFileName writes a
        ''' name into a FileDialog.
        ''' </summary>
        Friend Shared Function GetFileNameProposal(ByVal decubifier As IFileDecubifierModule, ByVal lastUsed As String) As String
            Return decubifier.GetFileNameProposal(lastUsed)
        End Function

        Friend Shared Function GetDecubifierFileFilter(ByVal decubifier As IFileDecubifierModule) As String
            Return decubifier.FileFilter
        End Function

        Friend Shared Function GetFileExtension(ByVal decubifier As IFileDecubifierModule) As String
            Return decubifier.DefaultFileExtension
        End Function

        Friend Shared Sub SetDecubifierFileName(ByVal decubifier As IFileDecubifierModule, ByVal value As String)
            decubifier.FileName = value
        End Sub

        ''' <summary>
        ''' DisableUI and EnableUI are separate frame calls, and no pairing between them is enforced
        ''' here.
        ''' </summary>
        Friend Shared Sub DisableUI(ByVal frame As DockFrame)
            frame.DisableUI()
        End Sub

        Friend Shared Function GetDecubifierMruName(ByVal sequence As DedravaRexequence) As String
            Return sequence.MruName
        End Function

        Friend Shared Sub SaveAsDecubifierMru(ByVal manager As CubeManager, ByVal name As String, ByVal path As String)
            manager.AddSequenceToDecubifierMru(name, path)
        End Sub

        Friend Shared Sub EnableUI(ByVal frame As DockFrame)
            frame.EnableUI()
        End Sub

        Friend Shared Function GetAutomaticLayer() As String
            Return My.Resources.AutomaticLayer
        End Function

        Friend Shared Function GetNormalLayer() As String
            Return My.Resources.NormalLayer
        End Function

        ''' <summary>
        ''' Shared entry point to the instance's CubificationCompleted, shaped like DoWorkHandler;
        ''' GetCubifyWorker returns the worker from CreateCubifyWorker.
        ''' </summary>
        Friend Shared Sub OnCubificationCompleted(ByVal functions As BuiltInFunctions, ByVal worker As BackgroundWorker)
            functions.CubificationCompleted(worker)
        End Sub

        Friend Shared Function GetCubifyWorker(ByVal functions As BuiltInFunctions) As BackgroundWorker
            Return functions.CreateCubifyWorker()
        End Function

        Friend Shared Sub Cleanup(ByVal cubifier As ITempFileCubifierModule)
            cubifier.Cleanup()
        End Sub

        Friend Shared Sub Optimize(ByVal cube As Cube)
            cube.Optimize()
        End Sub

        ''' <summary>
        ''' Unlike Optimize above, which runs on a cube, this delegates to the shared
        ''' CoreApplication.ForceFullGarbageCollection and takes no target.
        ''' </summary>
        Friend Shared Sub ForceFullGarbageCollection()
            CoreApplication.ForceFullGarbageCollection()
        End Sub

        Friend Shared Sub SetDialogFileName(ByVal dialog As FileDialog, ByVal value As String)
            dialog.FileName = value
        End Sub

        ''' <summary>
        ''' FileInfo.DirectoryName gives the full path of the parent folder, not just its name: a
        ''' file inside a folder named "models" yields a full path ending in "models".
        ''' </summary>
        Friend Shared Function GetDirectoryName(ByVal file As FileInfo) As String
            Return file.DirectoryName
        End Function

    End Class
End Namespace
