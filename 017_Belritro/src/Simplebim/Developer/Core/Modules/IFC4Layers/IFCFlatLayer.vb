' Adds derived tables and classifications to a loaded IFC data model through the layer-module
' entry point Process. It runs a fixed chain of build steps, then a set of templates that
' configuration flags switch on. Process first caches the model, its IFC version and several
' classifications and identities in fields. It stops at once when the type object table is absent.
' Otherwise it suspends model events if the caller had not, forces unsafe row references on, and
' runs each step in its own Try block; every exit after that point goes through RecoverAndCancel,
' which restores both settings.
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    Partial Public NotInheritable Class IFCFlatLayer
        Implements Layers.ILayerModule, IWithProgressReporting, IWithModuleConfiguration

        ''' <summary>
        ''' Model being processed, set at the start of Process and read by the build steps.
        ''' RecoverAndCancel also uses this field, not its own parameter, to restore the
        ''' row-reference setting.
        ''' </summary>
        Private mModel As DataModel.Model
        Private _unitsInfo As Dictionary(Of UnitType, UnitDefinitionBase)

        ''' <summary>
        ''' Filled by GetImportantCubeObjects on each Process call, so these hold the current
        ''' model's classifications only after that call.
        ''' </summary>
        Private mStoreyDecompositionClassification As ClassificationBase
        Private mLayerAssignmentClassification As ClassificationBase

        Private mConfig As ModuleConfiguration

        ''' <summary>
        ''' Switches for the optional steps in Process. Each is tested after ReadConfiguration has
        ''' run, and the matching step is skipped when it is False.
        ''' </summary>
        Private _doBuildingStoreyName As Boolean
        Private _doAssociations As Boolean
        Private _doSpatialElements As Boolean
        Private _doStandaloneFills As Boolean
        Private _doElementsWithParts As Boolean
        Private _doGeometryTypes As Boolean
        Private _doLayerAssignment As Boolean
        Private _assignCoordinatesToGridAxes As Boolean

        ''' <summary>
        ''' Identities resolved by GetImportantCubeObjects for the current model; like the
        ''' classifications above, they are replaced on every Process call.
        ''' </summary>
        Private _ifcproductIdentity As IdentityBase
        Private _ifcelementIdentity As IdentityBase
        Private _ifcbasesurfaceIdentity As IdentityBase

        Private _buildingStorey_storeyName_ClassificationKey As ClassificationKey

        Private guidNameTable_ As Table

        Private _layerAssignmentClassificationKey As ClassificationKey

        ''' <summary>
        ''' IFC schema version detected from the model. Process uses it to choose between the IFC2X3
        ''' and IFC4 variants of the spatial structure element code step.
        ''' </summary>
        Private _ifcVersion As IfcVersion

        ''' <summary>
        ''' Process raises only ProgressInfoChanged; the other three events are declared to satisfy
        ''' IWithProgressReporting.
        ''' </summary>
        Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler Implements IWithProgressReporting.ProgressInfoChanged
        Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted
        Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted
        Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

        '''<summary>Informs about module-guid.</summary>
        Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
            Get
                ' A new Guid is built on every read, but from the same literal, so value
                ' comparisons between reads always match.
                Return New Guid("4C70D147-B719-4246-8A49-E9EF2D4283D8")
            End Get
        End Property

        '''<summary>Informs whether this module is enabled.</summary>
        Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
            Get
                ' Always True, so this property never reports the module as disabled.
                Return True
            End Get
        End Property

        '''<summary>Informs module-name.</summary>
        Public ReadOnly Property Name As String Implements ILayerModule.Name
            Get
                Return My.Resources.IFCFlatLayerName
            End Get
        End Property

        '''<summary>Informs about module-description.</summary>
        Public ReadOnly Property Description As String Implements ILayerModule.Description
            Get
                Return My.Resources.IFCFlatLayerDescription
            End Get
        End Property

        '''<summary>Informs the module-image to be displayed in UI.</summary>
        '''<remarks>The function might return Nothing.</remarks>
        Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Looks up the storey decomposition and layer assignment classifications and the product,
        ''' element and base surface identities by name in the given model, and stores them in
        ''' fields. The element identity is looked up by a literal name, while the others use
        ''' resource names. The base surface identity is read straight from the cube's Identities
        ''' collection instead of through EntityIdentities.
        ''' </summary>
        Private Sub GetImportantCubeObjects(ByVal o As DataModel.Model)
            mStoreyDecompositionClassification = Libraries.DC.Classifications.GetClassification(My.Resources.StoreyDecompositionClassificationName, o)
            mLayerAssignmentClassification = Libraries.DC.Classifications.GetClassification(My.Resources.LayerAssignmentClassificationName, o)
            _ifcproductIdentity = EntityIdentities.GetIdentity(My.Resources.IfcProductIdentifierName, o.Cube)
            _ifcelementIdentity = EntityIdentities.GetIdentity("IfcElement", o.Cube)
            _ifcbasesurfaceIdentity = o.Cube.Identities(My.Resources.IfcBaseSurfaceIdentifierName)
        End Sub

        ''' <summary>
        ''' Runs the whole layer build on one model. Order matters here: version and cube objects
        ''' are resolved before any step, configuration is read before any flag is tested, and the
        ''' fixed steps run before the optional templates. If a step throws, the error is reported,
        ''' the saved settings are restored and all remaining steps are skipped. Work already
        ''' written by earlier steps is not undone here.
        ''' </summary>
        Public Sub Process(model As DataModel.Model) Implements Layers.ILayerModule.Process
            Dim useUnsafeRowReferences_ As Boolean

            Dim nonSpatialClassification As ClassificationBase

            Dim eventsWereSuspended_ As Boolean

            Dim buildingStoreyNameTemplate_ As BuildingStoreyNameTemplate

            Dim spatialElementsTemplate_ As SpatialElementsTemplate

            Dim associationsTemplate_ As AssociationsTemplate

            Dim assignCoordinatesToGridAxes As IFCGridAssignAxisGeometry

            Dim standaloneFillsTemplate_ As StandaloneFillsTemplate

            Dim elementsWithPartsTemplate As ElementsWithPartsTemplate

            Dim geometryTypesTemplate_ As GeometryTypesTemplate

            ' Resolved before the type-object check and passed only to the non-spatial elements
            ' step.
            nonSpatialClassification = Libraries.DC.Classifications.GetClassificationIdentity(My.Resources.NonSpatialClassificationName, model)
            mModel = model
            _ifcVersion = Libraries.IFC4.Identities.GetIfcVersion(mModel)
            GetImportantCubeObjects(mModel)
            ' Without the type object table nothing is done. This return comes before events are
            ' suspended or row references are changed, so nothing needs restoring.
            If Not mModel.Tables.Contains(My.Resources.IFCTable_TypeObject) Then Return

            ' The first progress message is raised before the configuration is read. Each later
            ' message is built by formatting StepPattern with the module title and the step name.
            RaiseEvent ProgressInfoChanged(My.Resources.ProgressTitle)
            ReadConfiguration()

            ' Suspension belongs to whoever started it. When the caller had already suspended
            ' events, eventsWereSuspended_ is True and RecoverAndCancel leaves them suspended.
            ' Otherwise Process suspends them here and RecoverAndCancel resumes them; for example,
            ' a model with events active on entry ends with events active again on exit.
            If model.IsSuspendedEvents Then
                eventsWereSuspended_ = True
            Else
                eventsWereSuspended_ = False
                model.SuspendEvents(False)
            End If
            ' The caller's setting is saved before True is forced, so it can be handed to
            ' RecoverAndCancel on every exit path.
            useUnsafeRowReferences_ = mModel.UseUnsafeRowReferences
            mModel.UseUnsafeRowReferences = True

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_TypeObjectTable))
            ' Every step below follows this pattern: report the exception through the application,
            ' restore both saved settings and return. A failure in any step therefore stops all
            ' later steps.
            Try
                buildTypeObjectTable(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_Attributes))
            Try
                buildAttributes(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_GridAxisDefinitions))
            Try
                buildGridAxisDefinitions(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            ' This coordinate step depends on its flag, unlike the IFCGridAssignAxisGeometry
            ' template applied near the end, which runs whatever the flags say.
            If _assignCoordinatesToGridAxes Then
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_AxisCoordinates))
                Try
                    assignCoordinatesToGridAxes_(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_GroupsAndGrids))
            ' Both grid calls share one Try, so a failure while building groups and grids also
            ' skips the grid inventory and the axis assignment to the element table.
            Try
                buildGroupsandGrids(mModel)
                buildGridinventoryandAssignGridAxes2ElementTable()
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_NonSpatialElements))
            ' The two calls share one Try; the non-spatial classification identity resolved at the
            ' start of Process is used by the first.
            Try
                buildNonSpatialElements2(nonSpatialClassification, mModel)
                buildStorey_NonSpatialComponent(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_SpatialStructureElementCode))
            Try
                ' Only IFC2X3 and IFC4 have a variant. For any other version neither method runs,
                ' and processing continues without an error.
                If _ifcVersion = IfcVersion.IFC2X3 Then
                    addSpatialStructureElementCode(mModel)
                ElseIf _ifcVersion = IfcVersion.IFC4 Then
                    addSpatialStructureElementCode2(mModel)
                End If
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_SpatialDecomposition))
            Try
                buildSpatialDecomposition2_(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            ' The optional templates run in this fixed order, each created fresh and named in its
            ' progress message by its own Name property. Because each flag is tested on its own,
            ' enabling several templates runs them all in sequence.
            If _doBuildingStoreyName Then
                buildingStoreyNameTemplate_ = New BuildingStoreyNameTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, buildingStoreyNameTemplate_.Name))
                Try
                    buildingStoreyNameTemplate_.Apply(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            If _doSpatialElements Then
                spatialElementsTemplate_ = New SpatialElementsTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, spatialElementsTemplate_.Name))
                Try
                    spatialElementsTemplate_.ApplyToModel(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            If _doAssociations Then
                associationsTemplate_ = New AssociationsTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, associationsTemplate_.Name))
                Try
                    associationsTemplate_.CreateAll(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            If _doStandaloneFills Then
                standaloneFillsTemplate_ = New StandaloneFillsTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, standaloneFillsTemplate_.Name))
                Try
                    standaloneFillsTemplate_.Apply(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            If _doElementsWithParts Then
                elementsWithPartsTemplate = New ElementsWithPartsTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, elementsWithPartsTemplate.Name))
                Try
                    elementsWithPartsTemplate.ElementsWithPartsTemplate_Apply(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            If _doGeometryTypes Then
                geometryTypesTemplate_ = New GeometryTypesTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, geometryTypesTemplate_.Name))
                Try
                    geometryTypesTemplate_.Apply(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            ' The template instance is local to this block because it is used nowhere else in
            ' Process.
            If _doLayerAssignment Then
                Dim layerAssignmentAndRenderingColors = New LayerAssignmentAndRenderingColorsTemplate()
                RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, layerAssignmentAndRenderingColors.Name))
                Try
                    layerAssignmentAndRenderingColors.Apply(mModel)
                Catch ex As Exception
                    Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                    RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                    Return
                End Try
            End If

            ' Created and applied on every run that reaches this point, independent of
            ' _assignCoordinatesToGridAxes and the other flags.
            assignCoordinatesToGridAxes = New IFCGridAssignAxisGeometry()

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, assignCoordinatesToGridAxes.Name))
            Try
                assignCoordinatesToGridAxes.Apply(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try

            RaiseEvent ProgressInfoChanged(String.Format(uCtrlIFCFlatLayerSettings.StepPattern, My.Resources.ProgressTitle, My.Resources.Step_CopyJointGeometry))
            Try
                copyJointGeometry_()
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try
            ' No separate progress message is raised for this step, so it runs while the joint
            ' geometry message is still the current one.
            Try
                relatingType2StandardCase_(mModel)
            Catch ex As Exception
                Application.ReportError(My.Resources.ErrorText_ModuleException, ex)
                RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
                Return
            End Try
            'Restores the event processing state and the unsafe row references setting stored at the start.
            RecoverAndCancel(model, eventsWereSuspended_, useUnsafeRowReferences_)
        End Sub

        ''' <summary>
        ''' Restores the state saved by Process: u is written back to UseUnsafeRowReferences on
        ''' mModel, and events are resumed on o only when s is False, that is, when Process itself
        ''' suspended them. Process calls this on every failure and on normal completion, passing
        ''' the same model that mModel holds.
        ''' </summary>
        Private Sub RecoverAndCancel(ByVal o As DataModel.Model, ByVal s As Boolean, ByVal u As Boolean)
            mModel.UseUnsafeRowReferences = u
            If Not s Then
                o.ResumeEvents()
            End If
        End Sub

    End Class

End Namespace
