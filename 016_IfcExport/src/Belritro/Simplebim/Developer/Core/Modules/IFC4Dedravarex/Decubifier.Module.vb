' Exports the in-scope tables and rows of a data model view to an IFC file, using an IfcEngine
' model driven by an IfcExporter. The public Decubify stores the view, model and cube in fields
' and loads the configuration from the model. It then runs the private Decubify, which picks the
' output format from the file extension and a schema metadata file from the configured IFC
' version. Only then does it create the engine model and call the exporter in a fixed order: row
' entries, instance/group/relation completion, row export, table export, layer grouping, styles,
' finalization and save. Progress events are raised throughout, and a Finally block closes the
' engine model on any exit after it was created.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace Belritro.simplebim.Developer.Core.Modules.IFC4Dedravarex
    Public Class Decubifier
        Implements Runtime.Exchange.IFileDecubifierModule
        Implements IWithModuleConfiguration
        Implements Progress.IWithProgressReporting

#Region "Basic Module Properties"

        ''' <summary>
        ''' A new Guid is parsed from the same constant on each read, so every read yields an equal
        ''' value.
        ''' </summary>
        Public ReadOnly Property [Guid]() As System.Guid Implements Runtime.Exchange.IFileDecubifierModule.Guid
            Get
                Return New Guid("6A997E89-DAE3-4037-95C1-350EC94A48EF")
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements Runtime.Exchange.IFileDecubifierModule.Name
            Get
                Return "Belritro IFC4 Decubifier"
            End Get
        End Property

        Public ReadOnly Property Description() As String Implements Runtime.Exchange.IFileDecubifierModule.Description
            Get
                Return "Belritro IFC4 Decubifier (*.ifc)"
            End Get
        End Property

        Public ReadOnly Property Enabled() As Boolean Implements Runtime.Exchange.IFileDecubifierModule.Enabled
            Get
                'Always return True to be enabled by default
                Return True
            End Get
        End Property

        Public ReadOnly Property Image() As System.Drawing.Bitmap Implements Runtime.Exchange.IFileDecubifierModule.Image
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region "Basic FileDecubifierModule Properties"

        ''' <summary>
        ''' Description and pattern are separated by "|", the usual file-dialog filter format.
        ''' </summary>
        Public ReadOnly Property FileFilter() As String Implements Runtime.Exchange.IFileDecubifierModule.FileFilter
            Get
                Return "Belritro IFC4 Decubifier (*.ifc) |*.ifc"
            End Get
        End Property

        Public ReadOnly Property DefaultFileExtension() As String Implements Runtime.Exchange.IFileDecubifierModule.DefaultFileExtension
            Get
                Return "*.ifc"
            End Get
        End Property

        ''' <summary>
        ''' The private Decubify reads FileName both to choose the output format and as the save
        ''' target, so it must be set before Decubify is called.
        ''' </summary>
        Private _FileName As String

        Public Property FileName As String Implements Runtime.Exchange.IFileDecubifierModule.FileName
            Get
                Return _FileName
            End Get
            Set(value As String)
                _FileName = value
            End Set
        End Property

        ''' <summary>
        ''' Drops the last extension and appends the configuration's formatted name; e.g.
        ''' "Tower.v2.ifc" becomes "Tower.v2" followed by GetFormattedName(). A null, empty or
        ''' whitespace name becomes "IFC_FILE" instead.
        ''' </summary>
        Public Function GetFileNameProposal(modelName As String) As String Implements Runtime.Exchange.IFileDecubifierModule.GetFileNameProposal

            If String.IsNullOrWhiteSpace(modelName) Then
                modelName = "IFC_FILE"
            Else
                If modelName.Contains(".") Then
                    modelName = modelName.Substring(0, modelName.LastIndexOf("."))
                End If
            End If

            Dim Result As String = String.Empty

            Result = _configuration.GetFormattedName()

            Return modelName & Result

        End Function

#End Region

#Region "Decubification Methods"

        ''' <summary>
        ''' Returns True only for OperationResult.Success. On failure it reports the message if
        ''' there is one, otherwise the exception if there is one, and returns False without
        ''' reporting when neither is present.
        ''' </summary>
        Public Function Decubify(modelView As DataModelView.ModelView) As Boolean Implements Runtime.Exchange.IFileDecubifierModule.Decubify

            'Set Model and Cube
            _modelView = modelView
            _model = modelView.Model
            _cubeDestination = _model.Cube

            ' Must run before the private Decubify, which reads the IFC version and passes this
            ' configuration to the exporter.
            _configuration.Load(_model)

            Dim Result = Decubify()

            If Result.Result = OperationResult.Success Then
                Return True
            Else
                If (Result.HasMessage) Then
                    Application.ReportError(String.Format("Error decubifying to file. {0}", Result.Message))
                Else
                    If (Result.HasException) Then
                        Application.ReportError(String.Format("Exception decubifying to file. {0}", Result.Exception))
                    End If
                End If
                Return False
            End If

        End Function

        ''' <summary>
        ''' Set by the public Decubify and read by the private one; calling the private Decubify
        ''' before they are set would leave them Nothing.
        ''' </summary>
        Dim _modelView As DataModelView.ModelView
        Dim _model As DataModel.Model
        Dim _cubeDestination As Cube
        ''' <summary>
        ''' Created with the instance and reloaded from the model on each Decubify call.
        ''' </summary>
        Dim _configuration As New ExportConfiguration.DecubifierConfiguration()

        ''' <summary>
        ''' Chosen from the file extension at the start of the private Decubify and read again at
        ''' save time to pick the save path.
        ''' </summary>
        Dim _idVersion As IfcFileType
        Dim _identityHULCode As Identification.ClassificationKey
        Dim _identityIfcVersion As Identification.ClassificationKey
        Dim _identityEntityType As Identification.ClassificationKey
        ''' <summary>
        ''' Looked up in the destination cube at each export start; its Key names the column checked
        ''' in the first pass.
        ''' </summary>
        Dim _EntityIdentification As Identification.SemanticIdentity
        Dim _identityClassification As Identification.ClassificationKey


        ''' <summary>
        ''' Extension, version and schema-file failures return an error result before the engine
        ''' model exists, so they need no cleanup.
        ''' </summary>
        Private Function Decubify() As OperationResultInfo

            Dim _decubifierIFC As IfcExport.IfcExporter = Nothing

            Dim lModelIfc As Int64

            Dim recordsCreation As Int32

            recordsCreation = 0

            'Define Filters Initial Identities
            _EntityIdentification = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("77C2CD1B-8BA0-4A34-A627-5240CC35A68F", _cubeDestination)
            ' FileInfo.Extension includes the dot, so "Model.IFC" gives ".ifc" after lowering.
            Dim FileInfo = New System.IO.FileInfo(FileName)

            ' Only ".ifc", ".ifcxml" and ".ifczip" are accepted, in any letter case; the result
            ' picks the save path at the end.
            Select Case FileInfo.Extension.ToLowerInvariant()
                Case Is = ".ifc"
                    _idVersion = IfcFileType.Ifc
                Case Is = ".ifcxml"
                    _idVersion = IfcFileType.IfcXml
                Case Is = ".ifczip"
                    _idVersion = IfcFileType.IfcZip
                ' An empty extension means the file name has no dot-suffix, e.g. "Model".
                Case Is = ""
                    Return New OperationResultInfo(OperationResult.Errors, String.Format("IFC file extension missing for {0}", FileInfo.Name))
                Case Else
                    Return New OperationResultInfo(OperationResult.Errors, String.Format("IFC file extension unknown for {0}", FileInfo.Extension))
            End Select

            Dim lStepModelName As String

            ' The schema metadata file is expected in the application's own directory; versions
            ' other than Ifc4 and Ifc4x3 stop here.
            If _configuration.GetIfcVersion() = IfcVersion.Ifc4 Then

                lStepModelName = System.IO.Path.Combine(Global.My.Application.Info.DirectoryPath, "ifc4.MetadataEntity.xml")

            Else

                If _configuration.GetIfcVersion() = IfcVersion.Ifc4x3 Then

                    lStepModelName = System.IO.Path.Combine(Global.My.Application.Info.DirectoryPath, "ifc4x3_add2.MetadataEntity.xml")

                Else
                    Return New OperationResultInfo(OperationResult.Errors, "Export configuration not supported yet")
                End If

            End If

            If Not System.IO.File.Exists(lStepModelName) Then
                Return New OperationResultInfo(OperationResult.Errors, String.Format("IFC schema file does not exist: {0}", lStepModelName))
            End If

            ' The returned handle is what the Finally block tests against zero to decide whether
            ' to clean up and close.
            lModelIfc = IfcEngine.sdaiCreateModelBN(1, vbNullString, lStepModelName)
            ' From here on any exception or return passes through Finally, which releases pinned
            ' addresses and closes a still-open model.
            Try

            _decubifierIFC = New IfcExport.IfcExporter(_modelView, lModelIfc, _configuration.GetIfcVersion(), _configuration)

            _decubifierIFC.WriteFileHeader(lModelIfc)

            ' Matching ids are collected only when the exporter reports the model ready.
            If _decubifierIFC.IsModelReady() Then
                _decubifierIFC.CollectMatchingIds()
            End If

            _decubifierIFC.RefreshElementCount()

            'Update Reporting
            RaiseEvent ProgressSectionStarted(_modelView.InScopeTables.Count, 40)

            'Loop for each table
            For Each Table As DataModelView.TableView In _modelView.InScopeTables

                'Update Reporting
                RaiseEvent ProgressInfoChanged(Table.Name)

                ' First pass picks rows in one of three ways: every in-scope row of a non-excluded
                ' table; classified rows of a classified, not-excluded table; or, for tables
                ' holding the entity identity column, classified rows whose identity cell is
                ' Occupied. Tables matching none add no rows.
                If _decubifierIFC.IsNotExcludedTable(Table.ModelTable) Then

                    For Each Row As DataModelView.RowView In Table.InScopeRows

                        _decubifierIFC.ProcessRowEntry(lModelIfc, Row)

                    Next

                Else

                    If _decubifierIFC.IsTableClassified(Table.ModelTable) AndAlso Not _decubifierIFC.IsTableExcluded(Table.ModelTable) Then

                        For Each Row As DataModelView.RowView In Table.InScopeRows

                            If _decubifierIFC.IsClassified(Row, False) Then
                                _decubifierIFC.ProcessRowEntry(lModelIfc, Row)
                            End If

                        Next

                    Else

                        If Table.ModelTable.Columns.Contains(_EntityIdentification.Key) Then

                            For Each Row As DataModelView.RowView In Table.InScopeRows

                                If _decubifierIFC.IsClassified(Row, False) Then

                                    If Row.ModelRow.Cells(_EntityIdentification.Key).Status = DataModel.CellStatus.Occupied Then

                                        _decubifierIFC.ProcessRowEntry(lModelIfc, Row)

                                    End If

                                End If

                            Next
                        End If

                    End If

                End If

                ' Counted for every table whatever branch ran, so the step count reaches
                ' InScopeTables.Count, the total given to the section.
                recordsCreation += 1

                'Update Reporting
                RaiseEvent TaskStepsCompleted(recordsCreation)

            Next

            ' Runs only after all row entries exist: instances are completed first, then groups
            ' exported, then relations completed.
            _decubifierIFC.CompleteInstances()

            _decubifierIFC.ExportGroups()

            _decubifierIFC.CompleteRelations()

            'Update Reporting
            RaiseEvent ProgressSectionCompleted()

            'Update Reporting
            RaiseEvent ProgressSectionStarted(_modelView.InScopeTables.Count, 30)

            ' A single call covers the whole section, so one TaskStepsCompleted with the full
            ' table count marks it done.
            _decubifierIFC.ExportAllRows()

            'Update Reporting
            RaiseEvent TaskStepsCompleted(recordsCreation)

            'Update Reporting
            RaiseEvent ProgressSectionCompleted()

            'Update Reporting
            RaiseEvent ProgressSectionStarted(_modelView.InScopeTables.Count, 30)

            ' Reset so the third section counts tables from zero again.
            recordsCreation = 0

            If _decubifierIFC.IsModelReady() Then
                _decubifierIFC.ExportModel()
            End If

            _decubifierIFC.ExportTableRows2()

            For Each Table As DataModelView.TableView In _modelView.InScopeTables

                'Update Reporting
                RaiseEvent ProgressInfoChanged(Table.Name)

                ' Tables with no in-scope rows are skipped but still counted below.
                If Table.InScopeRows.Count > 0 Then

                    ' Classified-and-not-excluded is tested before IsNotExcludedTable here, the
                    ' reverse of the first pass; both branches run the same steps. Compact output
                    ' adds a grouped-table export before the table view export.
                    If _decubifierIFC.IsTableClassified(Table.ModelTable) AndAlso Not _decubifierIFC.IsTableExcluded(Table.ModelTable) Then

                        'Allocate Tables in Case Only Necessary for Entity Tables and Subclasses
                        _decubifierIFC.GroupTableCells(Table)

                        If _decubifierIFC.GetIsCompactOutput() Then
                            _decubifierIFC.ExportGroupedTable(Table)
                        End If

                        _decubifierIFC.ExportTableView(Table)

                    Else

                        If _decubifierIFC.IsNotExcludedTable(Table.ModelTable) Then

                            'Allocate Tables in Case Only Necessary for Entity Tables and Subclasses
                            _decubifierIFC.GroupTableCells(Table)

                            If _decubifierIFC.GetIsCompactOutput() Then
                                _decubifierIFC.ExportGroupedTable(Table)
                            End If

                            _decubifierIFC.ExportTableView(Table)

                        End If

                    End If

                End If

                recordsCreation += 1

                'Update Reporting
                RaiseEvent TaskStepsCompleted(recordsCreation)

            Next

            ' Runs once after all tables are exported; styles follow only when auto-naming is on.
            _decubifierIFC.GroupRowsByLayer()

            If _decubifierIFC.GetIsAutoNamed() Then
                _decubifierIFC.ExportStyles()
            End If

            ' Remaining table and placed rows are exported only when the exporter reports the
            ' export incomplete.
            If Not _decubifierIFC.IsExportComplete() Then
                _decubifierIFC.ExportTableRows()
                _decubifierIFC.ExportPlacedRows()
            End If

            ' Finalization has to precede the save so the saved model includes it.
            _decubifierIFC.FinalizeModel()

            'Save IFC Model
            If _idVersion = IfcFileType.IfcXml OrElse _idVersion = IfcFileType.IfcZip Then

                ' For .ifcxml and .ifczip the engine saves to a temporary file, which is then
                ' zipped into FileName.
                Dim NameFileInfo As System.IO.FileInfo = New System.IO.FileInfo(FileName)
                ' The zip entry name is the file name minus its last three characters, so
                ' "Model.ifcxml" and "Model.ifczip" both give "Model.ifc".
                Dim IfcModelName As String = NameFileInfo.Name.Substring(0, NameFileInfo.Name.Length - 3)
                ' E.g. "Model.ifcxml" gives entry name "Model.ifc" and temp path "<temp
                ' folder>\Model.ifc_ifc._ifcxml".
                Dim TempFile As String = String.Format("{0}\{1}_ifc._ifcxml", Cube.GetTempFolder(True), IfcModelName)

                IfcEngine.sdaiSaveModelBN(lModelIfc, TempFile)

                ' The .ifcxml and .ifczip output is a zip archive written at FileName, holding the engine's
                ' XML saved to the temporary file above.
                Using ZipStorer As ZipStorer = ZipStorer.Create(FileName, "SimpleXMlBimZip")

                    ' The single archive entry takes the name IfcModelName and is
                    ' Deflate-compressed.
                    ZipStorer.AddFile(ZipStorer.Compression.Deflate, TempFile, IfcModelName, String.Empty)

                End Using

                ' A failed delete is ignored so the already-written output still counts as
                ' success; the temp file may remain.
                Try
                    IO.File.Delete(TempFile)
                Catch ex As Exception

                End Try

            Else
                ' When the target name is judged Unicode, the engine saves to a cube temp file
                ' that is then copied over FileName, overwriting any existing file.
                If Application.GetStringEncoding(FileName) = StringEncoding.Unicode Then
                    Dim TempFile As String = Cube.GetTempFile("IFC")

                    IfcEngine.sdaiSaveModelBN(lModelIfc, TempFile)

                    IO.File.Copy(TempFile, FileName, True)

                    Try
                        System.IO.File.Delete(TempFile)
                    Catch ex As Exception

                    End Try
                Else
                    'Write File
                    IfcEngine.sdaiSaveModelBN(lModelIfc, FileName)
                End If

            End If

            ' Cleanup on the success path; the handle is zeroed afterwards so the Finally block
            ' does not close the model twice.
            _decubifierIFC.ReleasePinnedAddresses()

            IfcEngine.cleanMemory(lModelIfc, 4)

            IfcEngine.sdaiCloseModel(lModelIfc)
            lModelIfc = 0

            Return New OperationResultInfo(OperationResult.Success)
            Finally
                ' Runs on every exit; after a successful save the handle is already 0, so only the
                ' pinned-address release repeats.
                If _decubifierIFC IsNot Nothing Then _decubifierIFC.ReleasePinnedAddresses()
                If lModelIfc <> 0 Then
                    IfcEngine.cleanMemory(lModelIfc, 4)
                    IfcEngine.sdaiCloseModel(lModelIfc)
                End If
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Delegates to the configuration object, which holds the settings Load read from the
        ''' model.
        ''' </summary>
        Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                Return _configuration.GetConfiguration()
            End Get
        End Property

#Region "Progress Reporting"

        Public Event ProgressInfoChanged(newInfo As String) Implements Progress.IWithProgressReporting.ProgressInfoChanged

        Public Event ProgressSectionCompleted() Implements Progress.IWithProgressReporting.ProgressSectionCompleted

        ''' <summary>
        ''' A new collection is built on each read; its three entries correspond in order to the
        ''' three sections Decubify starts, the last one unnamed.
        ''' </summary>
        Public ReadOnly Property ProgressSections As Progress.ProgressStepCollection Implements Progress.IWithProgressReporting.ProgressSections
            Get
                Dim progressSteps As New Progress.ProgressStepCollection
                progressSteps.Add(New Progress.ProgressStep("Results Allocation"))
                progressSteps.Add(New Progress.ProgressStep("Records Creation"))
                progressSteps.Add(New Progress.ProgressStep(""))
                Return progressSteps
            End Get
        End Property

        ''' <summary>
        ''' Decubify passes the in-scope table count with complexities 40, 30 and 30 for its three
        ''' sections.
        ''' </summary>
        Public Event ProgressSectionStarted(recordCount As Integer, progressComplexity As Integer) Implements Progress.IWithProgressReporting.ProgressSectionStarted

        Public Event TaskStepsCompleted(CurrentTaskStep As Integer) Implements Progress.IWithProgressReporting.TaskStepsCompleted

#End Region

    End Class

End Namespace
