' Exports the in-scope part of a data model view to an IFC file, either plain or zipped, by
' filling an IFC engine model created from a template. Decubify stores the view, model and cube,
' attaches the model to the configuration reader, runs DecubifierRun and turns its
' OperationResultInfo into a Boolean, reporting any message or exception. DecubifierRun chooses
' the output form from the file extension and a template from the IFC version. It then drives a
' ModelWriter through three progress sections: entities, project root, then values and
' connectivity. Finally it saves the entity maps, writes the file and closes the engine model.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Validations
Imports System.IO
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.Progress
Imports ModelSettings

#End Region 'Imports

Namespace Belritro.Simplebim.Developer.Core.Modules.IFC4Dedravarex

    ''' <summary>
    ''' Command for decubifying the cube into native Ifc File.
    ''' </summary>
    Public Class Decubifier
        Implements IFileDecubifierModule
        Implements IWithModuleConfiguration
        Implements IWithProgressReporting

#Region "Member Variables"

        ''' <summary>
        ''' Target path set through FileName. DecubifierRun reads its extension to choose the output
        ''' form and saves to it.
        ''' </summary>
        Private mIfcFileName As String
        ''' <summary>
        ''' Set from the extension at the start of each run. It selects between writing a zip
        ''' archive and saving the file directly.
        ''' </summary>
        Private mIfcFileType As IfcFileType
        Private mCube As Cube
        Private mModel As DataModel.Model
        Private mModelViewAppInfo As DataModelView.ModelView
        ''' <summary>
        ''' Supplies the schema name, IFC version and module configuration. GetFileNameProposal,
        ''' Decubify and Configuration all dereference it, so it must be set before any of them is
        ''' used.
        ''' </summary>
        Private mModelConfiguration As ModelSettingsReader
        ''' <summary>
        ''' Resolved from the cube at the start of each run. Its key names the column whose cell
        ''' status decides which rows of ordinary tables are written.
        ''' </summary>
        Private mGuidIdentity As SemanticIdentity

#End Region 'Member Variables

#Region "IDecubifierModule Interface Members"

        ''' <summary>
        ''' Gets the universally unique identifier (UUID/GUID) of the module.
        ''' </summary>
        Public ReadOnly Property Guid() As System.Guid Implements IDecubifierModuleBase.Guid
            Get
                ' A fixed literal, so every instance reports the same module identity.
                Return New System.Guid("10000000-0000-0010-8000-00AA00389B71")
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the IDecubifierModuleBase implementation.
        ''' </summary>
        Public ReadOnly Property Name() As String Implements IDecubifierModuleBase.Name
            Get
                Return "IFC"
            End Get
        End Property

        ''' <summary>
        ''' Gets a description of the IDecubifierModuleBase implementation.
        ''' </summary>
        Public ReadOnly Property Description() As String Implements IDecubifierModuleBase.Description
            Get
                Return "IFC file decubification command."
            End Get
        End Property

        Public ReadOnly Property Enabled() As Boolean Implements IModuleBase.Enabled
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets an image used for representation as icon in button or menu bar.
        ''' </summary>
        Public ReadOnly Property Image() As Bitmap Implements IDecubifierModuleBase.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property FileFilter() As String Implements IFileDecubifierModule.FileFilter
            Get
                ' Pairs of display text and wildcard patterns separated by '|', in the format used
                ' by standard file dialogs.
                Return "IFC File (*.ifc,*.ifcXml,*.ifcZip)|*.ifc;*.ifcXml;*.ifcZip|Ifc Files (*.ifc)|*.ifc|Ifc Xml Files (*.ifcXml)|*.ifcXml"
            End Get
        End Property

        Public ReadOnly Property DefaultFileExtension() As String Implements IFileDecubifierModule.DefaultFileExtension
            Get
                Return ".ifc"
            End Get
        End Property

        Public Property FileName() As String Implements IFileDecubifierModule.FileName
            Get
                Return mIfcFileName
            End Get
            Set(ByVal value As String)
                mIfcFileName = value
            End Set
        End Property

        ''' <summary>
        ''' A blank or whitespace name becomes "Model". A name containing the pooled string is cut
        ''' at the last occurrence of that string. The schema name from the configuration is then
        ''' appended, so a blank name yields "Model" followed by the schema name.
        ''' </summary>
        Public Function GetFileNameProposal(ByVal modelName As String) As String Implements IFileDecubifierModule.GetFileNameProposal
            Dim strExt As String = String.Empty
            If String.IsNullOrWhiteSpace(modelName) Then
                modelName = "Model"
            ElseIf modelName.Contains(StringPool.StringTable.GetString(914)) Then
                ' LastIndexOf means only the final occurrence and everything after it are dropped;
                ' earlier occurrences stay in the name.
                modelName = modelName.Substring(0, modelName.LastIndexOf(StringPool.StringTable.GetString(914)))
            End If
            strExt = mModelConfiguration.GetSchemaName()
            Return modelName & strExt
        End Function


        ''' <summary>
        ''' Decubifies the cube into an ifc tad file.
        ''' </summary>
        Public Function Decubify(ByVal modelView As DataModelView.ModelView) As Boolean Implements IDecubifierModule.Decubify
            ' DecubifierRun reads these fields rather than taking parameters, so they must be
            ' assigned before the run starts.
            Me.mModelViewAppInfo = modelView
            mModel = modelView.Model
            mCube = mModel.Cube
            '
            'Set Ifc/Schema version
            mModelConfiguration.AttachModel(mModel)
            '
            'Start Tad binary writer
            Dim result As OperationResultInfo = DecubifierRun()
            ' Ok maps to True. Otherwise a result message is reported in preference to an
            ' exception, and False is returned whether or not anything was reported.
            If result.Result = OperationResult.Ok Then
                Return True
            ElseIf result.HasMessage() Then
                Application.ReportError(String.Format("Ifc file decubification has return a result message.{0}", result.Message))
                Return False
            Else
                If result.HasException() Then
                    Application.ReportError(String.Format("Ifc file decubification has thrown an exception.{0}", result.Exception))
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' Decubifies the cube into an ifc tad file.
        ''' </summary>
        Private Function DecubifierRun() As OperationResultInfo
            ' Engine model handle. The Finally block treats 0 as "no model open", so it is cleared
            ' after an explicit close.
            Dim ifcModel As Int64
            Dim ifcEntityWriter As ModelWriter = Nothing
            Dim completedSteps As Integer = 0
            Dim templateFile As String
            mGuidIdentity = Identities.GetIdentity(StandardIdentity.GuidId, mCube)
            Dim ifcFile As FileInfo = New FileInfo(FileName)
            ' The comparison is lower-cased, so "Site.IFCZIP" is accepted as a zip target. Any
            ' other extension returns an exception result before an engine model is created.
            Select Case ifcFile.Extension.ToLowerInvariant()
                Case ".ifc"
                    mIfcFileType = IfcFileType.Ifc
                Case ".ifczip"
                    mIfcFileType = IfcFileType.IfcZip
                Case ".ifcxml"
                    Return New OperationResultInfo(OperationResult.Exception, String.Format("Unsupported file extension for decubification of ifc file.{0}", ifcFile.Extension))
                Case Else
                    Return New OperationResultInfo(OperationResult.Exception, String.Format("Unsupported file extension for decubification of ifc file.{0}", ifcFile.Extension))
            End Select
            '
            'Create new IFC Tad from template
            If mModelConfiguration.GetIfcVersion() = IfcVersion.IFC4 Then
                templateFile = My.Application.Info.DirectoryPath & "\Resources\IFC4TemplateFile1.tad"
                If Not File.Exists(templateFile) Then
                    templateFile = My.Application.Info.DirectoryPath & "\IFC4TemplateFile1.tad"
                End If
            ElseIf mModelConfiguration.GetIfcVersion() = IfcVersion.IFC4x3 Then
                templateFile = My.Application.Info.DirectoryPath & StringPool.StringTable.GetString(1310)
                If Not File.Exists(templateFile) Then
                    templateFile = My.Application.Info.DirectoryPath & StringPool.StringTable.GetString(1358)
                End If
            Else
                Return New OperationResultInfo(OperationResult.Exception, "Decubifying Ifc 4x3 cube is not yet release.")
            End If
            ' Checked after the fallback, so the run fails only when both candidate paths are
            ' missing. No engine model exists yet at this point.
            If Not File.Exists(templateFile) Then
                Return New OperationResultInfo(OperationResult.Exception, String.Format("IFC template file does not exists: {0}", templateFile))
            End If
            ' The model is created from the template outside the Try. From here on, the Finally
            ' block is responsible for closing it if anything throws.
            ifcModel = IfcEngine.sdaiCreateModelBN(1, vbNullString, templateFile)
            Try
            ifcEntityWriter = New ModelWriter(mModelViewAppInfo, ifcModel, mModelConfiguration)
            '
            'Step 1: Write Ifc entities
            ifcEntityWriter.Initialise(ifcModel)
            ' Progress counters are reset before BeginImport, so a writer reused from an earlier
            ' run does not carry over stale counts.
            If ifcEntityWriter.IsProgress Then
                ifcEntityWriter.ResetProgress()
            End If
            ifcEntityWriter.BeginImport()
            RaiseEvent ProgressSectionStarted(mModelViewAppInfo.InScopeTables.Count, 40)
            ' First pass over tables. Dependency tables write every in-scope row. Property tables
            ' that are not selection tables write only rows whose owning row is in scope. Other
            ' tables that have the guid column write only rows with an in-scope owner and an
            ' Import status in the guid cell. Any other table writes nothing.
            For Each sourceTableApp As TableView In mModelViewAppInfo.InScopeTables
                If sourceTableApp.InScopeRows.Count > 0 Then
                    RaiseEvent ProgressInfoChanged(sourceTableApp.Name)
                    If ifcEntityWriter.IsDependencyTable(sourceTableApp.ModelTable) Then
                        For Each sourceRowApp As RowView In sourceTableApp.InScopeRows
                            ifcEntityWriter.WriteEntity(ifcModel, sourceRowApp)
                        Next
                    ElseIf ifcEntityWriter.IsPropertyTable(sourceTableApp.ModelTable) AndAlso Not ifcEntityWriter.IsSelectionTable(sourceTableApp.KeyValue) Then
                        For Each sourceRowApp As RowView In sourceTableApp.InScopeRows
                            If ifcEntityWriter.IsOwningRowInScope(sourceRowApp) Then
                                ifcEntityWriter.WriteEntity(ifcModel, sourceRowApp)
                            End If
                        Next
                    ElseIf sourceTableApp.ModelTable.Columns.Contains(mGuidIdentity.Key) Then
                        For Each sourceRowApp As RowView In sourceTableApp.InScopeRows
                            If ifcEntityWriter.IsOwningRowInScope(sourceRowApp) AndAlso sourceRowApp.ModelRow.Cells(mGuidIdentity.Key).Status = CellStatus.Import Then
                                ifcEntityWriter.WriteEntity(ifcModel, sourceRowApp)
                            End If
                        Next
                    End If
                End If
                ' Incremented for every table, including empty or skipped ones, so the final count
                ' equals InScopeTables.Count, the section size announced above.
                completedSteps += 1
                RaiseEvent TaskStepsCompleted(completedSteps)
            Next
            ' Related objects and value entities are written only after all row entities exist;
            ' EndImport then closes the entity phase.
            ifcEntityWriter.WriteRelatedObject()
            ifcEntityWriter.WriteValueEntities()
            ifcEntityWriter.EndImport()
            RaiseEvent ProgressSectionCompleted()
            '
            'Step 2: Write Ifc Root
            RaiseEvent ProgressSectionStarted(mModelViewAppInfo.InScopeTables.Count, 30)
            ' The project root is written after all entities have been created.
            ifcEntityWriter.WriteIfcProject()
            ' completedSteps still holds the table count from the first pass, so this section
            ' reports as fully complete in one step.
            RaiseEvent TaskStepsCompleted(completedSteps)
            RaiseEvent ProgressSectionCompleted()
            '
            'Step 3: Write Ifc values and connectivity
            RaiseEvent ProgressSectionStarted(mModelViewAppInfo.InScopeTables.Count, 30)
            ' Reset so the third section counts from zero over the same table list.
            completedSteps = 0
            If ifcEntityWriter.IsProgress Then
                ifcEntityWriter.ResetValueProgress()
            End If
            ifcEntityWriter.BeginValueImport()
            For Each sourceTableApp As TableView In mModelViewAppInfo.InScopeTables
                RaiseEvent ProgressInfoChanged(sourceTableApp.Name)
                If sourceTableApp.InScopeRows.Count > 0 Then
                    ' Only property and dependency tables receive values. Connectivity is added
                    ' only when enabled, and CompleteTable runs after both steps for that table.
                    If ifcEntityWriter.IsPropertyTable(sourceTableApp.ModelTable) OrElse ifcEntityWriter.IsDependencyTable(sourceTableApp.ModelTable) Then
                        ifcEntityWriter.WriteTableValues(sourceTableApp)
                        If ifcEntityWriter.IsConnectivityEnabled() Then
                            ifcEntityWriter.WriteTableConnectivity(sourceTableApp)
                        End If
                        ifcEntityWriter.CompleteTable(sourceTableApp)
                    End If
                End If
                completedSteps += 1
                RaiseEvent TaskStepsCompleted(completedSteps)
            Next
            '
            'Write Ifc geometry context
            If ifcEntityWriter.RequiresGeometricContext() Then
                Dim ifcTable As Table = mModel.Tables("IfcGeometricRepresentationContext")
                If ifcTable IsNot Nothing Then
                    ifcEntityWriter.WriteGeometricContext(ifcTable)
                End If
            End If
            ifcEntityWriter.EndValueImport()
            ' Relations still pending are written after EndValueImport, once all value writing has
            ' finished.
            If ifcEntityWriter.HasPendingRelations() Then
                ifcEntityWriter.WritePendingRelations(ifcModel)
            End If
            ' The writer is closed here on the normal path. Because the Finally block checks
            ' IsClosed, it will not close the writer a second time.
            If Not ifcEntityWriter.IsClosed() Then
                ifcEntityWriter.Close()
                ifcEntityWriter.ReleaseBuffers()
            End If
            ' The entity and instance maps are saved with the model before the IFC file itself is
            ' written.
            ModelSaver.SaveEntityMaps(mModel, ifcEntityWriter.GetEntityMap(), ifcEntityWriter.GetInstanceMap(), mModelConfiguration.GetIfcVersion())
            '
            'Save Ifc Zip
            If mIfcFileType = IfcFileType.IfcZip Then
                Dim ifcZipFile As FileInfo = New FileInfo(FileName)
                Dim tadFileName As String = ifcZipFile.Name.Substring(0, ifcZipFile.Name.Length - 3)
                Dim ifcTarFile As String = String.Format("{0}/{1}", Cube.GetTempFolder(True), tadFileName)
                '
                'Write original tad file into tar file.
                IfcEngine.sdaiSaveModelBN(ifcModel, ifcTarFile)
                '
                'Add ifcTar file to ifcZip file
                Using zipFile As ZipStorer = ZipStorer.Create(FileName, "IfcXml by " & Application.Name)
                    zipFile.AddFile(ZipStorer.Compression.Deflate, ifcTarFile, tadFileName, String.Empty)
                End Using
                Try
                    File.Delete(ifcTarFile)
                Catch exDeleteTarFile As Exception
                End Try
            ElseIf Application.GetStringEncoding(FileName) = StringEncoding.Unicode Then
                Dim ifcTempFile As String = Cube.GetTempFile(Nothing)
                IfcEngine.sdaiSaveModelBN(ifcModel, ifcTempFile)
                File.Copy(ifcTempFile, FileName, True)
                Try
                    File.Delete(ifcTempFile)
                Catch exDeleteTempFile As Exception
                End Try
            Else
                IfcEngine.sdaiSaveModelBN(ifcModel, FileName)
            End If
            '
            'Close Tad model
            IfcEngine.cleanMemory(ifcModel, 4)
            IfcEngine.sdaiCloseModel(ifcModel)
            ifcModel = 0
            Application.ForceFullGarbageCollection()

            Return New OperationResultInfo(OperationResult.Ok)
            Finally
                ' Runs on success, failure and early exit alike. It closes a writer that is still
                ' open and releases an engine model whose handle is nonzero, for example after an
                ' exception partway through writing.
                If ifcEntityWriter IsNot Nothing AndAlso Not ifcEntityWriter.IsClosed() Then
                    ifcEntityWriter.Close()
                    ifcEntityWriter.ReleaseBuffers()
                End If
                If ifcModel <> 0 Then
                    IfcEngine.cleanMemory(ifcModel, 4)
                    IfcEngine.sdaiCloseModel(ifcModel)
                End If
            End Try
        End Function

#End Region 'IDecubifierModule Interface Members

#Region "Frameworks.IModuleWithConfiguration Interface Members"

        ''' <summary>
        ''' Delegates to the configuration reader, so it needs mModelConfiguration to be set.
        ''' </summary>
        Public ReadOnly Property Configuration() As Runtime.Configuration.ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                Return mModelConfiguration.GetConfiguration()
            End Get
        End Property

#End Region

#Region "IWithProgressReporting Interface Members"

        Public Event ProgressInfoChanged(ByVal node As String) Implements IWithProgressReporting.ProgressInfoChanged

        Public Event ProgressSectionCompleted() Implements IWithProgressReporting.ProgressSectionCompleted

        Public ReadOnly Property ProgressSections() As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
            Get
                ' Three sections are listed, matching the three ProgressSectionStarted calls in
                ' DecubifierRun, whose percentages of 40, 30 and 30 sum to 100.
                Dim steps As New ProgressStepCollection()
                steps.Add(New ProgressStep(StepMessages.WriteEntities))
                steps.Add(New ProgressStep(StepMessages.WriteValues))
                steps.Add(New ProgressStep(StepMessages.WriteConnectivity))

                Return steps
            End Get
        End Property

        ''' <summary>
        ''' DecubifierRun passes the in-scope table count as sectionCount and the section's share of
        ''' the whole run as percent.
        ''' </summary>
        Public Event ProgressSectionStarted(ByVal sectionCount As Integer, ByVal percent As Integer) Implements IWithProgressReporting.ProgressSectionStarted

        Public Event TaskStepsCompleted(ByVal completedStepCount As Integer) Implements IWithProgressReporting.TaskStepsCompleted

#End Region 'IWithProgressReporting Interface Members

    End Class

End Namespace
