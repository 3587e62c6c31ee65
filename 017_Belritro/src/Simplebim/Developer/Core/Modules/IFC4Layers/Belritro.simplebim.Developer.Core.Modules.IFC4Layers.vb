' Rebuilds the model's tables into a layered structure, but only when the model contains the table
' named by BeamTemplate.Name. Process first resolves the classification identities, then reads the
' configuration flags, and then runs fixed steps in order: emptying and recreating tables, copying
' element data, building group and type relations, computing quantities, and doing
' version-specific work. The flags decide which extra templates run. The last step writes each
' layer group's name into its rows. The model, identities and flags are stored in fields at the
' start of Process, and every later step reads them from there.
Imports Belritro.simplebim.Developer.Core.Progress
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.Modules
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Units
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4


Namespace simplebim.Developer.Core.Modules.IFC4Layers

  Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule
    Implements IWithProgressReporting
    Implements IWithModuleConfiguration


    'Units
    Private _units As Dictionary(Of UnitType, UnitDefinitionBase)

    'Classifications
    Private _requiredAreaIdentity As SemanticClassification
    Private _requiredVolumeIdentity As SemanticClassification
    Private _zoneIdentity As NamedClassification
    Private _zoneIdentityIfc4 As SemanticIdentity

    'Module configuration settings
    Private _moduleConfiguration As ModuleConfiguration
    ''' <summary>
    ''' These flags are set by InitializeProcessConfiguration on each Process run, and Process reads
    ''' them to decide which optional steps and templates run.
    ''' </summary>
    Private _includeBuildingStoreys As Boolean
    Private _includeFillings As Boolean
    Private _includeZones As Boolean
    Private _includeSpaces As Boolean
    Private _includeSpatialDecomposition As Boolean
    Private _includeStandaloneFills As Boolean
    Private _includeWallAssemblies As Boolean
    Private _AddCoordinatePoints As Boolean
    Private _includeLayerAssignmentsColors As Boolean
    Private _includeLayerAssignments As Boolean

    'Classification identities 
    Private _globalIdBase64Identity As IdentityBase
    Private _descriptionIdentity As IdentityBase
    Private _guidIdentity As IdentityBase
    Private _globalIdTextIdentity As IdentityBase
    Private _categoryIdentity As IdentityBase
    Private _formatMethIdentity As IdentityBase
    Private _quantitySurfaceIdentity As IdentityBase
    Private _qunatityVolumeIdentity As IdentityBase

    'Classifications definitions
    Private _layerClassifKey As ClassificationKey
    Private _layerTable As Table
    Private _buildingElementTableClassifKey As ClassificationKey

    Private Const BagElementName As String = "USERDEFINED"
    Private Const NotDefinedTypeName As String = "NOTDEFINED"

    'Events

    Public ReadOnly Property Guid As Guid Implements ILayerModule.Guid
      Get
        ' Built from a fixed literal, so every call returns the same identifier for this module.
        Return New Guid("350A04FC-6485-451A-9176-25063A713038")
      End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property Name As String Implements ILayerModule.Name
      Get
        Return "IFC 4 Layer"
      End Get
    End Property

    Public ReadOnly Property Description As String Implements ILayerModule.Description
      Get
        Return "IFC 4 layer processing module"
      End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Looks up each identity by its string key in the model's cube and stores it in a field for
    ''' later steps to read. It must run before any step that uses these fields, so Process calls it
    ''' right after storing the model.
    ''' </summary>
    Private Sub InitializeIdentities(ByVal model As Model)
      _requiredAreaIdentity = Classifications.GetClassificationIdentity("IfcSpace.NetFloorArea", model)
      _requiredVolumeIdentity = Classifications.GetClassificationIdentity("IfcSpace.GrossVolume", model)
      _zoneIdentity = Classifications.GetExpressInverseClassification(model.Cube)
      ' CType raises an InvalidCastException if the stored item cannot be converted to
      ' SemanticIdentity.
      _zoneIdentityIfc4 = CType(model.Cube.Identities.Item("IfcObject.ContainedInStructure"), SemanticIdentity)
      With model.Cube
        _globalIdBase64Identity = .Identities("IFC.GlobaIdBase64")
        ' The description identity is resolved by scope rather than by direct key lookup like the
        ' others.
        _descriptionIdentity = CType(.Identities.GetIdentityOfScope("IFC.Description"), IdentityBase)
        _nameIdentity = model.Cube.Identities.Item("Name")
        _guidIdentity = model.Cube.Identities.Item("IFC.Guid")
        _globalIdTextIdentity = model.Cube.Identities.Item("IFC.GlobaId")
        _categoryIdentity = model.Cube.Identities.Item("Category")
        _formatMethIdentity = model.Cube.Identities.Item("FormatMeth")
        _quantitySurfaceIdentity = model.Cube.Identities.Item("QuantitySurface")
        _qunatityVolumeIdentity = model.Cube.Identities.Item("QuantityVolume")
      End With
    End Sub

    Public Sub Process(ByVal model As Model) Implements ILayerModule.Process
      ' Resolved from the parameter before the model is stored in the field, then handed to
      ' CreateClassificationGroups further down.
      Dim classification As ClassificationBase = Classifications.GetClassificationIdentity("IfcBuildingElement", model)
      _model = model
      _ifcVersion = Identities.GetIfcVersion(_model)
      InitializeIdentities(_model)
      ' If the table is absent, Process only resolves the identities and returns without touching
      ' any table.
      If _model.Tables.Contains(BeamTemplate.Name) Then
        RaiseEvent ProgressInfoChanged("Bounding box center calculation presetting ...")
        ' Must run before any flag is tested below, because the flags keep whatever values the
        ' previous run left until this call resets them.
        InitializeProcessConfiguration()
        ' The caller's setting is saved here, forced to True for all the steps below, and put back
        ' after FinalizeTables.
        Dim useUnsafeRowReferences = _model.UseUnsafeRowReferences
        _model.UseUnsafeRowReferences = True
        RaiseEvent ProgressInfoChanged("Cleaning tables ...")
        ' Existing tables are cleared first so that CreateConfiguredModel starts from an empty
        ' structure.
        EmptyExistingModel(_model)

        RaiseEvent ProgressInfoChanged("Creating tables ...")
        CreateConfiguredModel(_model)

        RaiseEvent ProgressInfoChanged("Copying elements data to structure ...")
        CopyElementsDataToDefinieElementsTable(_model)

        ' This step runs only when configured; it is off by default.
        If _includeLayerAssignments Then
          RaiseEvent ProgressInfoChanged("Assigning layers ...")
          CreateLayerAssignments(_model)
        End If

        RaiseEvent ProgressInfoChanged("Creating elements and group relations ...")
        CreateGroupRelations(_model)

        ' Quantities are calculated after the group relations exist and before the classification
        ' groups are built, and no progress message is raised for this step.
        CalculateQuantities()

        RaiseEvent ProgressInfoChanged("Creating building element groups ...")
        CreateClassificationGroups(classification, _model)
        CreateBuildingElementsTable(_model)

        RaiseEvent ProgressInfoChanged("Processing version specific data ...")
        ' Only Ifc4 and Ifc4x3 get extra processing; any other version skips this step.
        If _ifcVersion = IfcVersion.Ifc4 Then
          ProcessIfc4Entities(_model)
        ElseIf _ifcVersion = IfcVersion.Ifc4x3 Then
          ProcessIfc4x3Entities(_model)
        End If

        RaiseEvent ProgressInfoChanged("Creating type relations ...")
        CreateTypeRelations(_model)

        'Additional templates:
        If _includeBuildingStoreys Then
          ' Each template is created fresh and prepares its tables directly in the model; each one
          ' depends only on its own flag.
          RaiseEvent ProgressInfoChanged("Creating buildingstorey name template ...")
          Dim buildingStoreyName = New BuildingStoreyNameTemplate
          buildingStoreyName.PrepareTemplate(_model)
        End If

        If _includeSpatialDecomposition Then
          RaiseEvent ProgressInfoChanged("Creating spatial element tables ...")
          Dim spatialElements = New SpatialElementsTemplate
          spatialElements.PrepareTemplate(_model)
        End If

        'Entities use templates
        If _includeFillings Then
          RaiseEvent ProgressInfoChanged("Creating group description tables ...")
          Dim association = New AssociationsTemplate
          association.PrepareTemplate(_model)
        End If

        If _includeStandaloneFills Then
          RaiseEvent ProgressInfoChanged("Creating standalone fill tables ...")
          Dim standaloneFills = New StandaloneFillsTemplate
          standaloneFills.PrepareTemplate(_model)
        End If

        If _includeWallAssemblies Then
          RaiseEvent ProgressInfoChanged("Creating wall assembly tables ...")
          Dim wallAssemblies = New WallAssembliesTemplate
          wallAssemblies.PrepareTemplate(_model)
        End If

        If _AddCoordinatePoints Then
          RaiseEvent ProgressInfoChanged("Creating coordinate point data ...")
          Dim geometryTypes = New GeometryTypesTemplate
          geometryTypes.PrepareTemplate(_model)
        End If

        If _includeLayerAssignmentsColors Then
          RaiseEvent ProgressInfoChanged("Creating layer assigmnents ...")
          Dim layerTable = New LayerAssignmentAndRenderingColorsTemplate
          layerTable.PrepareTemplate(_model)
        End If

        ' The variable is always True, so the coordinate points template runs on every pass,
        ' independently of _AddCoordinatePoints.
        Dim completeCoordinateTable As Boolean = True
        If completeCoordinateTable Then
          Dim coordinatePoints = New CoordinatePointsTemplate
          coordinatePoints.PrepareTemplate(_model)
        End If

        ' Distribution runs after all templates have created their tables, and FinalizeTables runs
        ' last.
        RaiseEvent ProgressInfoChanged("Distributing elements to layers ...")
        DistributeBuildingElementsToLayers()
        FinalizeTables(_model)

        _model.UseUnsafeRowReferences = useUnsafeRowReferences
      End If
    End Sub

    ''' <summary>
    ''' With a missing or empty configuration, building storeys, fillings, spaces, spatial
    ''' decomposition and layer colours are switched on and the rest are off. Otherwise each flag is
    ''' True only if its resource key is present. For example, a configuration that holds only the
    ''' zones key turns zones on and every default off, spaces included.
    ''' </summary>
    Private Sub InitializeProcessConfiguration()
      If _moduleConfiguration Is Nothing OrElse _moduleConfiguration.Count = 0 Then
        _includeBuildingStoreys = True
        _includeFillings = True
        _includeZones = False
        _includeSpaces = True
        _includeSpatialDecomposition = True
        _includeStandaloneFills = False
        _includeWallAssemblies = False
        _AddCoordinatePoints = False
        _includeLayerAssignmentsColors = True
        _includeLayerAssignments = False
      Else
        _includeBuildingStoreys = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeBuildingsStoreys)
        _includeFillings = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeBuildingsFillings)
        _includeZones = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeZones)
        _includeSpaces = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeSpaces)
        _includeSpatialDecomposition = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeSpatialDecomposition)
        _includeStandaloneFills = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeStandaloneFills)
        _includeWallAssemblies = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeWallAssemblies)
        _AddCoordinatePoints = _moduleConfiguration.Contains(My.Resources.ConfigurationAddCoordinatePoints)
        _includeLayerAssignmentsColors = _moduleConfiguration.Contains(My.Resources.ConfigurationIncludeLayerAssignmentsColors)
        _includeLayerAssignments = _moduleConfiguration.Contains(My.Resources.IncludeLayerAssignments)

      End If


    End Sub

    ''' <summary>
    ''' Returns Nothing, so no step breakdown is offered; progress reaches listeners only as the
    ''' ProgressInfoChanged text messages raised in Process.
    ''' </summary>
    Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
      Get
        Return Nothing
      End Get

    End Property


    ''' <summary>
    ''' For every group classified under the layer classification, writes the group's name into the
    ''' inverse layer column of each of the group's local rows. A row that already holds a string
    ''' there is left as it is, so if a row sits in groups "A" and then "B", it keeps "A". Rows
    ''' whose table has no such column are skipped.
    ''' </summary>
    Private Sub DistributeBuildingElementsToLayers()
      For Each group As RowGroupBase In _model.Groups.GetGroupsByClassification(_model.Cube.Classifications(My.Resources.LayerClasification), True)
        Dim column As ColumnBase = Nothing
        For Each row As Row In group.LocalRows
          Dim layerName = String.Empty
          ' Reset for each row because rows of one group can come from different tables, each with
          ' its own column.
          column = Nothing
          Dim fillExists As Boolean = False
          column = row.Table.Columns(My.Resources.InverseLayerColumnName)
          ' The string read here only serves as the existence test; a row gets a cell only when no
          ' string can be read from it.
          If column IsNot Nothing AndAlso Not row.Helper.TryGetString(column.Key, layerName) Then
            row.Cells.Add(column.Key, group.Name)
          End If
        Next
      Next
    End Sub


  End Class

End Namespace
