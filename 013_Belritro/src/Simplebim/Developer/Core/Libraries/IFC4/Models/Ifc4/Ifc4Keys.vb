' Table and column keys that the wrappers in this namespace name, written from their callers.
' A value follows EntityKeys/AttributeKeys: "IFC4:<Entity>" or "IFC2X3:<Entity>" for a table,
' "<schema>:<DeclaringEntity>.<Attribute>" for a column. A key whose entity or attribute the callers
' do not show holds its own name as text.

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Partial Public Class ATTR
        ''' <summary>
        ''' Unlike the PredefinedType key on the next line, this key has no "IFC4:" prefix. It
        ''' therefore never equals LANG.ID_TABLE_IFCCABLEFITTINGTYPE ("IFC4:IfcCableFittingType") or
        ''' any other prefixed key in these classes. The same holds for the other D11, D12 and D13
        ''' type keys and for D8_CoordList3D.
        ''' </summary>
        Public Const D11_CableFittingType As String = "D11_CableFittingType"
        ''' <summary>
        ''' A table key joined with "." and an attribute name gives that column's key when the
        ''' attribute belongs to that entity. For example, LANG.ID_TABLE_IFCCABLEFITTINGTYPE &amp;
        ''' ".PredefinedType" gives "IFC4:IfcCableFittingType.PredefinedType", which equals this
        ''' constant.
        ''' </summary>
        Public Const D11_CableFittingTypePredefinedType As String = "IFC4:IfcCableFittingType.PredefinedType"
        Public Const D11_CableSegmentType As String = "D11_CableSegmentType"
        Public Const D11_CableSegmentTypePredefinedType As String = "IFC4:IfcCableSegmentType.PredefinedType"
        ''' <summary>
        ''' ATTR holds no PredefinedType key for this proxy type. The prefixed table key for the
        ''' same entity is LANG.ID_TABLE_IFCBUILDINGELEMENTPROXYTYPE, which is a different string
        ''' from this one.
        ''' </summary>
        Public Const D12_BuildingElementProxyType As String = "D12_BuildingElementProxyType"
        Public Const D12_BurnerType As String = "D12_BurnerType"
        ''' <summary>
        ''' LANG.ID_TABLE_IFCBURNERTYPE &amp; ".PredefinedType" reproduces this value. The burner
        ''' type key on the line above has no prefix, so the same concatenation does not work
        ''' starting from that key.
        ''' </summary>
        Public Const D12_BurnerTypePredefinedType As String = "IFC4:IfcBurnerType.PredefinedType"
        Public Const D13_CableCarrierFittingType As String = "D13_CableCarrierFittingType"
        ''' <summary>
        ''' The carrier fitting and carrier segment PredefinedType keys come from two separate
        ''' entities. Each pairs with its own LANG table key, ID_TABLE_IFCCABLECARRIERFITTINGTYPE or
        ''' ID_TABLE_IFCCABLECARRIERSEGMENTTYPE, and never with the unprefixed D13 keys.
        ''' </summary>
        Public Const D13_CableCarrierFittingTypePredefinedType As String = "IFC4:IfcCableCarrierFittingType.PredefinedType"
        Public Const D13_CableCarrierSegmentType As String = "D13_CableCarrierSegmentType"
        Public Const D13_CableCarrierSegmentTypePredefinedType As String = "IFC4:IfcCableCarrierSegmentType.PredefinedType"
        ''' <summary>
        ''' The two D14_ keys name columns of two different entities, IfcBuildingStorey and
        ''' IfcDistributionPort, so the shared prefix does not group them by entity.
        ''' LANG.ID_TABLE_IFCBUILDINGSTOREY &amp; ".Elevation" reproduces this value.
        ''' </summary>
        Public Const D14_Elevation As String = "IFC4:IfcBuildingStorey.Elevation"
        Public Const D14_SystemType As String = "IFC4:IfcDistributionPort.SystemType"
        ''' <summary>
        ''' Coordinates belongs to IfcCartesianPoint and CoordList to IfcCartesianPointList2D.
        ''' LANG.ID_TABLE_IFCCARTESIANPOINTLIST2D &amp; ".CoordList" gives the value on the next
        ''' line. ID_TABLE_IFCCARTESIANPOINTLIST3D &amp; ".CoordList" equals no constant here,
        ''' because the 3D key below holds only its own name.
        ''' </summary>
        Public Const D8_Coordinates As String = "IFC4:IfcCartesianPoint.Coordinates"
        Public Const D8_CoordList As String = "IFC4:IfcCartesianPointList2D.CoordList"
        Public Const D8_CoordList3D As String = "D8_CoordList3D"
        ''' <summary>
        ''' LANG.ID_TABLE_IFCBUILDINGSYSTEM &amp; ".LongName" reproduces this key. The short
        ''' constant name alone does not show that the column belongs to IfcBuildingSystem; only the
        ''' value does.
        ''' </summary>
        Public Const D9_LongName As String = "IFC4:IfcBuildingSystem.LongName"
    End Class

    Partial Public Class AttributeCode
        ''' <summary>
        ''' AttributeCode holds column keys only, with no table key. The profile keys here belong to
        ''' IfcUShapeProfileDef, so DEPTH names that entity's Depth alone. It differs from
        ''' IFCAttributeIndex.IfcTShapeProfileDef_Depth, "IFC4:IfcTShapeProfileDef.Depth".
        ''' </summary>
        Public Const DEPTH As String = "IFC4:IfcUShapeProfileDef.Depth"
        ''' <summary>
        ''' IfcUShapeProfileDef has a single EdgeRadius column. The T-shape keys in
        ''' IFCAttributeIndex split this into FlangeEdgeRadius and WebEdgeRadius, so no one key
        ''' covers both profiles.
        ''' </summary>
        Public Const EDGE_RADIUS As String = "IFC4:IfcUShapeProfileDef.EdgeRadius"
        Public Const FILLET_RADIUS As String = "IFC4:IfcUShapeProfileDef.FilletRadius"
        Public Const FLANGE_SLOPE As String = "IFC4:IfcUShapeProfileDef.FlangeSlope"
        Public Const FLANGE_THICKNESS As String = "IFC4:IfcUShapeProfileDef.FlangeThickness"
        Public Const FLANGE_WIDTH As String = "IFC4:IfcUShapeProfileDef.FlangeWidth"
        ''' <summary>
        ''' IDENTIFICATION, LONG_DESCRIPTION and RESOURCE_TYPE are keyed under IfcTypeResource,
        ''' while TAG and REPRESENTATION_MAPS are keyed under IfcTypeProduct.
        ''' IFCAttributeIndex.IfcTypeProcess_Identification has the same attribute name but is a
        ''' different string.
        ''' </summary>
        Public Const IDENTIFICATION As String = "IFC4:IfcTypeResource.Identification"
        Public Const LONG_DESCRIPTION As String = "IFC4:IfcTypeResource.LongDescription"
        ''' <summary>
        ''' MAGNITUDE and ORIENTATION are both IfcVector columns. They are the only vector keys in
        ''' these classes, and no table key for IfcVector appears alongside them.
        ''' </summary>
        Public Const MAGNITUDE As String = "IFC4:IfcVector.Magnitude"
        Public Const ORIENTATION As String = "IFC4:IfcVector.Orientation"
        ''' <summary>
        ''' Despite its generic name, this names IfcValveType's column only. Any other entity's
        ''' PredefinedType, such as IFCAttributeIndex.IfcTransformerType_PredefinedType, is a
        ''' different string, so this constant cannot stand in for those keys.
        ''' </summary>
        Public Const PREDEFINED_TYPE As String = "IFC4:IfcValveType.PredefinedType"
        Public Const REPRESENTATION_MAPS As String = "IFC4:IfcTypeProduct.RepresentationMaps"
        Public Const RESOURCE_TYPE As String = "IFC4:IfcTypeResource.ResourceType"
        Public Const TAG As String = "IFC4:IfcTypeProduct.Tag"
        ''' <summary>
        ''' UNITS is the one IfcUnitAssignment key. The value's entity part is the only place in the
        ''' class where that owner shows.
        ''' </summary>
        Public Const UNITS As String = "IFC4:IfcUnitAssignment.Units"
        Public Const WEB_THICKNESS As String = "IFC4:IfcUShapeProfileDef.WebThickness"
    End Class

    Partial Public Class ATTRIBUTES
        ''' <summary>
        ''' ENTITIES.IFCBUILDING &amp; ".BuildingAddress" gives this value. The same holds for the
        ''' two elevation keys below, since all three columns belong to IfcBuilding itself.
        ''' </summary>
        Public Const BUILDINGADDRESS As String = "IFC4:IfcBuilding.BuildingAddress"
        ''' <summary>
        ''' ControlPointsList, CurveForm and Degree are keyed under IfcBSplineCurve, not under
        ''' ENTITIES.IFCBSPLINECURVEWITHKNOTS. For example, "IFC4:IfcBSplineCurveWithKnots" &amp;
        ''' ".Degree" does not equal DEGREE, so keys built from the table key miss these three
        ''' columns.
        ''' </summary>
        Public Const CONTROLPOINTSLIST As String = "IFC4:IfcBSplineCurve.ControlPointsList"
        ''' <summary>
        ''' CORNER and the three DIM keys belong to IfcBoundingBox. ENTITIES.IFCBOUNDINGBOX &amp;
        ''' ".XDim" equals XDIM.
        ''' </summary>
        Public Const CORNER As String = "IFC4:IfcBoundingBox.Corner"
        Public Const CURVEFORM As String = "IFC4:IfcBSplineCurve.CurveForm"
        Public Const DEGREE As String = "IFC4:IfcBSplineCurve.Degree"
        Public Const ELEVATIONOFREFHEIGHT As String = "IFC4:IfcBuilding.ElevationOfRefHeight"
        Public Const ELEVATIONOFTERRAIN As String = "IFC4:IfcBuilding.ElevationOfTerrain"
        ''' <summary>
        ''' ENCLOSURE is keyed under IfcBoxedHalfSpace, matching ENTITIES.IFCBOXEDHALFSPACE plus
        ''' ".Enclosure".
        ''' </summary>
        Public Const ENCLOSURE As String = "IFC4:IfcBoxedHalfSpace.Enclosure"
        ''' <summary>
        ''' KNOTS is keyed under IfcBSplineCurveWithKnots itself. Unlike DEGREE, it can be rebuilt
        ''' from the entity key by appending ".Knots".
        ''' </summary>
        Public Const KNOTS As String = "IFC4:IfcBSplineCurveWithKnots.Knots"
        ''' <summary>
        ''' KNOTSPEC, UKNOTS and VKNOTS are keyed under IfcBSplineSurfaceWithKnots, whereas
        ''' SURFACEFORM, UDEGREE and VDEGREE are keyed under IfcBSplineSurface.
        ''' ENTITIES.IFCBSPLINESURFACEWITHKNOTS plus an attribute reproduces only the first three.
        ''' </summary>
        Public Const KNOTSPEC As String = "IFC4:IfcBSplineSurfaceWithKnots.KnotSpec"
        ''' <summary>
        ''' This is mixed case among upper-case names, but VB identifiers ignore case, so
        ''' ATTRIBUTES.PREDEFINEDTYPE reaches the same constant. The value names
        ''' IfcBuildingElementPartType's column: ENTITIES.IFCBUILDINGELEMENTPARTTYPE &amp;
        ''' ".PredefinedType".
        ''' </summary>
        Public Const PredefinedType As String = "IFC4:IfcBuildingElementPartType.PredefinedType"
        Public Const SURFACEFORM As String = "IFC4:IfcBSplineSurface.SurfaceForm"
        Public Const UDEGREE As String = "IFC4:IfcBSplineSurface.UDegree"
        Public Const UKNOTS As String = "IFC4:IfcBSplineSurfaceWithKnots.UKnots"
        Public Const VDEGREE As String = "IFC4:IfcBSplineSurface.VDegree"
        Public Const VKNOTS As String = "IFC4:IfcBSplineSurfaceWithKnots.VKnots"
        Public Const XDIM As String = "IFC4:IfcBoundingBox.XDim"
        Public Const YDIM As String = "IFC4:IfcBoundingBox.YDim"
        Public Const ZDIM As String = "IFC4:IfcBoundingBox.ZDim"
    End Class

    Partial Public Class DcColumnName
        ''' <summary>
        ''' CardinalEndPoint and ForProfileEndSet are keyed under
        ''' IfcMaterialProfileSetUsageTapering. CardinalPoint, ForProfileSet and ReferenceExtent are
        ''' keyed under IfcMaterialProfileSetUsage. Thus DcTableName.MaterialProfileSetUsageTapering
        ''' &amp; ".CardinalPoint" matches no constant here.
        ''' </summary>
        Public Const CardinalEndPoint As String = "IFC4:IfcMaterialProfileSetUsageTapering.CardinalEndPoint"
        Public Const CardinalPoint As String = "IFC4:IfcMaterialProfileSetUsage.CardinalPoint"
        ''' <summary>
        ''' Expression, RelatedMaterials and RelatingMaterial all belong to IfcMaterialRelationship.
        ''' Each can be rebuilt as DcTableName.MaterialRelationship &amp; "." &amp; the attribute.
        ''' </summary>
        Public Const Expression As String = "IFC4:IfcMaterialRelationship.Expression"
        Public Const ForProfileEndSet As String = "IFC4:IfcMaterialProfileSetUsageTapering.ForProfileEndSet"
        Public Const ForProfileSet As String = "IFC4:IfcMaterialProfileSetUsage.ForProfileSet"
        ''' <summary>
        ''' Material is keyed under IfcMaterialProperties and pairs with
        ''' DcTableName.MaterialProperties.
        ''' </summary>
        Public Const Material As String = "IFC4:IfcMaterialProperties.Material"
        ''' <summary>
        ''' NominalDiameter and NominalLength are the occurrence's columns.
        ''' DcTableName.MechanicalFastener &amp; ".NominalLength" reproduces the next line, and no
        ''' key here names a column of DcTableName.MechanicalFastenerType.
        ''' </summary>
        Public Const NominalDiameter As String = "IFC4:IfcMechanicalFastener.NominalDiameter"
        Public Const NominalLength As String = "IFC4:IfcMechanicalFastener.NominalLength"
        ''' <summary>
        ''' OffsetValues belongs to IfcMaterialProfileWithOffsets, whose table key is
        ''' DcTableName.MaterialProfileWithOffsets.
        ''' </summary>
        Public Const OffsetValues As String = "IFC4:IfcMaterialProfileWithOffsets.OffsetValues"
        ''' <summary>
        ''' This names IfcMedicalDeviceType's column: DcTableName.MedicalDeviceType &amp;
        ''' ".PredefinedType". DcTableName.MedicalDevice has no column key in this class.
        ''' </summary>
        Public Const PredefinedType As String = "IFC4:IfcMedicalDeviceType.PredefinedType"
        Public Const ReferenceExtent As String = "IFC4:IfcMaterialProfileSetUsage.ReferenceExtent"
        Public Const RelatedMaterials As String = "IFC4:IfcMaterialRelationship.RelatedMaterials"
        Public Const RelatingMaterial As String = "IFC4:IfcMaterialRelationship.RelatingMaterial"
        ''' <summary>
        ''' UnitComponent is keyed under IfcMeasureWithUnit; the matching table key is
        ''' DcTableName.MeasureWithUnit.
        ''' </summary>
        Public Const UnitComponent As String = "IFC4:IfcMeasureWithUnit.UnitComponent"
    End Class

    Partial Public Class DcConstants
        ''' <summary>
        ''' Each column key in DcConstants is its table key plus "." plus the attribute, named
        ''' Entity_Attribute; for example, IfcFan &amp; ".PredefinedType" equals
        ''' IfcFan_PredefinedType. Const values are copied into callers at compile time, so a change
        ''' here reaches another assembly only once it is rebuilt.
        ''' </summary>
        Public Const IfcFailureConnectionCondition As String = "IFC4:IfcFailureConnectionCondition"
        ''' <summary>
        ''' The compression and tension failures are six separate columns, one per axis and
        ''' direction, each keyed under IfcFailureConnectionCondition.
        ''' </summary>
        Public Const IfcFailureConnectionCondition_CompressionFailureX As String = "IFC4:IfcFailureConnectionCondition.CompressionFailureX"
        Public Const IfcFailureConnectionCondition_CompressionFailureY As String = "IFC4:IfcFailureConnectionCondition.CompressionFailureY"
        Public Const IfcFailureConnectionCondition_CompressionFailureZ As String = "IFC4:IfcFailureConnectionCondition.CompressionFailureZ"
        Public Const IfcFailureConnectionCondition_TensionFailureX As String = "IFC4:IfcFailureConnectionCondition.TensionFailureX"
        Public Const IfcFailureConnectionCondition_TensionFailureY As String = "IFC4:IfcFailureConnectionCondition.TensionFailureY"
        Public Const IfcFailureConnectionCondition_TensionFailureZ As String = "IFC4:IfcFailureConnectionCondition.TensionFailureZ"
        ''' <summary>
        ''' The occurrence IfcFan and the type IfcFanType each have their own PredefinedType key.
        ''' "IFC4:IfcFan.PredefinedType" and "IFC4:IfcFanType.PredefinedType" never compare equal.
        ''' </summary>
        Public Const IfcFan As String = "IFC4:IfcFan"
        Public Const IfcFan_PredefinedType As String = "IFC4:IfcFan.PredefinedType"
        Public Const IfcFanType As String = "IFC4:IfcFanType"
        Public Const IfcFanType_PredefinedType As String = "IFC4:IfcFanType.PredefinedType"
        ''' <summary>
        ''' IfcFastener and IfcFastenerType follow the same occurrence/type split as the fan keys
        ''' above.
        ''' </summary>
        Public Const IfcFastener As String = "IFC4:IfcFastener"
        Public Const IfcFastener_PredefinedType As String = "IFC4:IfcFastener.PredefinedType"
        Public Const IfcFastenerType As String = "IFC4:IfcFastenerType"
        Public Const IfcFastenerType_PredefinedType As String = "IFC4:IfcFastenerType.PredefinedType"
        Public Const IfcFillAreaStyle As String = "IFC4:IfcFillAreaStyle"
        Public Const IfcFillAreaStyle_FillStyles As String = "IFC4:IfcFillAreaStyle.FillStyles"
        ''' <summary>
        ''' The lower-case "or" here differs from IfcTableD.TEXTSTYLE_MODEL_OR_DRAUGHTING,
        ''' "ModelOrDraughting". Under VB's default Option Compare Binary, string equality is
        ''' case-sensitive, so each key matches only its own casing.
        ''' </summary>
        Public Const IfcFillAreaStyle_ModelorDraughting As String = "IFC4:IfcFillAreaStyle.ModelorDraughting"
        ''' <summary>
        ''' IfcFillAreaStyleHatching has one table key and four column keys: HatchLineAngle,
        ''' HatchLineAppearance, PatternStart and PointOfReferenceHatchLine.
        ''' </summary>
        Public Const IfcFillAreaStyleHatching As String = "IFC4:IfcFillAreaStyleHatching"
        Public Const IfcFillAreaStyleHatching_HatchLineAngle As String = "IFC4:IfcFillAreaStyleHatching.HatchLineAngle"
        Public Const IfcFillAreaStyleHatching_HatchLineAppearance As String = "IFC4:IfcFillAreaStyleHatching.HatchLineAppearance"
        Public Const IfcFillAreaStyleHatching_PatternStart As String = "IFC4:IfcFillAreaStyleHatching.PatternStart"
        Public Const IfcFillAreaStyleHatching_PointOfReferenceHatchLine As String = "IFC4:IfcFillAreaStyleHatching.PointOfReferenceHatchLine"
        ''' <summary>
        ''' IfcFillAreaStyleTiles has the table key plus Tiles, TilingPattern and TilingScale.
        ''' </summary>
        Public Const IfcFillAreaStyleTiles As String = "IFC4:IfcFillAreaStyleTiles"
        Public Const IfcFillAreaStyleTiles_Tiles As String = "IFC4:IfcFillAreaStyleTiles.Tiles"
        Public Const IfcFillAreaStyleTiles_TilingPattern As String = "IFC4:IfcFillAreaStyleTiles.TilingPattern"
        Public Const IfcFillAreaStyleTiles_TilingScale As String = "IFC4:IfcFillAreaStyleTiles.TilingScale"
        ''' <summary>
        ''' IfcFilter and IfcFilterType each carry a PredefinedType key built from their own table
        ''' key.
        ''' </summary>
        Public Const IfcFilter As String = "IFC4:IfcFilter"
        Public Const IfcFilter_PredefinedType As String = "IFC4:IfcFilter.PredefinedType"
        Public Const IfcFilterType As String = "IFC4:IfcFilterType"
        Public Const IfcFilterType_PredefinedType As String = "IFC4:IfcFilterType.PredefinedType"
    End Class

    Partial Public Class DcTableName
        ''' <summary>
        ''' DcTableName holds table keys only. Several of them pair with column keys in DcColumnName
        ''' through the table key plus "." plus the attribute.
        ''' </summary>
        Public Const MaterialProfileSetUsage As String = "IFC4:IfcMaterialProfileSetUsage"
        Public Const MaterialProfileSetUsageTapering As String = "IFC4:IfcMaterialProfileSetUsageTapering"
        Public Const MaterialProfileWithOffsets As String = "IFC4:IfcMaterialProfileWithOffsets"
        Public Const MaterialProperties As String = "IFC4:IfcMaterialProperties"
        Public Const MaterialRelationship As String = "IFC4:IfcMaterialRelationship"
        Public Const MeasureWithUnit As String = "IFC4:IfcMeasureWithUnit"
        ''' <summary>
        ''' MechanicalFastener and MechanicalFastenerType are distinct tables. DcColumnName's
        ''' nominal size keys name the first one only.
        ''' </summary>
        Public Const MechanicalFastener As String = "IFC4:IfcMechanicalFastener"
        Public Const MechanicalFastenerType As String = "IFC4:IfcMechanicalFastenerType"
        Public Const MedicalDevice As String = "IFC4:IfcMedicalDevice"
        Public Const MedicalDeviceType As String = "IFC4:IfcMedicalDeviceType"
        ''' <summary>
        ''' Member and MemberStandardCase are separate keys. Neither has a column key in
        ''' DcColumnName.
        ''' </summary>
        Public Const Member As String = "IFC4:IfcMember"
        Public Const MemberStandardCase As String = "IFC4:IfcMemberStandardCase"
    End Class

    Partial Public Class ENTITIES
        ''' <summary>
        ''' ENTITIES holds the table keys that ATTRIBUTES' columns belong to, or, for inherited
        ''' columns, whose supertype they are keyed under.
        ''' </summary>
        Public Const IFCBOUNDINGBOX As String = "IFC4:IfcBoundingBox"
        Public Const IFCBOXEDHALFSPACE As String = "IFC4:IfcBoxedHalfSpace"
        Public Const IFCBSPLINECURVEWITHKNOTS As String = "IFC4:IfcBSplineCurveWithKnots"
        Public Const IFCBSPLINESURFACEWITHKNOTS As String = "IFC4:IfcBSplineSurfaceWithKnots"
        Public Const IFCBUILDING As String = "IFC4:IfcBuilding"
        Public Const IFCBUILDINGELEMENTPART As String = "IFC4:IfcBuildingElementPart"
        Public Const IFCBUILDINGELEMENTPARTTYPE As String = "IFC4:IfcBuildingElementPartType"
        ''' <summary>
        ''' IFCBUILDINGELEMENTPROXY has no column key in ATTRIBUTES.
        ''' </summary>
        Public Const IFCBUILDINGELEMENTPROXY As String = "IFC4:IfcBuildingElementProxy"
    End Class

    Partial Public Class EntityName
        ''' <summary>
        ''' Every key in EntityName carries the IFC2X3 prefix, so none of them equals an IFC4 key:
        ''' "IFC2X3:IfcStairFlight" and "IFC4:IfcStairFlight" differ at the schema part.
        ''' </summary>
        Public Const IFC_STAIR_FLIGHT As String = "IFC2X3:IfcStairFlight"
        Public Const IFC_STAIR_FLIGHT_TYPE As String = "IFC2X3:IfcStairFlightType"
        Public Const IFC_STRUCTURAL_ANALYSIS_MODEL As String = "IFC2X3:IfcStructuralAnalysisModel"
        ''' <summary>
        ''' Curve connection, curve member and the varying member are three separate IFC2X3 tables,
        ''' with no column keys in this class.
        ''' </summary>
        Public Const IFC_STRUCTURAL_CURVE_CONNECTION As String = "IFC2X3:IfcStructuralCurveConnection"
        Public Const IFC_STRUCTURAL_CURVE_MEMBER As String = "IFC2X3:IfcStructuralCurveMember"
        Public Const IFC_STRUCTURAL_CURVE_MEMBER_VARYING As String = "IFC2X3:IfcStructuralCurveMemberVarying"
        ''' <summary>
        ''' The linear action and its varying form are separate keys, both IFC2X3.
        ''' </summary>
        Public Const IFC_STRUCTURAL_LINEAR_ACTION As String = "IFC2X3:IfcStructuralLinearAction"
        Public Const IFC_STRUCTURAL_LINEAR_ACTION_VARYING As String = "IFC2X3:IfcStructuralLinearActionVarying"
    End Class

    Partial Public Class FieldIds
        ''' <summary>
        ''' FieldIds groups column keys in one nested class per entity, reached as
        ''' FieldIds.IfcProjectOrder.Status. TableIds.IfcProjectOrder &amp; ".Status" equals that
        ''' value.
        ''' </summary>
        Public Class IfcProjectOrder
            ''' <summary>
            ''' The square brackets escape the identifier; callers still write
            ''' FieldIds.IfcProjectOrder.Status.
            ''' </summary>
            Public Const [Status] As String = "IFC4:IfcProjectOrder.Status"
            Public Const LongDescription As String = "IFC4:IfcProjectOrder.LongDescription"
            Public Const PredefinedType As String = "IFC4:IfcProjectOrder.PredefinedType"
        End Class
        ''' <summary>
        ''' MapProjection, MapUnit and MapZone are keyed under IfcProjectedCRS, matching
        ''' TableIds.IfcProjectedCRS.
        ''' </summary>
        Public Class IfcProjectedCRS
            Public Const MapProjection As String = "IFC4:IfcProjectedCRS.MapProjection"
            Public Const MapUnit As String = "IFC4:IfcProjectedCRS.MapUnit"
            Public Const MapZone As String = "IFC4:IfcProjectedCRS.MapZone"
        End Class
        ''' <summary>
        ''' The only column key for IfcProjectionElement is PredefinedType, so
        ''' TableIds.IfcProjectionElement &amp; ".PredefinedType" reproduces it.
        ''' </summary>
        Public Class IfcProjectionElement
            Public Const PredefinedType As String = "IFC4:IfcProjectionElement.PredefinedType"
        End Class
        ''' <summary>
        ''' The nested class is named for IfcProperty, which has no key in TableIds. Its Name and
        ''' Description keys are not what TableIds.IfcPropertyBoundedValue &amp; ".Name" gives,
        ''' since that string matches no constant here.
        ''' </summary>
        Public Class IfcProperty
            Public Const Description As String = "IFC4:IfcProperty.Description"
            Public Const Name As String = "IFC4:IfcProperty.Name"
        End Class
        ''' <summary>
        ''' Unit appears in three nested classes, IfcPropertyBoundedValue, IfcPropertyEnumeration
        ''' and IfcPropertyListValue, each with a different value. The class qualifier is what tells
        ''' them apart.
        ''' </summary>
        Public Class IfcPropertyBoundedValue
            Public Const Unit As String = "IFC4:IfcPropertyBoundedValue.Unit"
        End Class
        ''' <summary>
        ''' DependantProperty, DependingProperty and Expression all belong to
        ''' IfcPropertyDependencyRelationship, matching TableIds.IfcPropertyDependencyRelationship.
        ''' </summary>
        Public Class IfcPropertyDependencyRelationship
            Public Const DependantProperty As String = "IFC4:IfcPropertyDependencyRelationship.DependantProperty"
            Public Const DependingProperty As String = "IFC4:IfcPropertyDependencyRelationship.DependingProperty"
            Public Const Expression As String = "IFC4:IfcPropertyDependencyRelationship.Expression"
        End Class
        ''' <summary>
        ''' EnumerationReference is the one key for IfcPropertyEnumeratedValue.
        ''' </summary>
        Public Class IfcPropertyEnumeratedValue
            Public Const EnumerationReference As String = "IFC4:IfcPropertyEnumeratedValue.EnumerationReference"
        End Class
        ''' <summary>
        ''' FieldIds.IfcPropertyEnumeration.Name is a different string from
        ''' FieldIds.IfcProperty.Name, even though both constants are called Name.
        ''' </summary>
        Public Class IfcPropertyEnumeration
            Public Const Name As String = "IFC4:IfcPropertyEnumeration.Name"
            Public Const Unit As String = "IFC4:IfcPropertyEnumeration.Unit"
        End Class
        Public Class IfcPropertyListValue
            Public Const Unit As String = "IFC4:IfcPropertyListValue.Unit"
        End Class
        ''' <summary>
        ''' PropertyReference and UsageName belong to IfcPropertyReferenceValue.
        ''' </summary>
        Public Class IfcPropertyReferenceValue
            Public Const PropertyReference As String = "IFC4:IfcPropertyReferenceValue.PropertyReference"
            Public Const UsageName As String = "IFC4:IfcPropertyReferenceValue.UsageName"
        End Class
        ''' <summary>
        ''' HasProperties pairs with TableIds.IfcPropertySet.
        ''' </summary>
        Public Class IfcPropertySet
            Public Const HasProperties As String = "IFC4:IfcPropertySet.HasProperties"
        End Class
    End Class

    Partial Public Class Ifc4_TableNames
        ''' <summary>
        ''' Ifc4_TableNames, with the underscore, is a separate class from Ifc4TableNames and
        ''' TableNames. It holds table keys only.
        ''' </summary>
        Public Const IfcGrid As String = "IFC4:IfcGrid"
        Public Const IfcGridAxis As String = "IFC4:IfcGridAxis"
        Public Const IfcGridPlacement As String = "IFC4:IfcGridPlacement"
        Public Const IfcGroup As String = "IFC4:IfcGroup"
        Public Const IfcHalfSpaceSolid As String = "IFC4:IfcHalfSpaceSolid"
        Public Const IfcHeatExchangerType As String = "IFC4:IfcHeatExchangerType"
        Public Const IfcHumidifierType As String = "IFC4:IfcHumidifierType"
        ''' <summary>
        ''' This key alone in the class carries the IFC2X3 prefix. It equals
        ''' "IFC2X3:IfcHygroscopicMaterialProperties" and no IFC4 table key.
        ''' </summary>
        Public Const IfcHygroscopicMaterialProperties As String = "IFC2X3:IfcHygroscopicMaterialProperties"
        Public Const IfcImageTexture As String = "IFC4:IfcImageTexture"
    End Class

    Partial Public Class Ifc4EntitiesEnum
        ''' <summary>
        ''' Despite its name, Ifc4EntitiesEnum is a class of String constants, not a VB Enum, so
        ''' Enum methods do not list its members. Its partner Ifc4PropertiesEnum holds the column
        ''' keys, named Entity_Attribute.
        ''' </summary>
        Public Const IfcCylindricalSurface As String = "IFC4:IfcCylindricalSurface"
        Public Const IfcDamper As String = "IFC4:IfcDamper"
        Public Const IfcDamperType As String = "IFC4:IfcDamperType"
        Public Const IfcDerivedProfileDef As String = "IFC4:IfcDerivedProfileDef"
        Public Const IfcDerivedUnit As String = "IFC4:IfcDerivedUnit"
        Public Const IfcDerivedUnitElement As String = "IFC4:IfcDerivedUnitElement"
        ''' <summary>
        ''' IfcDimensionalExponents pairs with seven exponent column keys in Ifc4PropertiesEnum.
        ''' </summary>
        Public Const IfcDimensionalExponents As String = "IFC4:IfcDimensionalExponents"
        Public Const IfcDirection As String = "IFC4:IfcDirection"
        Public Const IfcDiscreteAccessory As String = "IFC4:IfcDiscreteAccessory"
        Public Const IfcDiscreteAccessoryType As String = "IFC4:IfcDiscreteAccessoryType"
        Public Const IfcDistributionChamberElement As String = "IFC4:IfcDistributionChamberElement"
        Public Const IfcDistributionChamberElementType As String = "IFC4:IfcDistributionChamberElementType"
        ''' <summary>
        ''' IfcDistributionCircuit has no column key in Ifc4PropertiesEnum.
        ''' </summary>
        Public Const IfcDistributionCircuit As String = "IFC4:IfcDistributionCircuit"
    End Class

    Partial Public Class Ifc4Ids
        ''' <summary>
        ''' Ifc4Ids mixes table keys and column keys, and its short names carry no entity.
        ''' ActingRole belongs to IfcRelAssignsToActor.
        ''' </summary>
        Public Const ActingRole As String = "IFC4:IfcRelAssignsToActor.ActingRole"
        ''' <summary>
        ''' Factor is keyed under IfcRelAssignsToGroupByFactor. RelatingGroup, below, is keyed under
        ''' IfcRelAssignsToGroup, so IfcRelAssignsToGroupByFactor &amp; ".RelatingGroup" matches no
        ''' constant.
        ''' </summary>
        Public Const Factor As String = "IFC4:IfcRelAssignsToGroupByFactor.Factor"
        Public Const IfcRelAssignsToActor As String = "IFC4:IfcRelAssignsToActor"
        Public Const IfcRelAssignsToControl As String = "IFC4:IfcRelAssignsToControl"
        Public Const IfcRelAssignsToGroup As String = "IFC4:IfcRelAssignsToGroup"
        Public Const IfcRelAssignsToGroupByFactor As String = "IFC4:IfcRelAssignsToGroupByFactor"
        Public Const IfcRelAssignsToProcess As String = "IFC4:IfcRelAssignsToProcess"
        Public Const IfcRelAssignsToProduct As String = "IFC4:IfcRelAssignsToProduct"
        Public Const IfcRelAssignsToResource As String = "IFC4:IfcRelAssignsToResource"
        ''' <summary>
        ''' Each of the five IfcRelAssociates tables here has its own Relating* key: Approval,
        ''' Classification, Constraint, Document and Library.
        ''' </summary>
        Public Const IfcRelAssociatesApproval As String = "IFC4:IfcRelAssociatesApproval"
        Public Const IfcRelAssociatesClassification As String = "IFC4:IfcRelAssociatesClassification"
        Public Const IfcRelAssociatesConstraint As String = "IFC4:IfcRelAssociatesConstraint"
        Public Const IfcRelAssociatesDocument As String = "IFC4:IfcRelAssociatesDocument"
        Public Const IfcRelAssociatesLibrary As String = "IFC4:IfcRelAssociatesLibrary"
        ''' <summary>
        ''' Intent is keyed under IfcRelAssociatesConstraint, next to RelatingConstraint.
        ''' </summary>
        Public Const Intent As String = "IFC4:IfcRelAssociatesConstraint.Intent"
        ''' <summary>
        ''' QuantityInProcess belongs to IfcRelAssignsToProcess.
        ''' </summary>
        Public Const QuantityInProcess As String = "IFC4:IfcRelAssignsToProcess.QuantityInProcess"
        ''' <summary>
        ''' RelatedObjects and RelatedObjectsType are keyed under IfcRelAssigns, which has no table
        ''' key here. For example, IfcRelAssignsToActor &amp; ".RelatedObjects" does not equal this
        ''' value.
        ''' </summary>
        Public Const RelatedObjects As String = "IFC4:IfcRelAssigns.RelatedObjects"
        Public Const RelatedObjectsType As String = "IFC4:IfcRelAssigns.RelatedObjectsType"
        Public Const RelatingActor As String = "IFC4:IfcRelAssignsToActor.RelatingActor"
        Public Const RelatingApproval As String = "IFC4:IfcRelAssociatesApproval.RelatingApproval"
        Public Const RelatingClassification As String = "IFC4:IfcRelAssociatesClassification.RelatingClassification"
        Public Const RelatingConstraint As String = "IFC4:IfcRelAssociatesConstraint.RelatingConstraint"
        Public Const RelatingControl As String = "IFC4:IfcRelAssignsToControl.RelatingControl"
        Public Const RelatingDocument As String = "IFC4:IfcRelAssociatesDocument.RelatingDocument"
        Public Const RelatingGroup As String = "IFC4:IfcRelAssignsToGroup.RelatingGroup"
        Public Const RelatingLibrary As String = "IFC4:IfcRelAssociatesLibrary.RelatingLibrary"
        Public Const RelatingProcess As String = "IFC4:IfcRelAssignsToProcess.RelatingProcess"
        Public Const RelatingProduct As String = "IFC4:IfcRelAssignsToProduct.RelatingProduct"
        Public Const RelatingResource As String = "IFC4:IfcRelAssignsToResource.RelatingResource"
    End Class

    Partial Public Class IFC4LibraryTemplate
        ''' <summary>
        ''' AttributeTypeId gathers columns of six entities under short names. Name belongs to
        ''' IfcSIUnit and Description to IfcShapeAspect, and TableTypeId.IfcSIUnit &amp; ".Name"
        ''' reproduces Name.
        ''' </summary>
        Public Class AttributeTypeId
            ''' <summary>
            ''' Eight keys belong to IfcSimplePropertyTemplate: AccessState, Enumerators,
            ''' Expression, the primary and secondary measure types and units, and TemplateType.
            ''' </summary>
            Public Const AccessState As String = "IFC4:IfcSimplePropertyTemplate.AccessState"
            Public Const Description As String = "IFC4:IfcShapeAspect.Description"
            Public Const Enumerators As String = "IFC4:IfcSimplePropertyTemplate.Enumerators"
            Public Const Expression As String = "IFC4:IfcSimplePropertyTemplate.Expression"
            ''' <summary>
            ''' LandTitleNumber, the three Ref keys and SiteAddress belong to IfcSite.
            ''' </summary>
            Public Const LandTitleNumber As String = "IFC4:IfcSite.LandTitleNumber"
            Public Const Name As String = "IFC4:IfcSIUnit.Name"
            Public Const PartOfProductDefinitionShape As String = "IFC4:IfcShapeAspect.PartOfProductDefinitionShape"
            ''' <summary>
            ''' This names IfcShadingDevice's column only. TableTypeId.IfcShadingDeviceType &amp;
            ''' ".PredefinedType" matches no constant here.
            ''' </summary>
            Public Const PredefinedType As String = "IFC4:IfcShadingDevice.PredefinedType"
            ''' <summary>
            ''' Prefix and Name are the two IfcSIUnit keys.
            ''' </summary>
            Public Const Prefix As String = "IFC4:IfcSIUnit.Prefix"
            Public Const PrimaryMeasureType As String = "IFC4:IfcSimplePropertyTemplate.PrimaryMeasureType"
            Public Const PrimaryUnit As String = "IFC4:IfcSimplePropertyTemplate.PrimaryUnit"
            Public Const RefElevation As String = "IFC4:IfcSite.RefElevation"
            Public Const RefLatitude As String = "IFC4:IfcSite.RefLatitude"
            Public Const RefLongitude As String = "IFC4:IfcSite.RefLongitude"
            ''' <summary>
            ''' SbsmBoundary is the one IfcShellBasedSurfaceModel key.
            ''' </summary>
            Public Const SbsmBoundary As String = "IFC4:IfcShellBasedSurfaceModel.SbsmBoundary"
            Public Const SecondaryMeasureType As String = "IFC4:IfcSimplePropertyTemplate.SecondaryMeasureType"
            Public Const SecondaryUnit As String = "IFC4:IfcSimplePropertyTemplate.SecondaryUnit"
            Public Const ShapeRepresentations As String = "IFC4:IfcShapeAspect.ShapeRepresentations"
            Public Const SiteAddress As String = "IFC4:IfcSite.SiteAddress"
            Public Const TemplateType As String = "IFC4:IfcSimplePropertyTemplate.TemplateType"
        End Class
        ''' <summary>
        ''' IfcSensor, IfcSensorType, IfcShadingDeviceType and IfcShapeRepresentation have no column
        ''' key in AttributeTypeId.
        ''' </summary>
        Public Class TableTypeId
            Public Const IfcSensor As String = "IFC4:IfcSensor"
            Public Const IfcSensorType As String = "IFC4:IfcSensorType"
            Public Const IfcShadingDevice As String = "IFC4:IfcShadingDevice"
            Public Const IfcShadingDeviceType As String = "IFC4:IfcShadingDeviceType"
            Public Const IfcShapeAspect As String = "IFC4:IfcShapeAspect"
            Public Const IfcShapeRepresentation As String = "IFC4:IfcShapeRepresentation"
            Public Const IfcShellBasedSurfaceModel As String = "IFC4:IfcShellBasedSurfaceModel"
            Public Const IfcSimplePropertyTemplate As String = "IFC4:IfcSimplePropertyTemplate"
            Public Const IfcSite As String = "IFC4:IfcSite"
            Public Const IfcSIUnit As String = "IFC4:IfcSIUnit"
        End Class
    End Class

    Partial Public Class Ifc4Literals
        ''' <summary>
        ''' The constant name reads IfcRelAssociates_, but the value is keyed under
        ''' IfcRelAssociatesMaterial. IfcRelAssociatesMaterial &amp; ".RelatingMaterial" therefore
        ''' equals it.
        ''' </summary>
        Public Const IfcRelAssociates_RelatingMaterial As String = "IFC4:IfcRelAssociatesMaterial.RelatingMaterial"
        Public Const IfcRelAssociatesMaterial As String = "IFC4:IfcRelAssociatesMaterial"
        ''' <summary>
        ''' ConnectionGeometry, RelatedElement and RelatingElement are keyed under
        ''' IfcRelConnectsElements. IfcRelConnectsPathElements has only its two ConnectionType keys
        ''' of its own.
        ''' </summary>
        Public Const IfcRelConnectsElements As String = "IFC4:IfcRelConnectsElements"
        Public Const IfcRelConnectsElements_ConnectionGeometry As String = "IFC4:IfcRelConnectsElements.ConnectionGeometry"
        Public Const IfcRelConnectsElements_RelatedElement As String = "IFC4:IfcRelConnectsElements.RelatedElement"
        Public Const IfcRelConnectsElements_RelatingElement As String = "IFC4:IfcRelConnectsElements.RelatingElement"
        Public Const IfcRelConnectsPathElements As String = "IFC4:IfcRelConnectsPathElements"
        Public Const IfcRelConnectsPathElements_RelatedConnectionType As String = "IFC4:IfcRelConnectsPathElements.RelatedConnectionType"
        Public Const IfcRelConnectsPathElements_RelatingConnectionType As String = "IFC4:IfcRelConnectsPathElements.RelatingConnectionType"
        ''' <summary>
        ''' RealizingElement, RelatedPort and RelatingPort belong to IfcRelConnectsPorts.
        ''' IfcRelConnectsPortToElement has its own RelatingPort key with a different value.
        ''' </summary>
        Public Const IfcRelConnectsPorts As String = "IFC4:IfcRelConnectsPorts"
        Public Const IfcRelConnectsPorts_RealizingElement As String = "IFC4:IfcRelConnectsPorts.RealizingElement"
        Public Const IfcRelConnectsPorts_RelatedPort As String = "IFC4:IfcRelConnectsPorts.RelatedPort"
        Public Const IfcRelConnectsPorts_RelatingPort As String = "IFC4:IfcRelConnectsPorts.RelatingPort"
        Public Const IfcRelConnectsPortToElement As String = "IFC4:IfcRelConnectsPortToElement"
        Public Const IfcRelConnectsPortToElement_RelatedElement As String = "IFC4:IfcRelConnectsPortToElement.RelatedElement"
        Public Const IfcRelConnectsPortToElement_RelatingPort As String = "IFC4:IfcRelConnectsPortToElement.RelatingPort"
        ''' <summary>
        ''' This RelatingElement is keyed under IfcRelConnectsStructuralActivity. It never equals
        ''' IfcRelConnectsElements_RelatingElement.
        ''' </summary>
        Public Const IfcRelConnectsStructuralActivity As String = "IFC4:IfcRelConnectsStructuralActivity"
        Public Const IfcRelConnectsStructuralActivity_RelatedStructuralActivity As String = "IFC4:IfcRelConnectsStructuralActivity.RelatedStructuralActivity"
        Public Const IfcRelConnectsStructuralActivity_RelatingElement As String = "IFC4:IfcRelConnectsStructuralActivity.RelatingElement"
        ''' <summary>
        ''' IfcRelConnectsStructuralMember holds six column keys. IfcRelConnectsWithEccentricity has
        ''' only ConnectionConstraint here, and IfcRelConnectsWithRealizingElements has
        ''' ConnectionType and RealizingElements.
        ''' </summary>
        Public Const IfcRelConnectsStructuralMember As String = "IFC4:IfcRelConnectsStructuralMember"
        Public Const IfcRelConnectsStructuralMember_AdditionalConditions As String = "IFC4:IfcRelConnectsStructuralMember.AdditionalConditions"
        Public Const IfcRelConnectsStructuralMember_AppliedCondition As String = "IFC4:IfcRelConnectsStructuralMember.AppliedCondition"
        Public Const IfcRelConnectsStructuralMember_ConditionCoordinateSystem As String = "IFC4:IfcRelConnectsStructuralMember.ConditionCoordinateSystem"
        Public Const IfcRelConnectsStructuralMember_RelatedStructuralConnection As String = "IFC4:IfcRelConnectsStructuralMember.RelatedStructuralConnection"
        Public Const IfcRelConnectsStructuralMember_RelatingStructuralMember As String = "IFC4:IfcRelConnectsStructuralMember.RelatingStructuralMember"
        Public Const IfcRelConnectsStructuralMember_SupportedLength As String = "IFC4:IfcRelConnectsStructuralMember.SupportedLength"
        Public Const IfcRelConnectsWithEccentricity As String = "IFC4:IfcRelConnectsWithEccentricity"
        Public Const IfcRelConnectsWithEccentricity_ConnectionConstraint As String = "IFC4:IfcRelConnectsWithEccentricity.ConnectionConstraint"
        Public Const IfcRelConnectsWithRealizingElements As String = "IFC4:IfcRelConnectsWithRealizingElements"
        Public Const IfcRelConnectsWithRealizingElements_ConnectionType As String = "IFC4:IfcRelConnectsWithRealizingElements.ConnectionType"
        Public Const IfcRelConnectsWithRealizingElements_RealizingElements As String = "IFC4:IfcRelConnectsWithRealizingElements.RealizingElements"
    End Class

    Partial Public Class Ifc4PropertiesEnum
        ''' <summary>
        ''' Ifc4EntitiesEnum.IfcCylindricalSurface &amp; ".Radius" equals this key. The pattern
        ''' holds for each entity in this class.
        ''' </summary>
        Public Const IfcCylindricalSurface_Radius As String = "IFC4:IfcCylindricalSurface.Radius"
        Public Const IfcDamper_PredefinedType As String = "IFC4:IfcDamper.PredefinedType"
        Public Const IfcDamperType_PredefinedType As String = "IFC4:IfcDamperType.PredefinedType"
        ''' <summary>
        ''' IfcDerivedProfileDef has three keys: Label, Operator and ParentProfile.
        ''' </summary>
        Public Const IfcDerivedProfileDef_Label As String = "IFC4:IfcDerivedProfileDef.Label"
        Public Const IfcDerivedProfileDef_Operator As String = "IFC4:IfcDerivedProfileDef.Operator"
        Public Const IfcDerivedProfileDef_ParentProfile As String = "IFC4:IfcDerivedProfileDef.ParentProfile"
        ''' <summary>
        ''' Elements, UnitType and UserDefinedType belong to IfcDerivedUnit. Exponent and Unit below
        ''' belong to IfcDerivedUnitElement.
        ''' </summary>
        Public Const IfcDerivedUnit_Elements As String = "IFC4:IfcDerivedUnit.Elements"
        Public Const IfcDerivedUnit_UnitType As String = "IFC4:IfcDerivedUnit.UnitType"
        Public Const IfcDerivedUnit_UserDefinedType As String = "IFC4:IfcDerivedUnit.UserDefinedType"
        Public Const IfcDerivedUnitElement_Exponent As String = "IFC4:IfcDerivedUnitElement.Exponent"
        Public Const IfcDerivedUnitElement_Unit As String = "IFC4:IfcDerivedUnitElement.Unit"
        ''' <summary>
        ''' The seven exponent keys are separate columns of IfcDimensionalExponents, one per base
        ''' quantity.
        ''' </summary>
        Public Const IfcDimensionalExponents_AmountOfSubstanceExponent As String = "IFC4:IfcDimensionalExponents.AmountOfSubstanceExponent"
        Public Const IfcDimensionalExponents_ElectricCurrentExponent As String = "IFC4:IfcDimensionalExponents.ElectricCurrentExponent"
        Public Const IfcDimensionalExponents_LengthExponent As String = "IFC4:IfcDimensionalExponents.LengthExponent"
        Public Const IfcDimensionalExponents_LuminousIntensityExponent As String = "IFC4:IfcDimensionalExponents.LuminousIntensityExponent"
        Public Const IfcDimensionalExponents_MassExponent As String = "IFC4:IfcDimensionalExponents.MassExponent"
        Public Const IfcDimensionalExponents_ThermodynamicTemperatureExponent As String = "IFC4:IfcDimensionalExponents.ThermodynamicTemperatureExponent"
        Public Const IfcDimensionalExponents_TimeExponent As String = "IFC4:IfcDimensionalExponents.TimeExponent"
        ''' <summary>
        ''' DirectionRatios is the one IfcDirection key.
        ''' </summary>
        Public Const IfcDirection_DirectionRatios As String = "IFC4:IfcDirection.DirectionRatios"
        Public Const IfcDiscreteAccessory_PredefinedType As String = "IFC4:IfcDiscreteAccessory.PredefinedType"
        Public Const IfcDiscreteAccessoryType_PredefinedType As String = "IFC4:IfcDiscreteAccessoryType.PredefinedType"
        Public Const IfcDistributionChamberElement_PredefinedType As String = "IFC4:IfcDistributionChamberElement.PredefinedType"
        Public Const IfcDistributionChamberElementType_PredefinedType As String = "IFC4:IfcDistributionChamberElementType.PredefinedType"
    End Class

    Partial Public Class Ifc4Schema
        ''' <summary>
        ''' Table keys are named with an Ifc4_ prefix and column keys as Entity_Attribute. For
        ''' example, Ifc4_IfcTask &amp; ".Priority" equals IfcTask_Priority.
        ''' </summary>
        Public Const Ifc4_IfcTableRow As String = "IFC4:IfcTableRow"
        Public Const Ifc4_IfcTank As String = "IFC4:IfcTank"
        Public Const Ifc4_IfcTankType As String = "IFC4:IfcTankType"
        Public Const Ifc4_IfcTask As String = "IFC4:IfcTask"
        ''' <summary>
        ''' Recurrence is the only key under IfcTaskTimeRecurring. The timing columns below are
        ''' keyed under IfcTaskTime.
        ''' </summary>
        Public Const Ifc4_IfcTaskTime As String = "IFC4:IfcTaskTime"
        Public Const Ifc4_IfcTaskTimeRecurring As String = "IFC4:IfcTaskTimeRecurring"
        Public Const Ifc4_IfcTaskType As String = "IFC4:IfcTaskType"
        Public Const Ifc4_IfcTelecomAddress As String = "IFC4:IfcTelecomAddress"
        Public Const IfcTableRow_IsHeading As String = "IFC4:IfcTableRow.IsHeading"
        Public Const IfcTank_PredefinedType As String = "IFC4:IfcTank.PredefinedType"
        Public Const IfcTankType_PredefinedType As String = "IFC4:IfcTankType.PredefinedType"
        Public Const IfcTask_IsMilestone As String = "IFC4:IfcTask.IsMilestone"
        Public Const IfcTask_PredefinedType As String = "IFC4:IfcTask.PredefinedType"
        Public Const IfcTask_Priority As String = "IFC4:IfcTask.Priority"
        Public Const IfcTask_Status As String = "IFC4:IfcTask.Status"
        ''' <summary>
        ''' IfcTask_TaskTime, "IFC4:IfcTask.TaskTime", is a column of IfcTask and differs from the
        ''' table key Ifc4_IfcTaskTime, "IFC4:IfcTaskTime".
        ''' </summary>
        Public Const IfcTask_TaskTime As String = "IFC4:IfcTask.TaskTime"
        Public Const IfcTask_WorkMethod As String = "IFC4:IfcTask.WorkMethod"
        Public Const IfcTaskTime_ActualDuration As String = "IFC4:IfcTaskTime.ActualDuration"
        Public Const IfcTaskTime_ActualFinish As String = "IFC4:IfcTaskTime.ActualFinish"
        Public Const IfcTaskTime_ActualStart As String = "IFC4:IfcTaskTime.ActualStart"
        Public Const IfcTaskTime_Completion As String = "IFC4:IfcTaskTime.Completion"
        Public Const IfcTaskTime_DurationType As String = "IFC4:IfcTaskTime.DurationType"
        Public Const IfcTaskTime_EarlyFinish As String = "IFC4:IfcTaskTime.EarlyFinish"
        Public Const IfcTaskTime_EarlyStart As String = "IFC4:IfcTaskTime.EarlyStart"
        Public Const IfcTaskTime_FreeFloat As String = "IFC4:IfcTaskTime.FreeFloat"
        Public Const IfcTaskTime_IsCritical As String = "IFC4:IfcTaskTime.IsCritical"
        Public Const IfcTaskTime_LateFinish As String = "IFC4:IfcTaskTime.LateFinish"
        Public Const IfcTaskTime_LateStart As String = "IFC4:IfcTaskTime.LateStart"
        Public Const IfcTaskTime_RemainingTime As String = "IFC4:IfcTaskTime.RemainingTime"
        Public Const IfcTaskTime_ScheduleDuration As String = "IFC4:IfcTaskTime.ScheduleDuration"
        Public Const IfcTaskTime_ScheduleFinish As String = "IFC4:IfcTaskTime.ScheduleFinish"
        Public Const IfcTaskTime_ScheduleStart As String = "IFC4:IfcTaskTime.ScheduleStart"
        Public Const IfcTaskTime_StatusTime As String = "IFC4:IfcTaskTime.StatusTime"
        Public Const IfcTaskTime_TotalFloat As String = "IFC4:IfcTaskTime.TotalFloat"
        Public Const IfcTaskTimeRecurring_Recurrence As String = "IFC4:IfcTaskTimeRecurring.Recurrence"
        Public Const IfcTaskType_PredefinedType As String = "IFC4:IfcTaskType.PredefinedType"
        ''' <summary>
        ''' IfcTaskType_WorkMethod and IfcTask_WorkMethod are distinct keys for the type and the
        ''' occurrence.
        ''' </summary>
        Public Const IfcTaskType_WorkMethod As String = "IFC4:IfcTaskType.WorkMethod"
        ''' <summary>
        ''' PagerNumber and WWWHomePageURL are the two IfcTelecomAddress keys.
        ''' </summary>
        Public Const IfcTelecomAddress_PagerNumber As String = "IFC4:IfcTelecomAddress.PagerNumber"
        Public Const IfcTelecomAddress_WWWHomePageURL As String = "IFC4:IfcTelecomAddress.WWWHomePageURL"
    End Class

    Partial Public Class Ifc4TableFields
        ''' <summary>
        ''' Ifc4TableFields names run entity and attribute together with no separator; for example,
        ''' IfcPersonRoles and IfcPersonAndOrganizationRoles are different columns. This first key
        ''' holds only its own text.
        ''' </summary>
        Public Const IfcPathEdgeListOrder As String = "IfcPathEdgeListOrder"
        ''' <summary>
        ''' BasisSurface and ReferenceCurve pair with Ifc4TableNames.IfcPcurve.
        ''' </summary>
        Public Const IfcPcurveBasisSurface As String = "IFC4:IfcPcurve.BasisSurface"
        Public Const IfcPcurveReferenceCurve As String = "IFC4:IfcPcurve.ReferenceCurve"
        ''' <summary>
        ''' LifeCyclePhase and PredefinedType pair with Ifc4TableNames.IfcPerformanceHistory.
        ''' </summary>
        Public Const IfcPerformanceHistoryLifeCyclePhase As String = "IFC4:IfcPerformanceHistory.LifeCyclePhase"
        Public Const IfcPerformanceHistoryPredefinedType As String = "IFC4:IfcPerformanceHistory.PredefinedType"
        ''' <summary>
        ''' These are IFC4 keys. Models.IFC.IfcPermeableCoveringProperties holds IFC2X3 keys for
        ''' OperationType, PanelPosition and ShapeAspectStyle only, with nothing for FrameDepth or
        ''' FrameThickness.
        ''' </summary>
        Public Const IfcPermeableCoveringPropertiesFrameDepth As String = "IFC4:IfcPermeableCoveringProperties.FrameDepth"
        Public Const IfcPermeableCoveringPropertiesFrameThickness As String = "IFC4:IfcPermeableCoveringProperties.FrameThickness"
        Public Const IfcPermeableCoveringPropertiesOperationType As String = "IFC4:IfcPermeableCoveringProperties.OperationType"
        Public Const IfcPermeableCoveringPropertiesPanelPosition As String = "IFC4:IfcPermeableCoveringProperties.PanelPosition"
        Public Const IfcPermeableCoveringPropertiesShapeAspectStyle As String = "IFC4:IfcPermeableCoveringProperties.ShapeAspectStyle"
        ''' <summary>
        ''' The IFC4 permit keys are LongDescription, PredefinedType and Status.
        ''' Models.IFC.IfcPermit holds PermitID instead.
        ''' </summary>
        Public Const IfcPermitLongDescription As String = "IFC4:IfcPermit.LongDescription"
        Public Const IfcPermitPredefinedType As String = "IFC4:IfcPermit.PredefinedType"
        Public Const IfcPermitStatus As String = "IFC4:IfcPermit.Status"
        Public Const IfcPersonAddresses As String = "IFC4:IfcPerson.Addresses"
        Public Const IfcPersonAndOrganizationRoles As String = "IFC4:IfcPersonAndOrganization.Roles"
        Public Const IfcPersonAndOrganizationTheOrganization As String = "IFC4:IfcPersonAndOrganization.TheOrganization"
        Public Const IfcPersonAndOrganizationThePerson As String = "IFC4:IfcPersonAndOrganization.ThePerson"
        Public Const IfcPersonFamilyName As String = "IFC4:IfcPerson.FamilyName"
        Public Const IfcPersonGivenName As String = "IFC4:IfcPerson.GivenName"
        ''' <summary>
        ''' IFC4 keys this column as IfcPerson.Identification, while
        ''' Models.IFC.IfcPerson.IdAttributeName is "IFC2X3:IfcPerson.Id". The attribute name
        ''' differs, not only the prefix.
        ''' </summary>
        Public Const IfcPersonIdentification As String = "IFC4:IfcPerson.Identification"
        Public Const IfcPersonRoles As String = "IFC4:IfcPerson.Roles"
    End Class

    Partial Public Class Ifc4TableNames
        ''' <summary>
        ''' Ifc4TableNames holds the table keys for Ifc4TableFields. IfcPath has no prefixed column
        ''' key there.
        ''' </summary>
        Public Const IfcPath As String = "IFC4:IfcPath"
        Public Const IfcPcurve As String = "IFC4:IfcPcurve"
        Public Const IfcPerformanceHistory As String = "IFC4:IfcPerformanceHistory"
        Public Const IfcPermeableCoveringProperties As String = "IFC4:IfcPermeableCoveringProperties"
        Public Const IfcPermit As String = "IFC4:IfcPermit"
        Public Const IfcPerson As String = "IFC4:IfcPerson"
        Public Const IfcPersonAndOrganization As String = "IFC4:IfcPersonAndOrganization"
    End Class

    Partial Public Class IFCAttributeIndex
        ''' <summary>
        ''' IFCAttributeIndex pairs with IFCEntityIndex. For example,
        ''' IFCEntityIndex.IfcTrapeziumProfileDef &amp; ".YDim" equals IfcTrapeziumProfileDef_YDim.
        ''' </summary>
        Public Const IfcTransformerType_PredefinedType As String = "IFC4:IfcTransformerType.PredefinedType"
        Public Const IfcTransportElement_PredefinedType As String = "IFC4:IfcTransportElement.PredefinedType"
        Public Const IfcTransportElementType_PredefinedType As String = "IFC4:IfcTransportElementType.PredefinedType"
        Public Const IfcTrapeziumProfileDef_BottomXDim As String = "IFC4:IfcTrapeziumProfileDef.BottomXDim"
        Public Const IfcTrapeziumProfileDef_TopXDim As String = "IFC4:IfcTrapeziumProfileDef.TopXDim"
        Public Const IfcTrapeziumProfileDef_TopXOffset As String = "IFC4:IfcTrapeziumProfileDef.TopXOffset"
        Public Const IfcTrapeziumProfileDef_YDim As String = "IFC4:IfcTrapeziumProfileDef.YDim"
        ''' <summary>
        ''' BasisCurve, MasterRepresentation and SenseAgreement belong to IfcTrimmedCurve.
        ''' </summary>
        Public Const IfcTrimmedCurve_BasisCurve As String = "IFC4:IfcTrimmedCurve.BasisCurve"
        Public Const IfcTrimmedCurve_MasterRepresentation As String = "IFC4:IfcTrimmedCurve.MasterRepresentation"
        Public Const IfcTrimmedCurve_SenseAgreement As String = "IFC4:IfcTrimmedCurve.SenseAgreement"
        ''' <summary>
        ''' The T-shape profile has separate flange and web keys for edge radius and slope, unlike
        ''' AttributeCode's single U-shape EdgeRadius.
        ''' </summary>
        Public Const IfcTShapeProfileDef_Depth As String = "IFC4:IfcTShapeProfileDef.Depth"
        Public Const IfcTShapeProfileDef_FilletRadius As String = "IFC4:IfcTShapeProfileDef.FilletRadius"
        Public Const IfcTShapeProfileDef_FlangeEdgeRadius As String = "IFC4:IfcTShapeProfileDef.FlangeEdgeRadius"
        Public Const IfcTShapeProfileDef_FlangeSlope As String = "IFC4:IfcTShapeProfileDef.FlangeSlope"
        Public Const IfcTShapeProfileDef_FlangeThickness As String = "IFC4:IfcTShapeProfileDef.FlangeThickness"
        Public Const IfcTShapeProfileDef_FlangeWidth As String = "IFC4:IfcTShapeProfileDef.FlangeWidth"
        Public Const IfcTShapeProfileDef_WebEdgeRadius As String = "IFC4:IfcTShapeProfileDef.WebEdgeRadius"
        Public Const IfcTShapeProfileDef_WebSlope As String = "IFC4:IfcTShapeProfileDef.WebSlope"
        Public Const IfcTShapeProfileDef_WebThickness As String = "IFC4:IfcTShapeProfileDef.WebThickness"
        Public Const IfcTubeBundle_PredefinedType As String = "IFC4:IfcTubeBundle.PredefinedType"
        Public Const IfcTubeBundleType_PredefinedType As String = "IFC4:IfcTubeBundleType.PredefinedType"
        ''' <summary>
        ''' ApplicableOccurrence and HasPropertySets belong to IfcTypeObject. The IfcTypeProcess
        ''' keys below have no table key in IFCEntityIndex.
        ''' </summary>
        Public Const IfcTypeObject_ApplicableOccurrence As String = "IFC4:IfcTypeObject.ApplicableOccurrence"
        Public Const IfcTypeObject_HasPropertySets As String = "IFC4:IfcTypeObject.HasPropertySets"
        Public Const IfcTypeProcess_Identification As String = "IFC4:IfcTypeProcess.Identification"
        Public Const IfcTypeProcess_LongDescription As String = "IFC4:IfcTypeProcess.LongDescription"
        Public Const IfcTypeProcess_ProcessType As String = "IFC4:IfcTypeProcess.ProcessType"
    End Class

    Partial Public Class IFCConstants
        ''' <summary>
        ''' IFCConstants holds relationship table keys only, with no column keys.
        ''' </summary>
        Public Const IFCRELDEFINESBYTYPE As String = "IFC4:IfcRelDefinesByType"
        Public Const IFCRELFILLSELEMENT As String = "IFC4:IfcRelFillsElement"
        Public Const IFCRELFLOWCONTROLELEMENTS As String = "IFC4:IfcRelFlowControlElements"
        Public Const IFCRELINTERFERESELEMENTS As String = "IFC4:IfcRelInterferesElements"
        Public Const IFCRELNESTS As String = "IFC4:IfcRelNests"
        Public Const IFCRELPROJECTSELEMENT As String = "IFC4:IfcRelProjectsElement"
        Public Const IFCRELREFERENCEDINSPATIALSTRUCTURE As String = "IFC4:IfcRelReferencedInSpatialStructure"
        Public Const IFCRELSEQUENCE As String = "IFC4:IfcRelSequence"
    End Class

    Partial Public Class IFCEntityIndex
        ''' <summary>
        ''' IFCEntityIndex holds the table keys whose columns IFCAttributeIndex lists.
        ''' </summary>
        Public Const IfcTransformerType As String = "IFC4:IfcTransformerType"
        Public Const IfcTransportElement As String = "IFC4:IfcTransportElement"
        Public Const IfcTransportElementType As String = "IFC4:IfcTransportElementType"
        Public Const IfcTrapeziumProfileDef As String = "IFC4:IfcTrapeziumProfileDef"
        ''' <summary>
        ''' IfcTriangulatedFaceSet has no key in IFCAttributeIndex. Its Coordinates column key in
        ''' IfcTableD is keyed under IfcTessellatedFaceSet, so IfcTriangulatedFaceSet &amp;
        ''' ".Coordinates" matches no constant.
        ''' </summary>
        Public Const IfcTriangulatedFaceSet As String = "IFC4:IfcTriangulatedFaceSet"
        Public Const IfcTrimmedCurve As String = "IFC4:IfcTrimmedCurve"
        Public Const IfcTShapeProfileDef As String = "IFC4:IfcTShapeProfileDef"
        Public Const IfcTubeBundle As String = "IFC4:IfcTubeBundle"
        Public Const IfcTubeBundleType As String = "IFC4:IfcTubeBundleType"
        Public Const IfcTypeObject As String = "IFC4:IfcTypeObject"
    End Class

    Partial Public Class IfcTableD
        ''' <summary>
        ''' IfcTableD uses upper-case names, with underscores between words. For example, TENDON
        ''' &amp; ".PreStress" equals TENDON_PRE_STRESS.
        ''' </summary>
        Public Const TENDON As String = "IFC4:IfcTendon"
        Public Const TENDON_ANCHORAGE_SLIP As String = "IFC4:IfcTendon.AnchorageSlip"
        Public Const TENDON_CROSS_SECTION_AREA As String = "IFC4:IfcTendon.CrossSectionArea"
        Public Const TENDON_FRICTION_COEFFICIENT As String = "IFC4:IfcTendon.FrictionCoefficient"
        Public Const TENDON_MIN_CURVATURE_RADIUS As String = "IFC4:IfcTendon.MinCurvatureRadius"
        Public Const TENDON_NOMINAL_DIAMETER As String = "IFC4:IfcTendon.NominalDiameter"
        Public Const TENDON_PRE_STRESS As String = "IFC4:IfcTendon.PreStress"
        Public Const TENDON_PREDEFINED_TYPE As String = "IFC4:IfcTendon.PredefinedType"
        Public Const TENDON_TENSION_FORCE As String = "IFC4:IfcTendon.TensionForce"
        ''' <summary>
        ''' IfcTendonAnchor and IfcTendonAnchorType each carry their own PredefinedType key.
        ''' </summary>
        Public Const TENDONANCHOR As String = "IFC4:IfcTendonAnchor"
        Public Const TENDONANCHOR_PREDEFINED_TYPE As String = "IFC4:IfcTendonAnchor.PredefinedType"
        Public Const TENDONANCHORTYPE As String = "IFC4:IfcTendonAnchorType"
        Public Const TENDONANCHORTYPE_PREDEFINED_TYPE As String = "IFC4:IfcTendonAnchorType.PredefinedType"
        ''' <summary>
        ''' NominalDiameter and CrossSectionArea appear under both IfcTendon and IfcTendonType as
        ''' distinct keys.
        ''' </summary>
        Public Const TENDONTYPE As String = "IFC4:IfcTendonType"
        Public Const TENDONTYPE_CROSS_SECTION_AREA As String = "IFC4:IfcTendonType.CrossSectionArea"
        Public Const TENDONTYPE_NOMINAL_DIAMETER As String = "IFC4:IfcTendonType.NominalDiameter"
        Public Const TENDONTYPE_PREDEFINED_TYPE As String = "IFC4:IfcTendonType.PredefinedType"
        Public Const TENDONTYPE_SHEETH_DIAMETER As String = "IFC4:IfcTendonType.SheethDiameter"
        ''' <summary>
        ''' The three TESSELLATEDFACESET keys have no table key in this class.
        ''' </summary>
        Public Const TESSELLATEDFACESET_CLOSED As String = "IFC4:IfcTessellatedFaceSet.Closed"
        Public Const TESSELLATEDFACESET_COORDINATES As String = "IFC4:IfcTessellatedFaceSet.Coordinates"
        Public Const TESSELLATEDFACESET_NORMALS As String = "IFC4:IfcTessellatedFaceSet.Normals"
        ''' <summary>
        ''' Literal, Path and Placement are keyed under IfcTextLiteral. IfcTextLiteralWithExtent has
        ''' only BoxAlignment and Extent of its own.
        ''' </summary>
        Public Const TEXTLITERAL As String = "IFC4:IfcTextLiteral"
        Public Const TEXTLITERAL_LITERAL As String = "IFC4:IfcTextLiteral.Literal"
        Public Const TEXTLITERAL_PATH As String = "IFC4:IfcTextLiteral.Path"
        Public Const TEXTLITERAL_PLACEMENT As String = "IFC4:IfcTextLiteral.Placement"
        Public Const TEXTLITERALWITHEXTENT As String = "IFC4:IfcTextLiteralWithExtent"
        Public Const TEXTLITERALWITHEXTENT_BOX_ALIGNMENT As String = "IFC4:IfcTextLiteralWithExtent.BoxAlignment"
        Public Const TEXTLITERALWITHEXTENT_EXTENT As String = "IFC4:IfcTextLiteralWithExtent.Extent"
        ''' <summary>
        ''' IfcTextStyle has four column keys, including TextStyle, whose attribute name repeats the
        ''' entity's.
        ''' </summary>
        Public Const TEXTSTYLE As String = "IFC4:IfcTextStyle"
        Public Const TEXTSTYLE_MODEL_OR_DRAUGHTING As String = "IFC4:IfcTextStyle.ModelOrDraughting"
        Public Const TEXTSTYLE_TEXT_CHARACTER_APPEARANCE As String = "IFC4:IfcTextStyle.TextCharacterAppearance"
        Public Const TEXTSTYLE_TEXT_FONT_STYLE As String = "IFC4:IfcTextStyle.TextFontStyle"
        Public Const TEXTSTYLE_TEXT_STYLE As String = "IFC4:IfcTextStyle.TextStyle"
        ''' <summary>
        ''' FontStyle, FontVariant and FontWeight belong to IfcTextStyleFontModel.
        ''' </summary>
        Public Const TEXTSTYLEFONTMODEL As String = "IFC4:IfcTextStyleFontModel"
        Public Const TEXTSTYLEFONTMODEL_FONT_STYLE As String = "IFC4:IfcTextStyleFontModel.FontStyle"
        Public Const TEXTSTYLEFONTMODEL_FONT_VARIANT As String = "IFC4:IfcTextStyleFontModel.FontVariant"
        Public Const TEXTSTYLEFONTMODEL_FONT_WEIGHT As String = "IFC4:IfcTextStyleFontModel.FontWeight"
    End Class

    Partial Public Class IfcTables
        ''' <summary>
        ''' These names are lower case, but VB identifiers ignore case, so
        ''' IfcTables.IfcReinforcingBar reaches this constant. A second constant differing only in
        ''' case would be a duplicate declaration.
        ''' </summary>
        Public Const ifcreinforcingbar As String = "IFC4:IfcReinforcingBar"
        Public Const ifcreinforcingbartype As String = "IFC4:IfcReinforcingBarType"
        Public Const ifcreinforcingmesh As String = "IFC4:IfcReinforcingMesh"
        Public Const ifcreinforcingmeshtype As String = "IFC4:IfcReinforcingMeshType"
        ''' <summary>
        ''' ifcrelaggregates is a relationship table key with no column key beside it.
        ''' </summary>
        Public Const ifcrelaggregates As String = "IFC4:IfcRelAggregates"
    End Class

    Partial Public Class KEYS
        ''' <summary>
        ''' KEYS nests column and table keys, reached as KEYS.COLUMN_NAMES.RELATING_SPACE.
        ''' RELATED_COVERINGS and RELATING_SPACE both belong to IfcRelCoversSpaces.
        ''' </summary>
        Public Class COLUMN_NAMES
            Public Const RELATED_COVERINGS As String = "IFC4:IfcRelCoversSpaces.RelatedCoverings"
            Public Const RELATED_DEFINITIONS As String = "IFC4:IfcRelDeclares.RelatedDefinitions"
            Public Const RELATED_ELEMENTS As String = "IFC4:IfcRelContainedInSpatialStructure.RelatedElements"
            ''' <summary>
            ''' This RelatedObjects is keyed under IfcRelDefinesByObject. It differs from
            ''' Ifc4Ids.RelatedObjects, "IFC4:IfcRelAssigns.RelatedObjects".
            ''' </summary>
            Public Const RELATED_OBJECTS As String = "IFC4:IfcRelDefinesByObject.RelatedObjects"
            Public Const RELATED_PROPERTY_SETS As String = "IFC4:IfcRelDefinesByTemplate.RelatedPropertySets"
            ''' <summary>
            ''' RelatingBuildingElement is the one key under IfcRelCoversBldgElements here.
            ''' </summary>
            Public Const RELATING_BUILDING_ELEMENT As String = "IFC4:IfcRelCoversBldgElements.RelatingBuildingElement"
            Public Const RELATING_CONTEXT As String = "IFC4:IfcRelDeclares.RelatingContext"
            Public Const RELATING_OBJECT As String = "IFC4:IfcRelDefinesByObject.RelatingObject"
            Public Const RELATING_SPACE As String = "IFC4:IfcRelCoversSpaces.RelatingSpace"
            Public Const RELATING_STRUCTURE As String = "IFC4:IfcRelContainedInSpatialStructure.RelatingStructure"
            Public Const RELATING_TEMPLATE As String = "IFC4:IfcRelDefinesByTemplate.RelatingTemplate"
        End Class
        Public Class TABLE_NAMES
            Public Const IFC_REL_CONTAINED_IN_SPATIAL_STRUCTURE As String = "IFC4:IfcRelContainedInSpatialStructure"
            Public Const IFC_REL_COVERS_BLDG_ELEMENTS As String = "IFC4:IfcRelCoversBldgElements"
            Public Const IFC_REL_COVERS_SPACES As String = "IFC4:IfcRelCoversSpaces"
            Public Const IFC_REL_DECLARES As String = "IFC4:IfcRelDeclares"
            Public Const IFC_REL_DEFINES_BY_OBJECT As String = "IFC4:IfcRelDefinesByObject"
            ''' <summary>
            ''' IFC_REL_DEFINES_BY_PROPERTIES has no column key in COLUMN_NAMES.
            ''' </summary>
            Public Const IFC_REL_DEFINES_BY_PROPERTIES As String = "IFC4:IfcRelDefinesByProperties"
            Public Const IFC_REL_DEFINES_BY_TEMPLATE As String = "IFC4:IfcRelDefinesByTemplate"
        End Class
    End Class

    Partial Public Class LANG
        ''' <summary>
        ''' LANG holds table keys only, named ID_TABLE_ plus the upper-cased entity. Several are the
        ''' prefixed counterparts of ATTR's keys.
        ''' </summary>
        Public Const ID_TABLE_IFCBUILDINGELEMENTPROXYTYPE As String = "IFC4:IfcBuildingElementProxyType"
        Public Const ID_TABLE_IFCBUILDINGSTOREY As String = "IFC4:IfcBuildingStorey"
        Public Const ID_TABLE_IFCBUILDINGSYSTEM As String = "IFC4:IfcBuildingSystem"
        Public Const ID_TABLE_IFCBURNER As String = "IFC4:IfcBurner"
        Public Const ID_TABLE_IFCBURNERTYPE As String = "IFC4:IfcBurnerType"
        Public Const ID_TABLE_IFCCABLECARRIERFITTING As String = "IFC4:IfcCableCarrierFitting"
        Public Const ID_TABLE_IFCCABLECARRIERFITTINGTYPE As String = "IFC4:IfcCableCarrierFittingType"
        Public Const ID_TABLE_IFCCABLECARRIERSEGMENT As String = "IFC4:IfcCableCarrierSegment"
        Public Const ID_TABLE_IFCCABLECARRIERSEGMENTTYPE As String = "IFC4:IfcCableCarrierSegmentType"
        Public Const ID_TABLE_IFCCABLEFITTING As String = "IFC4:IfcCableFitting"
        Public Const ID_TABLE_IFCCABLEFITTINGTYPE As String = "IFC4:IfcCableFittingType"
        Public Const ID_TABLE_IFCCABLESEGMENT As String = "IFC4:IfcCableSegment"
        Public Const ID_TABLE_IFCCABLESEGMENTTYPE As String = "IFC4:IfcCableSegmentType"
        Public Const ID_TABLE_IFCCARTESIANPOINT As String = "IFC4:IfcCartesianPoint"
        Public Const ID_TABLE_IFCCARTESIANPOINTLIST2D As String = "IFC4:IfcCartesianPointList2D"
        Public Const ID_TABLE_IFCCARTESIANPOINTLIST3D As String = "IFC4:IfcCartesianPointList3D"
    End Class

    Partial Public Class ModelSchema
        ''' <summary>
        ''' ModelSchema runs entity and attribute together. For example, IfcPhysicalComplexQuantity
        ''' &amp; ".Usage" equals IfcPhysicalComplexQuantityUsage.
        ''' </summary>
        Public Const IfcPhysicalComplexQuantity As String = "IFC4:IfcPhysicalComplexQuantity"
        Public Const IfcPhysicalComplexQuantityDiscrimination As String = "IFC4:IfcPhysicalComplexQuantity.Discrimination"
        Public Const IfcPhysicalComplexQuantityQuality As String = "IFC4:IfcPhysicalComplexQuantity.Quality"
        Public Const IfcPhysicalComplexQuantityUsage As String = "IFC4:IfcPhysicalComplexQuantity.Usage"
        ''' <summary>
        ''' Description, Name and PartOfComplex are keyed under IfcPhysicalQuantity, and Unit under
        ''' IfcPhysicalSimpleQuantity. Neither of those entities has a table key in ModelSchema.
        ''' </summary>
        Public Const IfcPhysicalQuantityDescription As String = "IFC4:IfcPhysicalQuantity.Description"
        Public Const IfcPhysicalQuantityName As String = "IFC4:IfcPhysicalQuantity.Name"
        Public Const IfcPhysicalQuantityPartOfComplex As String = "IFC4:IfcPhysicalQuantity.PartOfComplex"
        Public Const IfcPhysicalSimpleQuantityUnit As String = "IFC4:IfcPhysicalSimpleQuantity.Unit"
        ''' <summary>
        ''' IFC2X3 counterparts of these pile keys are in Models.IFC.IfcPile.
        ''' </summary>
        Public Const IfcPile As String = "IFC4:IfcPile"
        Public Const IfcPileConstructionType As String = "IFC4:IfcPile.ConstructionType"
        Public Const IfcPilePredefinedType As String = "IFC4:IfcPile.PredefinedType"
        Public Const IfcPileType As String = "IFC4:IfcPileType"
        Public Const IfcPileTypePredefinedType As String = "IFC4:IfcPileType.PredefinedType"
        ''' <summary>
        ''' Pipe fittings and segments each have separate occurrence and type tables with their own
        ''' PredefinedType keys.
        ''' </summary>
        Public Const IfcPipeFitting As String = "IFC4:IfcPipeFitting"
        Public Const IfcPipeFittingPredefinedType As String = "IFC4:IfcPipeFitting.PredefinedType"
        Public Const IfcPipeFittingType As String = "IFC4:IfcPipeFittingType"
        Public Const IfcPipeFittingTypePredefinedType As String = "IFC4:IfcPipeFittingType.PredefinedType"
        Public Const IfcPipeSegment As String = "IFC4:IfcPipeSegment"
        Public Const IfcPipeSegmentPredefinedType As String = "IFC4:IfcPipeSegment.PredefinedType"
        Public Const IfcPipeSegmentType As String = "IFC4:IfcPipeSegmentType"
        Public Const IfcPipeSegmentTypePredefinedType As String = "IFC4:IfcPipeSegmentType.PredefinedType"
        ''' <summary>
        ''' ColourComponents, Height and Width belong to IfcPixelTexture.
        ''' </summary>
        Public Const IfcPixelTexture As String = "IFC4:IfcPixelTexture"
        Public Const IfcPixelTextureColourComponents As String = "IFC4:IfcPixelTexture.ColourComponents"
        Public Const IfcPixelTextureHeight As String = "IFC4:IfcPixelTexture.Height"
        Public Const IfcPixelTextureWidth As String = "IFC4:IfcPixelTexture.Width"
        ''' <summary>
        ''' Location is keyed under IfcPlacement, which has no table key here, so IfcPlanarBox &amp;
        ''' ".Location" matches no constant.
        ''' </summary>
        Public Const IfcPlacementLocation As String = "IFC4:IfcPlacement.Location"
        Public Const IfcPlanarBox As String = "IFC4:IfcPlanarBox"
        Public Const IfcPlanarBoxPlacement As String = "IFC4:IfcPlanarBox.Placement"
        ''' <summary>
        ''' SizeInX and SizeInY are keyed under IfcPlanarExtent. IfcPlanarBox has only Placement of
        ''' its own.
        ''' </summary>
        Public Const IfcPlanarExtent As String = "IFC4:IfcPlanarExtent"
        Public Const IfcPlanarExtentSizeInX As String = "IFC4:IfcPlanarExtent.SizeInX"
        Public Const IfcPlanarExtentSizeInY As String = "IFC4:IfcPlanarExtent.SizeInY"
        ''' <summary>
        ''' IfcPlane has no column key in ModelSchema.
        ''' </summary>
        Public Const IfcPlane As String = "IFC4:IfcPlane"
    End Class

    Partial Public Class Resource
        ''' <summary>
        ''' Resource lists table keys, then short column keys that hide their entity. This
        ''' Description is IfcActorRole's, so Resource.IfcActorRole &amp; ".Description" equals it.
        ''' </summary>
        Public Const Description As String = "IFC4:IfcActorRole.Description"
        Public Const IfcActionRequest As String = "IFC4:IfcActionRequest"
        Public Const IfcActor As String = "IFC4:IfcActor"
        Public Const IfcActorRole As String = "IFC4:IfcActorRole"
        Public Const IfcActuator As String = "IFC4:IfcActuator"
        Public Const IfcActuatorType As String = "IFC4:IfcActuatorType"
        Public Const IfcAdvancedBrep As String = "IFC4:IfcAdvancedBrep"
        Public Const IfcAdvancedBrepWithVoids As String = "IFC4:IfcAdvancedBrepWithVoids"
        Public Const IfcAdvancedFace As String = "IFC4:IfcAdvancedFace"
        Public Const IfcAirTerminal As String = "IFC4:IfcAirTerminal"
        Public Const IfcAirTerminalBox As String = "IFC4:IfcAirTerminalBox"
        Public Const IfcAirTerminalBoxType As String = "IFC4:IfcAirTerminalBoxType"
        Public Const IfcAirTerminalType As String = "IFC4:IfcAirTerminalType"
        Public Const IfcAirToAirHeatRecovery As String = "IFC4:IfcAirToAirHeatRecovery"
        Public Const IfcAirToAirHeatRecoveryType As String = "IFC4:IfcAirToAirHeatRecoveryType"
        ''' <summary>
        ''' LongDescription is keyed under IfcResource, which has no table key in this class.
        ''' </summary>
        Public Const LongDescription As String = "IFC4:IfcResource.LongDescription"
        ''' <summary>
        ''' PredefinedType and Status both belong to IfcActionRequest only.
        ''' </summary>
        Public Const PredefinedType As String = "IFC4:IfcActionRequest.PredefinedType"
        ''' <summary>
        ''' Purpose and UserDefinedPurpose are keyed under IfcAddress, which has no table key here.
        ''' </summary>
        Public Const Purpose As String = "IFC4:IfcAddress.Purpose"
        Public Const Role As String = "IFC4:IfcActorRole.Role"
        Public Const Status As String = "IFC4:IfcActionRequest.Status"
        Public Const TheActor As String = "IFC4:IfcActor.TheActor"
        Public Const UserDefinedPurpose As String = "IFC4:IfcAddress.UserDefinedPurpose"
        Public Const UserDefinedRole As String = "IFC4:IfcActorRole.UserDefinedRole"
        ''' <summary>
        ''' Voids belongs to IfcAdvancedBrepWithVoids.
        ''' </summary>
        Public Const Voids As String = "IFC4:IfcAdvancedBrepWithVoids.Voids"
    End Class

    Partial Public Class SchemaInfo
        ''' <summary>
        ''' Column keys are reached as
        ''' SchemaInfo.IFC4SchemaInfo.Attributes.IfcVertexLoop.LoopVertex. Table keys sit beside
        ''' IFC4SchemaInfo, as SchemaInfo.TableName.IfcVertexLoop.
        ''' </summary>
        Public Class IFC4SchemaInfo
            Public Class Attributes
                Public Class IfcVertexLoop
                    Public Const LoopVertex As String = "IFC4:IfcVertexLoop.LoopVertex"
                End Class
                Public Class IfcVertexPoint
                    Public Const VertexGeometry As String = "IFC4:IfcVertexPoint.VertexGeometry"
                End Class
                ''' <summary>
                ''' IfcVibrationIsolator and IfcVibrationIsolatorType each get their own
                ''' PredefinedType key.
                ''' </summary>
                Public Class IfcVibrationIsolator
                    Public Const PredefinedType As String = "IFC4:IfcVibrationIsolator.PredefinedType"
                End Class
                Public Class IfcVibrationIsolatorType
                    Public Const PredefinedType As String = "IFC4:IfcVibrationIsolatorType.PredefinedType"
                End Class
                ''' <summary>
                ''' IntersectingAxes and OffsetDistances belong to IfcVirtualGridIntersection.
                ''' TableName.IfcVirtualElement has no Attributes class.
                ''' </summary>
                Public Class IfcVirtualGridIntersection
                    Public Const IntersectingAxes As String = "IFC4:IfcVirtualGridIntersection.IntersectingAxes"
                    Public Const OffsetDistances As String = "IFC4:IfcVirtualGridIntersection.OffsetDistances"
                End Class
                Public Class IfcVoidingFeature
                    Public Const PredefinedType As String = "IFC4:IfcVoidingFeature.PredefinedType"
                End Class
                ''' <summary>
                ''' TableName lists IfcWallElementedCase and IfcWallStandardCase without Attributes
                ''' classes. TableName.IfcWallStandardCase &amp; ".PredefinedType" matches no
                ''' constant here.
                ''' </summary>
                Public Class IfcWall
                    Public Const PredefinedType As String = "IFC4:IfcWall.PredefinedType"
                End Class
                Public Class IfcWallType
                    Public Const PredefinedType As String = "IFC4:IfcWallType.PredefinedType"
                End Class
                Public Class IfcWasteTerminal
                    Public Const PredefinedType As String = "IFC4:IfcWasteTerminal.PredefinedType"
                End Class
                Public Class IfcWasteTerminalType
                    Public Const PredefinedType As String = "IFC4:IfcWasteTerminalType.PredefinedType"
                End Class
                ''' <summary>
                ''' IfcWindow has five column keys, including PartitioningType and its user-defined
                ''' form.
                ''' </summary>
                Public Class IfcWindow
                    Public Const OverallHeight As String = "IFC4:IfcWindow.OverallHeight"
                    Public Const OverallWidth As String = "IFC4:IfcWindow.OverallWidth"
                    Public Const PartitioningType As String = "IFC4:IfcWindow.PartitioningType"
                    Public Const PredefinedType As String = "IFC4:IfcWindow.PredefinedType"
                    Public Const UserDefinedPartitioningType As String = "IFC4:IfcWindow.UserDefinedPartitioningType"
                End Class
            End Class
        End Class
        ''' <summary>
        ''' TableName holds the table keys for the Attributes classes, plus IfcVirtualElement,
        ''' IfcWallElementedCase and IfcWallStandardCase.
        ''' </summary>
        Public Class TableName
            Public Const IfcVertexLoop As String = "IFC4:IfcVertexLoop"
            Public Const IfcVertexPoint As String = "IFC4:IfcVertexPoint"
            Public Const IfcVibrationIsolator As String = "IFC4:IfcVibrationIsolator"
            Public Const IfcVibrationIsolatorType As String = "IFC4:IfcVibrationIsolatorType"
            Public Const IfcVirtualElement As String = "IFC4:IfcVirtualElement"
            Public Const IfcVirtualGridIntersection As String = "IFC4:IfcVirtualGridIntersection"
            Public Const IfcVoidingFeature As String = "IFC4:IfcVoidingFeature"
            Public Const IfcWall As String = "IFC4:IfcWall"
            Public Const IfcWallElementedCase As String = "IFC4:IfcWallElementedCase"
            Public Const IfcWallStandardCase As String = "IFC4:IfcWallStandardCase"
            Public Const IfcWallType As String = "IFC4:IfcWallType"
            Public Const IfcWasteTerminal As String = "IFC4:IfcWasteTerminal"
            Public Const IfcWasteTerminalType As String = "IFC4:IfcWasteTerminalType"
            Public Const IfcWindow As String = "IFC4:IfcWindow"
        End Class
    End Class

    Partial Public Class TableIds
        ''' <summary>
        ''' TableIds holds the table keys for FieldIds' nested classes. IfcProject and
        ''' IfcProjectLibrary have no FieldIds class.
        ''' </summary>
        Public Const IfcProject As String = "IFC4:IfcProject"
        Public Const IfcProjectedCRS As String = "IFC4:IfcProjectedCRS"
        Public Const IfcProjectionElement As String = "IFC4:IfcProjectionElement"
        Public Const IfcProjectLibrary As String = "IFC4:IfcProjectLibrary"
        Public Const IfcProjectOrder As String = "IFC4:IfcProjectOrder"
        Public Const IfcPropertyBoundedValue As String = "IFC4:IfcPropertyBoundedValue"
        Public Const IfcPropertyDependencyRelationship As String = "IFC4:IfcPropertyDependencyRelationship"
        Public Const IfcPropertyEnumeratedValue As String = "IFC4:IfcPropertyEnumeratedValue"
        Public Const IfcPropertyEnumeration As String = "IFC4:IfcPropertyEnumeration"
        Public Const IfcPropertyListValue As String = "IFC4:IfcPropertyListValue"
        Public Const IfcPropertyReferenceValue As String = "IFC4:IfcPropertyReferenceValue"
        Public Const IfcPropertySet As String = "IFC4:IfcPropertySet"
    End Class

    Partial Public Class TableNames
        ''' <summary>
        ''' TableNames is yet another table-key class, distinct from Ifc4TableNames and
        ''' Ifc4_TableNames, with no column keys.
        ''' </summary>
        Public Const IfcRoof As String = "IFC4:IfcRoof"
        Public Const IfcRoofType As String = "IFC4:IfcRoofType"
        Public Const IfcRoundedRectangleProfileDef As String = "IFC4:IfcRoundedRectangleProfileDef"
        Public Const IfcSanitaryTerminal As String = "IFC4:IfcSanitaryTerminal"
        Public Const IfcSanitaryTerminalType As String = "IFC4:IfcSanitaryTerminalType"
        Public Const IfcSectionedSpine As String = "IFC4:IfcSectionedSpine"
        Public Const IfcSectionProperties As String = "IFC4:IfcSectionProperties"
        Public Const IfcSectionReinforcementProperties As String = "IFC4:IfcSectionReinforcementProperties"
    End Class

End Namespace

Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.Models.IFC

    Partial Public Class IfcPermeableCoveringProperties
        ''' <summary>
        ''' Every key in this namespace is an IFC2X3 key, reached from the Ifc4 namespace as
        ''' Models.IFC.IfcPermeableCoveringProperties. TABELNAME &amp; ".OperationType" equals
        ''' OperationTypeAttributeName.
        ''' </summary>
        Public Const OperationTypeAttributeName As String = "IFC2X3:IfcPermeableCoveringProperties.OperationType"
        Public Const PanelPositionAttributeName As String = "IFC2X3:IfcPermeableCoveringProperties.PanelPosition"
        Public Const ShapeAspectStyleAttributeName As String = "IFC2X3:IfcPermeableCoveringProperties.ShapeAspectStyle"
        ''' <summary>
        ''' This differs from Ifc4TableNames.IfcPermeableCoveringProperties only in its schema
        ''' prefix, so the two never compare equal.
        ''' </summary>
        Public Const TABELNAME As String = "IFC2X3:IfcPermeableCoveringProperties"
    End Class

    Partial Public Class IfcPermit
        ''' <summary>
        ''' PermitID has no IFC4 counterpart among the permit keys.
        ''' </summary>
        Public Const PermitIDAttributeName As String = "IFC2X3:IfcPermit.PermitID"
        Public Const TABELNAME As String = "IFC2X3:IfcPermit"
    End Class

    Partial Public Class IfcPerson
        ''' <summary>
        ''' TABELNAME &amp; ".Addresses" equals AddressesAttributeName. IdAttributeName uses Id, not
        ''' Identification.
        ''' </summary>
        Public Const AddressesAttributeName As String = "IFC2X3:IfcPerson.Addresses"
        Public Const FamilyNameAttributeName As String = "IFC2X3:IfcPerson.FamilyName"
        Public Const GivenNameAttributeName As String = "IFC2X3:IfcPerson.GivenName"
        Public Const IdAttributeName As String = "IFC2X3:IfcPerson.Id"
        Public Const RolesAttributeName As String = "IFC2X3:IfcPerson.Roles"
        Public Const TABELNAME As String = "IFC2X3:IfcPerson"
    End Class

    Partial Public Class IfcPersonAndOrganization
        ''' <summary>
        ''' Roles, TheOrganization and ThePerson mirror the IFC4 keys in Ifc4TableFields but carry
        ''' the IFC2X3 prefix.
        ''' </summary>
        Public Const RolesAttributeName As String = "IFC2X3:IfcPersonAndOrganization.Roles"
        Public Const TABELNAME As String = "IFC2X3:IfcPersonAndOrganization"
        Public Const TheOrganizationAttributeName As String = "IFC2X3:IfcPersonAndOrganization.TheOrganization"
        Public Const ThePersonAttributeName As String = "IFC2X3:IfcPersonAndOrganization.ThePerson"
    End Class

    Partial Public Class IfcPhysicalComplexQuantity
        ''' <summary>
        ''' HasQuantities appears only here. ModelSchema has no IFC4 key for it.
        ''' </summary>
        Public Const DiscriminationAttributeName As String = "IFC2X3:IfcPhysicalComplexQuantity.Discrimination"
        Public Const HasQuantitiesAttributeName As String = "IFC2X3:IfcPhysicalComplexQuantity.HasQuantities"
        Public Const QualityAttributeName As String = "IFC2X3:IfcPhysicalComplexQuantity.Quality"
        Public Const TABELNAME As String = "IFC2X3:IfcPhysicalComplexQuantity"
        Public Const UsageAttributeName As String = "IFC2X3:IfcPhysicalComplexQuantity.Usage"
    End Class

    Partial Public Class IfcPhysicalQuantity
        ''' <summary>
        ''' IfcPhysicalQuantity has no TABELNAME, only column keys.
        ''' </summary>
        Public Const DescriptionAttributeName As String = "IFC2X3:IfcPhysicalQuantity.Description"
        Public Const NameAttributeName As String = "IFC2X3:IfcPhysicalQuantity.Name"
    End Class

    Partial Public Class IfcPhysicalSimpleQuantity
        ''' <summary>
        ''' IfcPhysicalSimpleQuantity likewise holds a column key without a TABELNAME.
        ''' </summary>
        Public Const UnitAttributeName As String = "IFC2X3:IfcPhysicalSimpleQuantity.Unit"
    End Class

    Partial Public Class IfcPile
        ''' <summary>
        ''' TABELNAME &amp; ".PredefinedType" equals PredefinedTypeAttributeName.
        ''' </summary>
        Public Const ConstructionTypeAttributeName As String = "IFC2X3:IfcPile.ConstructionType"
        Public Const PredefinedTypeAttributeName As String = "IFC2X3:IfcPile.PredefinedType"
        Public Const TABELNAME As String = "IFC2X3:IfcPile"
    End Class

    Partial Public Class IfcPipeFittingType
        ''' <summary>
        ''' The pipe fitting type and pipe segment type each pair one PredefinedType key with its
        ''' TABELNAME.
        ''' </summary>
        Public Const PredefinedTypeAttributeName As String = "IFC2X3:IfcPipeFittingType.PredefinedType"
        Public Const TABELNAME As String = "IFC2X3:IfcPipeFittingType"
    End Class

    Partial Public Class IfcPipeSegmentType
        Public Const PredefinedTypeAttributeName As String = "IFC2X3:IfcPipeSegmentType.PredefinedType"
        Public Const TABELNAME As String = "IFC2X3:IfcPipeSegmentType"
    End Class

End Namespace
