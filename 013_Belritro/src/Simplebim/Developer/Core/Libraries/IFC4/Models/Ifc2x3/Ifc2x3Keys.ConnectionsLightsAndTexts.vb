' Table and column keys that the wrappers in this namespace name, written from their callers.
' A value follows EntityKeys/AttributeKeys: "IFC4:<Entity>" or "IFC2X3:<Entity>" for a table,
' "<schema>:<DeclaringEntity>.<Attribute>" for a column. A key whose entity or attribute the callers
' do not show holds its own name as text.

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Partial Public Class Fields
        ''' <summary>
        ''' Every value here starts with "IFC2X3:", so these keys reach only 2x3 data. Fields is
        ''' partial and has another part in Ifc2x3Keys.vb. VB compares member names without regard
        ''' to case, so a new constant must not match, in any casing, a name already used in either
        ''' part. For example, PREDEFINEDTYPE would clash with PredefinedType.
        ''' </summary>
        Public Const CompressionFailureX As String = "IFC2X3:IfcFailureConnectionCondition.CompressionFailureX"
        Public Const CompressionFailureY As String = "IFC2X3:IfcFailureConnectionCondition.CompressionFailureY"
        Public Const CompressionFailureZ As String = "IFC2X3:IfcFailureConnectionCondition.CompressionFailureZ"
        ''' <summary>
        ''' The fill area style keys name three declaring entities: the style, its hatching and its
        ''' tiles. A key reaches only the entity its value names, so hatching columns are not found
        ''' under the style table.
        ''' </summary>
        Public Const FillStyles As String = "IFC2X3:IfcFillAreaStyle.FillStyles"
        Public Const HatchLineAppearance As String = "IFC2X3:IfcFillAreaStyleHatching.HatchLineAppearance"
        Public Const PatternStart As String = "IFC2X3:IfcFillAreaStyleHatching.PatternStart"
        Public Const PointOfReferenceHatchLine As String = "IFC2X3:IfcFillAreaStyleHatching.PointOfReferenceHatchLine"
        ''' <summary>
        ''' This key names IfcFireSuppressionTerminalType alone. Another type's PredefinedType
        ''' column needs its own key, as IFC_PREDEFINED_TYPE in the other part of Fields shows for
        ''' IfcStairFlightType.
        ''' </summary>
        Public Const PredefinedType As String = "IFC2X3:IfcFireSuppressionTerminalType.PredefinedType"
        Public Const Symbol As String = "IFC2X3:IfcFillAreaStyleTileSymbolWithStyle.Symbol"
        ''' <summary>
        ''' Tension and compression each come as an X, Y and Z triple, all declared on
        ''' IfcFailureConnectionCondition.
        ''' </summary>
        Public Const TensionFailureX As String = "IFC2X3:IfcFailureConnectionCondition.TensionFailureX"
        Public Const TensionFailureY As String = "IFC2X3:IfcFailureConnectionCondition.TensionFailureY"
        Public Const TensionFailureZ As String = "IFC2X3:IfcFailureConnectionCondition.TensionFailureZ"
        Public Const Tiles As String = "IFC2X3:IfcFillAreaStyleTiles.Tiles"
        Public Const TilingPattern As String = "IFC2X3:IfcFillAreaStyleTiles.TilingPattern"
        Public Const TilingScale As String = "IFC2X3:IfcFillAreaStyleTiles.TilingScale"
    End Class

    Partial Public Class HyperLink
        ''' <summary>
        ''' Column constants are named Entity_Attribute and table constants EntityTable. Cutting a
        ''' column value at its dot gives the table value:
        ''' "IFC2X3:IfcLightIntensityDistribution.DistributionData" becomes
        ''' "IFC2X3:IfcLightIntensityDistribution", which is LightIntensityDistributionTable.
        ''' </summary>
        Public Const LightIntensityDistribution_DistributionData As String = "IFC2X3:IfcLightIntensityDistribution.DistributionData"
        Public Const LightIntensityDistribution_LightDistributionCurve As String = "IFC2X3:IfcLightIntensityDistribution.LightDistributionCurve"
        Public Const LightIntensityDistributionTable As String = "IFC2X3:IfcLightIntensityDistribution"
        ''' <summary>
        ''' These four columns are keyed under IfcLightSource as the declaring entity. The ambient,
        ''' directional, goniometric, positional and spot tables below share them and have no Name
        ''' or Intensity key of their own.
        ''' </summary>
        Public Const LightSource_AmbientIntensity As String = "IFC2X3:IfcLightSource.AmbientIntensity"
        Public Const LightSource_Intensity As String = "IFC2X3:IfcLightSource.Intensity"
        Public Const LightSource_LightColour As String = "IFC2X3:IfcLightSource.LightColour"
        Public Const LightSource_Name As String = "IFC2X3:IfcLightSource.Name"
        ''' <summary>
        ''' No column key names IfcLightSourceAmbient, so rows of this table use only the
        ''' LightSource_ keys.
        ''' </summary>
        Public Const LightSourceAmbientTable As String = "IFC2X3:IfcLightSourceAmbient"
        Public Const LightSourceDirectional_Orientation As String = "IFC2X3:IfcLightSourceDirectional.Orientation"
        Public Const LightSourceDirectionalTable As String = "IFC2X3:IfcLightSourceDirectional"
        Public Const LightSourceGoniometric_ColourAppearance As String = "IFC2X3:IfcLightSourceGoniometric.ColourAppearance"
        Public Const LightSourceGoniometric_LightDistributionDataSource As String = "IFC2X3:IfcLightSourceGoniometric.LightDistributionDataSource"
        Public Const LightSourceGoniometric_LightEmissionSource As String = "IFC2X3:IfcLightSourceGoniometric.LightEmissionSource"
        Public Const LightSourceGoniometric_LuminousFlux As String = "IFC2X3:IfcLightSourceGoniometric.LuminousFlux"
        ''' <summary>
        ''' Goniometric and positional light sources each have a Position column with a different
        ''' value. Pick the key that matches the table being read.
        ''' </summary>
        Public Const LightSourceGoniometric_Position As String = "IFC2X3:IfcLightSourceGoniometric.Position"
        Public Const LightSourceGoniometricTable As String = "IFC2X3:IfcLightSourceGoniometric"
        Public Const LightSourcePositional_ConstantAttenuation As String = "IFC2X3:IfcLightSourcePositional.ConstantAttenuation"
        Public Const LightSourcePositional_DistanceAttenuation As String = "IFC2X3:IfcLightSourcePositional.DistanceAttenuation"
        Public Const LightSourcePositional_Position As String = "IFC2X3:IfcLightSourcePositional.Position"
        Public Const LightSourcePositional_QuadricAttenuation As String = "IFC2X3:IfcLightSourcePositional.QuadricAttenuation"
        Public Const LightSourcePositionalTable As String = "IFC2X3:IfcLightSourcePositional"
        Public Const LightSourceSpot_BeamWidthAngle As String = "IFC2X3:IfcLightSourceSpot.BeamWidthAngle"
        Public Const LightSourceSpot_ConcentrationExponent As String = "IFC2X3:IfcLightSourceSpot.ConcentrationExponent"
        ''' <summary>
        ''' Orientation also exists as LightSourceDirectional_Orientation; the two keys are not
        ''' interchangeable.
        ''' </summary>
        Public Const LightSourceSpot_Orientation As String = "IFC2X3:IfcLightSourceSpot.Orientation"
        Public Const LightSourceSpot_SpreadAngle As String = "IFC2X3:IfcLightSourceSpot.SpreadAngle"
        Public Const LightSourceSpotTable As String = "IFC2X3:IfcLightSourceSpot"
        Public Const Line_Dir As String = "IFC2X3:IfcLine.Dir"
        Public Const Line_Pnt As String = "IFC2X3:IfcLine.Pnt"
        ''' <summary>
        ''' No column key names IfcLinearDimension in this class; only its table key is given.
        ''' </summary>
        Public Const LinearDimensionTable As String = "IFC2X3:IfcLinearDimension"
        Public Const LineTable As String = "IFC2X3:IfcLine"
        Public Const LocalPlacement_PlacementRelTo As String = "IFC2X3:IfcLocalPlacement.PlacementRelTo"
        Public Const LocalPlacement_RelativePlacement As String = "IFC2X3:IfcLocalPlacement.RelativePlacement"
        Public Const LocalPlacementTable As String = "IFC2X3:IfcLocalPlacement"
    End Class

    ''' <summary>
    ''' Members are numbered from 0 in declaration order: TextAlign is 0, TextDecoration 1,
    ''' TextTransform 2. Inserting a member ahead of another renumbers every later member. That
    ''' changes the meaning of any integer already stored or cast from these enums.
    ''' </summary>
    Public Enum IfcTextStyleTextModelAttribute
        TextAlign
        TextDecoration
        TextTransform
    End Enum

    ''' <summary>
    ''' With one member, Mode is 0, the same as the enum's default value. An unset variable
    ''' therefore reads as Mode.
    ''' </summary>
    Public Enum IfcTextureCoordinateGeneratorAttribute
        Mode
    End Enum

    Public Enum IfcTextureMapAttribute
        TextureMaps
    End Enum

    Public Enum IfcTextureVertexAttribute
        Coordinates
    End Enum

    Public Enum IfcThermalMaterialPropertiesAttribute
        SpecificHeatCapacity
        ThermalConductivity
    End Enum

    ''' <summary>
    ''' Name is 3 and StartTime 4 by declaration order. These enums carry no key text.
    ''' Name.ToString() gives just "Name", not a schema-qualified column key.
    ''' </summary>
    Public Enum IfcTimeSeriesAttribute
        DataOrigin
        Description
        EndTime
        Name
        StartTime
        TimeSeriesDataType
        Unit
        UserDefinedDataOrigin
    End Enum

    Public Enum IfcTimeSeriesReferenceRelationshipAttribute
        ReferencedTimeSeries
        TimeSeriesReferences
    End Enum

    Public Enum IfcTimeSeriesScheduleAttribute
        ApplicableDates
        TimeSeries
        TimeSeriesScheduleType
    End Enum

    ''' <summary>
    ''' Values run from IfcTextStyleTextModel = 0 to IfcTopologyRepresentation = 9. "IFC2X3:" &amp;
    ''' IfcTextureMap.ToString() gives "IFC2X3:IfcTextureMap", which has the table-key form.
    ''' </summary>
    Public Enum ObjectType
        IfcTextStyleTextModel
        IfcTextStyleWithBoxCharacteristics
        IfcTextureCoordinateGenerator
        IfcTextureMap
        IfcTextureVertex
        IfcThermalMaterialProperties
        IfcTimeSeriesReferenceRelationship
        IfcTimeSeriesSchedule
        IfcTimeSeriesValue
        IfcTopologyRepresentation
    End Enum

    Partial Public Class PropertyNames
        ''' <summary>
        ''' Each key names one declaring entity. DESCRIPTION and NAME resolve only to IfcConstraint
        ''' columns, POSITION only to IfcConic and PREDEFINEDTYPE only to IfcCondenserType.
        ''' IfcConnectionPortGeometry has three keys here: the two locations and ProfileOfPort.
        ''' </summary>
        Public Const CFSFACES As String = "IFC2X3:IfcConnectedFaceSet.CfsFaces"
        Public Const CONSTRAINTGRADE As String = "IFC2X3:IfcConstraint.ConstraintGrade"
        Public Const CONSTRAINTSOURCE As String = "IFC2X3:IfcConstraint.ConstraintSource"
        Public Const CREATINGACTOR As String = "IFC2X3:IfcConstraint.CreatingActor"
        Public Const CREATIONTIME As String = "IFC2X3:IfcConstraint.CreationTime"
        Public Const CRITERIONDATETIME As String = "IFC2X3:IfcConditionCriterion.CriterionDateTime"
        Public Const CURVEONRELATEDELEMENT As String = "IFC2X3:IfcConnectionCurveGeometry.CurveOnRelatedElement"
        Public Const CURVEONRELATINGELEMENT As String = "IFC2X3:IfcConnectionCurveGeometry.CurveOnRelatingElement"
        Public Const DESCRIPTION As String = "IFC2X3:IfcConstraint.Description"
        Public Const LOCATIONATRELATEDELEMENT As String = "IFC2X3:IfcConnectionPortGeometry.LocationAtRelatedElement"
        Public Const LOCATIONATRELATINGELEMENT As String = "IFC2X3:IfcConnectionPortGeometry.LocationAtRelatingElement"
        Public Const NAME As String = "IFC2X3:IfcConstraint.Name"
        Public Const POINTONRELATEDELEMENT As String = "IFC2X3:IfcConnectionPointGeometry.PointOnRelatedElement"
        Public Const POINTONRELATINGELEMENT As String = "IFC2X3:IfcConnectionPointGeometry.PointOnRelatingElement"
        Public Const POSITION As String = "IFC2X3:IfcConic.Position"
        Public Const PREDEFINEDTYPE As String = "IFC2X3:IfcCondenserType.PredefinedType"
        Public Const PROFILEOFPORT As String = "IFC2X3:IfcConnectionPortGeometry.ProfileOfPort"
        Public Const SURFACEONRELATEDELEMENT As String = "IFC2X3:IfcConnectionSurfaceGeometry.SurfaceOnRelatedElement"
        Public Const SURFACEONRELATINGELEMENT As String = "IFC2X3:IfcConnectionSurfaceGeometry.SurfaceOnRelatingElement"
        Public Const USERDEFINEDGRADE As String = "IFC2X3:IfcConstraint.UserDefinedGrade"
    End Class

    Partial Public Class TableNames
        ''' <summary>
        ''' Table keys have no dot after the entity name. IFCCONNECTEDFACESET is the table whose
        ''' CfsFaces column is PropertyNames.CFSFACES. TableNames has another part in Ifc2x3Keys.vb,
        ''' and names must stay distinct across both parts regardless of case.
        ''' </summary>
        Public Const IFCCOMPRESSORTYPE As String = "IFC2X3:IfcCompressorType"
        Public Const IFCCONDENSERTYPE As String = "IFC2X3:IfcCondenserType"
        Public Const IFCCONDITION As String = "IFC2X3:IfcCondition"
        Public Const IFCCONDITIONCRITERION As String = "IFC2X3:IfcConditionCriterion"
        Public Const IFCCONNECTEDFACESET As String = "IFC2X3:IfcConnectedFaceSet"
        Public Const IFCCONNECTIONCURVEGEOMETRY As String = "IFC2X3:IfcConnectionCurveGeometry"
        Public Const IFCCONNECTIONPOINTECCENTRICITY As String = "IFC2X3:IfcConnectionPointEccentricity"
        Public Const IFCCONNECTIONPOINTGEOMETRY As String = "IFC2X3:IfcConnectionPointGeometry"
        Public Const IFCCONNECTIONPORTGEOMETRY As String = "IFC2X3:IfcConnectionPortGeometry"
        Public Const IFCCONNECTIONSURFACEGEOMETRY As String = "IFC2X3:IfcConnectionSurfaceGeometry"
    End Class

End Namespace
