' Assigns a named 3D appearance to each model table that carries reference geometry, choosing it
' first from the table's classifications and then from its source IFC entity. Process drives the
' work: when the model holds an IfcProduct table, it resolves the classification keys into the
' class fields and registers the named appearances in the cube, and then, in every case, walks the
' tables and sets an appearance override on each geometric one. GetCategoryColor reads the keys
' stored by SetAppearanceForCategories, so that lookup must run before the override pass for
' classification matches to count. The string constants tie the two halves together, being both
' the names registered with Appearances3D and the values handed to each override.
Imports System.Drawing
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Progress

Partial Public NotInheritable Class BasicObjectColorsLayer
    Implements ILayerModule
    Implements IWithProgressReporting

    ''' <summary>
    ''' Keys resolved from the model's cube by SetAppearanceForCategories and read by
    ''' GetCategoryColor; a field is assigned only when its classification exists, so one never
    ''' found stays at its default, and no field is reset between Process calls.
    ''' </summary>
    Private IfcClassificationReference_X_Object_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_X_Product_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_X_Type_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_X_Name_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_FORMS_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_VERT_PARTS_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_GEAR_CONN1_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_MISC_LCP_ClassificationKey As ClassificationKey
    Private IfcClassificationReference_OBSTRUCTIONS_CONNS_ClassificationKey As ClassificationKey

    ''' <summary>
    ''' Created in the constructor before InitializeColorNames is called.
    ''' </summary>
    Private ColorNames As List(Of String)
    ''' <summary>
    ''' Each constant is an appearance name registered in AddDefaultAppearance3Ds and returned by
    ''' GetCategoryColor; the numeric suffix matches the transparency used there (100 opaque, 25
    ''' Transparent25, 50 Transparent50), and this one is registered with Color.SteelBlue, not
    ''' LightSteelBlue.
    ''' </summary>
    Private Const STEEL_LIGHTSTEELBLUE As String = "STEELBLUE100"   'Platforms, railings
    Private Const STEEL_LAWNGREEN As String = "LAWNGREEN100"        'Slabs, platform (grating), architectural
    Private Const STEEL_PERU As String = "PERU100"                  'Decking
    Private Const CONCRETE_LIGHTSTEELBLUE As String = "LIGHTSTEELBLUE100"
    Private Const CONCRETE_PEACHPUFF As String = "PEACHPUFF100"
    Private Const CONCRETE_CORNSILK As String = "CORNSILK100"        'Pipe rack, planters
    Private Const CONCRETE_MOCCASIN As String = "MOCCASIN100"        'Foundations, catch basins
    Private Const MISC_LIGHTSKYBLUE_25 As String = "LIGHTSKYBLUE25"  'Parking lot (pavement)
    Private Const MISC_LIGHTSKYBLUE_100 As String = "LIGHTSKYBLUE100"
    ''' <summary>
    ''' The name stored in the cube is this string value, not the constant's identifier, so code
    ''' matching registered appearances must use the constant rather than a typed literal.
    ''' </summary>
    Private Const MISC_WHEAT As String = "WHEET100"                  'Grass ground plane
    Private Const MISC_SEAGREEN As String = "SEAGREEN100"            'Trees
    ''' <summary>
    ''' Fallback returned by GetCategoryColor when no classification and no entity case matches.
    ''' </summary>
    Private Const MISC_LIGHTGREY As String = "LIGHTGREY100"            'default color
    Private Const LIGHTPINK_50 As String = "LIGHTPINK50"

#Region "Public members"

    Public Sub New()
        'init class
        ColorNames = New List(Of String)
        InitializeColorNames()
    End Sub

    ''' <summary>
    ''' The classification lookup and appearance registration run only when the model has an
    ''' IfcProduct entity table; the override pass at the end runs regardless, using whatever keys
    ''' the fields hold at that point.
    ''' </summary>
    Public Sub Process(model As Model) Implements ILayerModule.Process
        If model.Tables.Contains(Identities.GetEntityIdentityKey(IfcProduct.ModelView.MvdEntitySet)) Then

            ' Raised before any work starts; String.Format with no arguments returns the text
            ' unchanged.
            RaiseEvent ProgressInfoChanged(String.Format("SITE GEOMETRY IS BEING CREATED"))
            '' Colors for categories
            SetAppearanceForCategories(model)

            '' Add default appearance3ds for 3D models
            AddDefaultAppearance3Ds(model)
        End If

        '' Color table rows 
        SetCategoryColorsForProductEntities(model)
    End Sub

    Public ReadOnly Property Description As String Implements ILayerModule.Description
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements ILayerModule.Enabled
        Get
            ' Always reports enabled; no state of the instance affects it.
            Return True
        End Get
    End Property

    Public ReadOnly Property Guid As System.Guid Implements ILayerModule.Guid
        Get
            ' Built from a fixed literal, so every instance and every call report the same module
            ' identity.
            Dim moduleGuid As New System.Guid("677FF5FD-83CB-491A-A0FB-473A18D35D68")
            Return moduleGuid
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements ILayerModule.Image
        Get
            Return My.Resources.IFC_16
        End Get
    End Property

    Public ReadOnly Property Name As String Implements ILayerModule.Name
        Get
            Return ""
        End Get
    End Property

#End Region

#Region "Private members"

    ''' <summary>
    ''' Visits every table in the model, skips those without reference geometry, and sets each
    ''' remaining table's appearance override to the name chosen by GetCategoryColor without
    ''' checking for an existing override.
    ''' </summary>
    Private Sub SetCategoryColorsForProductEntities(ByRef model As Model)
        For Each node In model.Tables
            '' Skip non 3d products 
            If node.HasReferenceGeometry = False Then Continue For

            '' Set category color for mesh
            node.SetAppearance3DOverride(GetCategoryColor(node))
        Next
    End Sub

    ''' <summary>
    ''' Turns each IfcClassificationReference attribute or category identifier into an
    ''' inheritance-hierarchy key and, if the cube holds that classification, stores its Key in the
    ''' matching field; the Contains check guards each Item lookup, so a classification absent from
    ''' this model leaves its field as it was.
    ''' </summary>
    Private Sub SetAppearanceForCategories(ByRef model As Model)
        Dim classShortName As String
        Dim classObjectType As String
        Dim classTypeName As String
        Dim classProductType As String

        classObjectType = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference.ModelView.Att_ObjectType)
        If model.Cube.Classifications.Contains(classObjectType) Then
            IfcClassificationReference_X_Object_ClassificationKey = model.Cube.Classifications.Item(classObjectType).Key
        End If

        classProductType = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference.ModelView.Att_ProductType)
        If model.Cube.Classifications.Contains(classProductType) Then
            IfcClassificationReference_X_Product_ClassificationKey = model.Cube.Classifications.Item(classProductType).Key
        End If

        classTypeName = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference.ModelView.Att_TypeName)
        If model.Cube.Classifications.Contains(classTypeName) Then
            IfcClassificationReference_X_Type_ClassificationKey = model.Cube.Classifications.Item(classTypeName).Key
        End If

        classShortName = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference.ModelView.Att_ShortName)
        If model.Cube.Classifications.Contains(classShortName) Then
            IfcClassificationReference_X_Name_ClassificationKey = model.Cube.Classifications.Item(classShortName).Key
        End If

        ''===================================
        '' Define classifications for category (based on layers)
        ''===================================
        Dim forms As String
        Dim vertrec As String
        Dim geargcirc As String
        Dim miscLCP As String
        Dim obstrconn As String

        ' The five layer-based categories are resolved the same way; the order here does not
        ' matter, because GetCategoryColor fixes the priority.
        forms = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference_FORMS)
        If model.Cube.Classifications.Contains(forms) Then
            IfcClassificationReference_FORMS_ClassificationKey = model.Cube.Classifications.Item(forms).Key
        End If

        vertrec = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference_VERT_PARTS)
        If model.Cube.Classifications.Contains(vertrec) Then
            IfcClassificationReference_VERT_PARTS_ClassificationKey = model.Cube.Classifications.Item(vertrec).Key
        End If

        geargcirc = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference_GEAR_CONN1)
        If model.Cube.Classifications.Contains(geargcirc) Then
            IfcClassificationReference_GEAR_CONN1_ClassificationKey = model.Cube.Classifications.Item(geargcirc).Key
        End If

        miscLCP = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference_MISC_LCP)
        If model.Cube.Classifications.Contains(miscLCP) Then
            IfcClassificationReference_MISC_LCP_ClassificationKey = model.Cube.Classifications.Item(miscLCP).Key
        End If

        obstrconn = Classifications.GetInheritanceHierarchyKey(IfcClassificationReference_OBSTRUCTIONS_CONNS)
        If model.Cube.Classifications.Contains(obstrconn) Then
            IfcClassificationReference_OBSTRUCTIONS_CONNS_ClassificationKey = model.Cube.Classifications.Item(obstrconn).Key
        End If

    End Sub

    Private Sub SetCategoryColorsForRows(ByRef model As Model, ByRef tbl As Table)
        If tbl Is Nothing Then Return

        For Each row In tbl.Rows
            '' Keep rows that already have their own appearance
            If row.HasAppearance3DOverride Then Continue For

            row.SetAppearance3DOverride(GetCategoryColor(tbl))
        Next
    End Sub

    ''' <summary>
    ''' Registers each appearance name with a System.Drawing color and transparency; these must be
    ''' the same strings GetCategoryColor returns, since the override pass passes those strings on.
    ''' </summary>
    Private Sub AddDefaultAppearance3Ds(ByRef model As Model)

        model.Cube.Appearances3D.Add(STEEL_LIGHTSTEELBLUE, Color.SteelBlue, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(STEEL_LAWNGREEN, Color.LawnGreen, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(STEEL_PERU, Color.Peru, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(CONCRETE_LIGHTSTEELBLUE, Color.LightSteelBlue, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(CONCRETE_PEACHPUFF, Color.PeachPuff, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(CONCRETE_CORNSILK, Color.Cornsilk, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(CONCRETE_MOCCASIN, Color.Moccasin, TransparencyType.Opaque)
        '------------------------------------------
        model.Cube.Appearances3D.Add(MISC_LIGHTSKYBLUE_25, Color.LightSkyBlue, TransparencyType.Transparent25)
        ' Same color as the 25 entry but opaque, told apart only by name and transparency.
        model.Cube.Appearances3D.Add(MISC_LIGHTSKYBLUE_100, Color.LightSkyBlue, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(MISC_WHEAT, Color.Wheat, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(MISC_SEAGREEN, Color.SeaGreen, TransparencyType.Opaque)
        model.Cube.Appearances3D.Add(MISC_LIGHTGREY, Color.LightGray, TransparencyType.Opaque)
        ' Half-transparent pink, returned only for the MISC_LCP classification.
        model.Cube.Appearances3D.Add(LIGHTPINK_50, Color.LightPink, TransparencyType.Transparent50)

    End Sub

    ''' <summary>
    ''' Returns an appearance name by first match in a fixed order: nine classification checks, then
    ''' a Select Case on the table's source entity key, then the light-grey default. Classification
    ''' beats entity: an IfcFooting table carrying the ObjectType classification gets
    ''' STEEL_LIGHTSTEELBLUE, not CONCRETE_MOCCASIN. A table classified under both VERT_PARTS and
    ''' FORMS gets STEEL_LAWNGREEN because VERT_PARTS is tested first.
    ''' </summary>
    Private Function GetCategoryColor(Tbl As Table) As String

        ''=================================================================================================================
        '' First Section (Classification)
        ''=================================================================================================================
        ''Object Type
        If Tbl.Classifications.Contains(IfcClassificationReference_X_Object_ClassificationKey) Then
            Return STEEL_LIGHTSTEELBLUE
        End If

        ''ProductType
        If Tbl.Classifications.Contains(IfcClassificationReference_X_Product_ClassificationKey) Then
            Return CONCRETE_LIGHTSTEELBLUE
        End If

        ''Type
        If Tbl.Classifications.Contains(IfcClassificationReference_X_Type_ClassificationKey) Then
            ' Type and Name classifications share one appearance, so either alone gives
            ' MISC_WHEAT.
            Return MISC_WHEAT
        End If

        ''Name
        If Tbl.Classifications.Contains(IfcClassificationReference_X_Name_ClassificationKey) Then
            Return MISC_WHEAT
        End If

        ''VERTICAL RECTRANGLE
        If Tbl.Classifications.Contains(IfcClassificationReference_VERT_PARTS_ClassificationKey) Then
            Return STEEL_LAWNGREEN
        End If

        ''GEARED CIRCLE
        If Tbl.Classifications.Contains(IfcClassificationReference_GEAR_CONN1_ClassificationKey) Then
            Return MISC_LIGHTSKYBLUE_25
        End If

        ''STREET LIGHT & BLADE ICON
        If Tbl.Classifications.Contains(IfcClassificationReference_MISC_LCP_ClassificationKey) Then
            Return LIGHTPINK_50
        End If

        ''OBSTRUCTIONS_CONNS
        If Tbl.Classifications.Contains(IfcClassificationReference_OBSTRUCTIONS_CONNS_ClassificationKey) Then
            Return CONCRETE_CORNSILK
        End If

        ''FORMS
        If Tbl.Classifications.Contains(IfcClassificationReference_FORMS_ClassificationKey) Then
            ' FORMS is resolved first in SetAppearanceForCategories but tested last here, so any
            ' other matching classification on the same table takes precedence.
            Return STEEL_LIGHTSTEELBLUE
        End If

        ''=================================================================================================================
        '' Second Section (Entities)
        ''=================================================================================================================
        Select Case Tbl.SourceIdentity.SourceKey
            '' Foundation
            Case Identities.GetEntityIdentityKey(IfcFooting.ModelView.MvdEntitySet)
                ' Case expressions are evaluated top to bottom and the first key equal to the
                ' source key wins; footings and piles share CONCRETE_MOCCASIN.
                Return CONCRETE_MOCCASIN
            Case Identities.GetEntityIdentityKey(IfcPile.ModelView.MvdEntitySet)
                Return CONCRETE_MOCCASIN

            '' Structural Frame
            Case Identities.GetEntityIdentityKey(IfcBeam.ModelView.MvdEntitySet), Identities.GetEntityIdentityKey(IfcColumn.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcMember.ModelView.MvdEntitySet)
                ' Beams, columns and members map to STEEL_LIGHTSTEELBLUE, registered as
                ' Color.SteelBlue.
                Return STEEL_LIGHTSTEELBLUE

            ' Site, tendon conduit, building storey and annotation tables share the green
            ' appearance also returned for the VERT_PARTS classification.
            Case Identities.GetEntityIdentityKey(IfcSite.ModelView.MvdEntitySet), Identities.GetEntityIdentityKey(IfcTendonConduit.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcBuildingStorey.ModelView.MvdEntitySet), Identities.GetEntityIdentityKey(IfcAnnotation.ModelView.MvdEntitySet)
                Return STEEL_LAWNGREEN

            '' Concrete Slabs
            Case Identities.GetEntityIdentityKey(IfcSlab.ModelView.MvdEntitySet)
                ' Slabs get the same name as the structural frame and the ObjectType and FORMS
                ' classifications.
                Return STEEL_LIGHTSTEELBLUE

            '' Roof
            Case Identities.GetEntityIdentityKey(IfcPavement.ModelView.MvdEntitySet)
                Return STEEL_PERU

            '' Pipe rack
            Case Identities.GetEntityIdentityKey(IfcCivilElement.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcKerb.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcPipeFitting.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcPipeSegment.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey("")
                ' Any of the listed source keys gives CONCRETE_CORNSILK, the same name as the
                ' OBSTRUCTIONS_CONNS classification.
                Return CONCRETE_CORNSILK

            '' Parking lot (pavement)
            Case Identities.GetEntityIdentityKey(IfcBuildingElement.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcCurtainWall.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcEarthworksCut.ModelView.MvdEntitySet),
                Identities.GetEntityIdentityKey(IfcCovering.ModelView.MvdEntitySet)
                ' The 25 transparent sky blue, also returned for the GEAR_CONN1 classification.
                Return MISC_LIGHTSKYBLUE_25

            '' Grass ground plane
            Case Identities.GetEntityIdentityKey(IfcGroundSurface.ModelView.MvdEntitySet)
                ' Ground surfaces get the same name as the Type and Name classifications.
                Return MISC_WHEAT

            '' Trees
            Case Identities.GetEntityIdentityKey(IfcTree.ModelView.MvdEntitySet)
                ' A table matching no classification and none of these cases leaves the Select and
                ' gets MISC_LIGHTGREY.
                Return MISC_SEAGREEN

        End Select

        ''=================================================================================================================
        Return MISC_LIGHTGREY
    End Function
#End Region

#Region "IWithProgressReporting"

    ''' <summary> Progress report message. </summary>
    Public Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler Implements IWithProgressReporting.ProgressInfoChanged

    ''' <summary> Event raised after each step finishes execution. </summary>
    Public Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted

    Public ReadOnly Property ProgressSections As ProgressStepCollection Implements IWithProgressReporting.ProgressSections
        Get
            ' Returns Nothing, so callers get no collection of progress steps from this module.
            Return Nothing
        End Get
    End Property

    Public Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted

    Public Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

#End Region

End Class
