' Runs one processing pass over a data model. It checks for the expected entity table, turns the
' stored settings into flags, and switches the model to unsafe row references. It then resolves
' the classification and attribute identities that later steps read from instance fields. The core
' steps (units, flat unit identities, building, entities, relationships, aggregates) run in a
' fixed order, followed by whichever templates the flags enable. Because the steps share state
' only through fields, Initialize_ and the identity lookups must finish before any step runs.
Imports System.ComponentModel
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.DataCube.Layers

''' <summary>
''' Contains processing logic of the IFC2x3 Flat Layer.
''' </summary>
''' <remarks>
''' * Object creation
''' * Handling Nest Relationships for Aggregates
''' </remarks>
Public NotInheritable Partial Class FlatLayer
    Implements ILayerModule, Progress.IWithProgressReporting, IWithModuleConfiguration


#Region "Private Variables: Processing"

    ''' <summary>
    ''' Keyed by unit type, so each unit type maps to at most one unit definition.
    ''' </summary>
    Private configMappingUnits As Dictionary(Of Units.UnitType, Units.UnitDefinitionBase)

    ''' <summary>
    ''' Assigned on every Process call; CreateFlatUnitIdentities uses its key to pick both the
    ''' tables and the columns that get a flat attribute identity.
    ''' </summary>
    Private _ifcNameClassification As DataCube.Identification.SemanticClassification
    Private _inverseAttributeClassification As DataCube.Identification.SemanticClassification
    Private _flatClassification As DataCube.Identification.NamedClassification

    ''' <summary>
    ''' Filled through DirectCast in Process, so a cube identity of any other type stops processing
    ''' with an InvalidCastException.
    ''' </summary>
    Private _classAttributeIdentity As DataCube.Identification.SemanticIdentity

    ''' <summary>
    ''' Kept in a field so the Finally block in Process can restore the row-reference setting on the
    ''' same model it changed.
    ''' </summary>
    Private _model As DataCube.DataModel.Model

    ''' <summary>
    ''' Holds the settings of the Flat Layer module.
    ''' </summary>
    Private _config As ModuleConfiguration

#End Region

#Region "Private Variables: Configuration"

    ''' <summary>
    ''' FLAG: A BelriTro Building Storey Name Template needs to be applied.
    ''' </summary>
    Private _cfgSignularBuildingStorey As Boolean

    ''' <summary>
    ''' FLAG: Templates for IFC Associations
    ''' </summary>
    Private _cfgAssociations As Boolean

    ''' <summary>
    ''' Set by Initialize_ like the other flags; it is off when no configuration entries exist.
    ''' </summary>
    Private _cfgGeometryRules As Boolean

    Private _cfgReferenceGeometry As Boolean

    ''' <summary>
    ''' FLAG: BelriTro Spatial Elements Template
    ''' </summary>
    Private _cfgSpatialElements As Boolean

    ''' <summary>
    ''' Enables StandaloneFillsTemplate; it is off when no configuration entries exist.
    ''' </summary>
    Private _cfgSeparateIFC2X2_3_Fills As Boolean
    ''' <summary>
    ''' Enables WallAssembliesTemplate; it is off when no configuration entries exist.
    ''' </summary>
    Private _cfgSeparateComplexTypes As Boolean

    ''' <summary>
    ''' Enables GeometryTypesTemplate; it is off when no configuration entries exist.
    ''' </summary>
    Private _cfgGeometryTypes As Boolean

    ''' <summary>
    ''' Enables LayerAssignmentAndRenderingColorsTemplate; it is on when no configuration entries
    ''' exist.
    ''' </summary>
    Private _cfgAdditionalProperties As Boolean


#End Region

#Region "Attribute Identities"


    ''' <summary>
    ''' Each of these is looked up again at the start of every Process call, overwriting values left
    ''' from an earlier model.
    ''' </summary>
    Private _attributeIdentityObjectPlacement As DataCube.Identification.IdentityBase
    Private _attributeIdentityLocalPlacement As DataCube.Identification.IdentityBase
    Private _attributeIdentityAxis2Placement3D As DataCube.Identification.IdentityBase
    Private _attributeIdentityAxis2Placement2D As DataCube.Identification.IdentityBase
    Private _attributeIdentityGlobalId As DataCube.Identification.IdentityBase
    Private _attributeIdentityObjectType As DataCube.Identification.IdentityBase
    Private _attributeIdentityIsDeclaredBy As DataCube.Identification.IdentityBase
    Private _attributeIdentityDeclares As DataCube.Identification.IdentityBase

#End Region

#Region "Handling of Classification Only Units"

    Private _flatUnitClassificationKey As DataCube.Identification.ClassificationKey
    Private _flatUnitTable As DataCube.DataModel.Table

    Private _unitClassificationKey As DataCube.Identification.ClassificationKey

#End Region


    ''' <summary>
    ''' Event 'ProgressInfoChanged' handler.
    ''' </summary>
    Public Event ProgressInfoChanged As Progress.IWithProgressReporting.ProgressInfoChangedEventHandler _
        Implements Progress.IWithProgressReporting.ProgressInfoChanged


    ''' <summary>
    ''' Event 'ProgressSectionCompleted' handler.
    ''' </summary>
    Public Event ProgressSectionCompleted As Progress.IWithProgressReporting.ProgressSectionCompletedEventHandler _
        Implements Progress.IWithProgressReporting.ProgressSectionCompleted

    ''' <summary>
    ''' Event 'ProgressSectionStarted' handler.
    ''' </summary>
    Public Event ProgressSectionStarted As Progress.IWithProgressReporting.ProgressSectionStartedEventHandler _
        Implements Progress.IWithProgressReporting.ProgressSectionStarted


    ''' <summary>
    ''' Indicates the ammount of progress of an item completed.
    ''' </summary>
    Public Event TaskStepsCompleted As Progress.IWithProgressReporting.TaskStepsCompletedEventHandler _
        Implements Progress.IWithProgressReporting.TaskStepsCompleted


#Region "Belritro.simplebim Module Interface"


    ''' <summary>
    ''' Gets the Unique ID of the layer.
    ''' </summary>
    Public ReadOnly Property Guid As System.Guid Implements ILayerModule.Guid
        Get
            ' Built from a constant string, so every call returns an equal Guid and the layer
            ' keeps the same identity across runs.
            Dim o As New System.Guid("8DF9A63A-492E-4EC6-B42B-82361F633F17")
            Return o
        End Get
    End Property


    ''' <summary>
    ''' Always True, so this module never reports itself as disabled.
    ''' </summary>
    Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' Gets the Name of the layer.
    ''' </summary>
    Public ReadOnly Property Name As String Implements ILayerModule.Name
        Get
            Return ""
        End Get
    End Property


    ''' <summary>
    ''' Gets the description of the layer content and function.
    ''' </summary>
    Public ReadOnly Property Description As String Implements ILayerModule.Description
        Get
            Return ""
        End Get
    End Property


    ''' <summary>
    ''' Gets the Image/Icon of the layer.
    ''' </summary>
    Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
        Get
            Return My.Resources.IFC_16
        End Get
    End Property

    ''' <summary>
    ''' Processes the TLO branch of the Cube related to the Modul function.
    ''' </summary>
    ''' <param name="model">The data model to process.</param>
    Public Sub Process(ByVal model As DataCube.DataModel.Model) _
        Implements ILayerModule.Process

        ' If the model lacks this table, the method returns before Initialize_ runs and before any
        ' field or the row-reference setting changes.
        If Not model.Tables.Contains(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then Return

        RaiseEvent ProgressInfoChanged(String.Format(""))
        ' Must run first: every template decision below reads the flags this sets.
        Initialize_()

        _model = model
        Dim unsafeRowReferences As Boolean = _model.UseUnsafeRowReferences
        ' The model's previous row-reference setting is kept here and written back when this
        ' method ends, even after an exception, so the unsafe mode covers every processing step and
        ' template below.
        _model.UseUnsafeRowReferences = True
        Try

        _ifcNameClassification = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity("", model)
        _inverseAttributeClassification = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity("", model)
        _flatClassification = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetExpressInverseClassification(model)
        ' DirectCast throws if the identity under this key is not a SemanticIdentity.
        _classAttributeIdentity = DirectCast(model.Cube.Identities.Item(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities.GetEntityIdentityKey("")), DataCube.Identification.SemanticIdentity)

        _attributeIdentityObjectPlacement = model.Cube.Identities.Item("")
        _attributeIdentityLocalPlacement = model.Cube.Identities.Item("")
        _attributeIdentityAxis2Placement3D = model.Cube.Identities.Item("")
        _attributeIdentityAxis2Placement2D = model.Cube.Identities.Item("")
        _attributeIdentityGlobalId = model.Cube.Identities.Item("")
        _attributeIdentityObjectType = model.Cube.Identities.Item("")
        _attributeIdentityIsDeclaredBy = model.Cube.Identities.Item("")
        _attributeIdentityDeclares = model.Cube.Identities.Item("")

        RaiseEvent ProgressInfoChanged("")
        ' The core steps run in this order, each announced by a progress message just before it
        ' starts.
        MapUnits(model)
        RaiseEvent ProgressInfoChanged("")
        CreateFlatUnitIdentities(model)
        RaiseEvent ProgressInfoChanged("")
        Building(model)
        RaiseEvent ProgressInfoChanged("")
        ProcessEntities(model)
        ' Takes no model argument; it works on the fields the earlier steps filled.
        CompleteEntities()
        RaiseEvent ProgressInfoChanged("")
        ProcessRelationships(model)
        RaiseEvent ProgressInfoChanged("")
        ProcessAggregates(model)

        ' Templates run only after all core steps, each only when its flag is set, and in the
        ' order written; each uses a fresh template instance.
        If _cfgSignularBuildingStorey Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New BuildingStoreyNameTemplate
            t.Apply(model)
        End If

        If _cfgSpatialElements Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New SpatialElementsTemplate
            t.Apply(model)
        End If

        If _cfgAssociations Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New AssociationsTemplate
            ' This template is invoked through AssociationsObjectPattern1 rather than an Apply
            ' method.
            t.AssociationsObjectPattern1(model)
        End If

        If _cfgReferenceGeometry Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New AddReferenceGeometryForContainersTemplate
            t.Apply(model)
        End If


        ' Move Attribute Subset Entities Fill Area Style and Fill Area Style Colour to Styles Folder.
        If _cfgSeparateIFC2X2_3_Fills Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New StandaloneFillsTemplate
            t.Apply(model)
        End If

        If _cfgSeparateComplexTypes Then
            RaiseEvent ProgressInfoChanged("")
            Dim wat As New WallAssembliesTemplate
            wat.apply(model)
        End If

        If _cfgGeometryTypes Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New GeometryTypesTemplate
            t.ApplyModel(model)
        End If

        If _cfgAdditionalProperties Then
            RaiseEvent ProgressInfoChanged("")
            Dim t As New LayerAssignmentAndRenderingColorsTemplate
            t.Apply(model)
        End If

        ' Runs last and still inside the Try, so it sees the output of every enabled template
        ' while unsafe row references are on.
        RemoveUnneededParents(model)

        Finally
            _model.UseUnsafeRowReferences = unsafeRowReferences
        End Try

    End Sub


    Private Sub Initialize_()

        ' With no configuration or an empty one, a fixed default set applies. Storey naming,
        ' associations, reference geometry, spatial elements and additional properties are on;
        ' geometry rules, fills, complex types and geometry types are off.
        If _config Is Nothing OrElse _config.Count = 0 Then
            _cfgSignularBuildingStorey = True
            _cfgAssociations = True

            _cfgGeometryRules = False

            _cfgReferenceGeometry = True
            _cfgSpatialElements = True
            _cfgSeparateIFC2X2_3_Fills = False
            _cfgSeparateComplexTypes = False
            _cfgGeometryTypes = False
            _cfgAdditionalProperties = True
        Else
            ' Once any entry exists, each flag is true only if its own entry is present. A partial
            ' configuration therefore switches off every flag it does not name, including those
            ' that default to on.
            _cfgSignularBuildingStorey = _config.Contains("")
            _cfgAssociations = _config.Contains("")

            _cfgGeometryRules = _config.Contains("")
            _cfgReferenceGeometry = _config.Contains("")
            _cfgSpatialElements = _config.Contains("")

            _cfgSeparateIFC2X2_3_Fills = _config.Contains("")
            _cfgSeparateComplexTypes = _config.Contains("")

            _cfgGeometryTypes = _config.Contains("")
            _cfgAdditionalProperties = _config.Contains("")
        End If
    End Sub


#End Region


#Region "Progress Event Handler"

    ''' <summary>
    ''' Returns Nothing rather than a collection, so callers must handle a missing section list.
    ''' </summary>
    Public ReadOnly Property ProgressSections As Progress.ProgressStepCollection Implements Progress.IWithProgressReporting.ProgressSections
        Get
            Return Nothing
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Gives each value column of the classified tables a flat attribute identity, then applies
    ''' that column's unit.
    ''' </summary>
    Private Sub CreateFlatUnitIdentities(ByVal o As DataCube.DataModel.Model)

        Dim key As DataCube.Identification.ClassificationKey

        ' The key comes from the classification that Process resolved, so Process must have set
        ' _ifcNameClassification before this runs.
        key = DirectCast(_ifcNameClassification, DataCube.Identification.ClassificationBase).Key
        Dim unitClassification As DataCube.Identification.SemanticClassification = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity("", o)

        ' A table with no columns carrying the key, or without the key itself, passes through
        ' unchanged.
        For Each tbl As DataCube.DataModel.Table In o.Tables
            If tbl.Classifications.Contains(key) Then
                For Each c As DataCube.DataModel.ColumnBase In tbl.Columns

                    ' A column is skipped when it lacks the key or is a reference column, so only
                    ' non-reference columns carrying the key in tables carrying the key are
                    ' changed.
                    If Not c.Classifications.Contains(key) OrElse c.IsReferenceColumn _
                    Then Continue For

                    ' The identity is derived from the column name, so columns with the same name
                    ' in different tables get identities built from the same name.
                    c.Identities.Add(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities.GetFlatAttributeIdentity(c.Name, o))


                    ' Runs only after the identity has been added, for exactly the columns that
                    ' passed the filter above.
                    ApplyColumnUnit(c)

                Next
            End If
        Next

    End Sub


End Class
