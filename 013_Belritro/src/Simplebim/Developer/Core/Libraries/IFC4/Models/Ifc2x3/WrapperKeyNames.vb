Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    ' Table and attribute keys the wrappers below read under names of their own, written from
    ' those wrappers: a name read in a model constructor or as a table key holds the entity key,
    ' one read in a property holds that property's attribute key.

    Partial Public Class IfcAnnotationSurface
        ''' <summary>
        ''' Entity key for IfcAnnotationSurface: the schema prefix IFC2X3, a colon, then the entity
        ''' name with the schema's casing. In this class the CST_ prefix marks the entity key, while
        ''' its attribute keys use IFCAS_.
        ''' </summary>
        Private Const CST_IfcAnnotationSurface As String = "IFC2X3:IfcAnnotationSurface"
        ''' <summary>
        ''' An attribute key is the entity key followed by a dot and the attribute name, so this
        ''' value is the entity key plus ".Item". Being Private, the name is visible in every
        ''' partial part of IfcAnnotationSurface but not in derived classes.
        ''' </summary>
        Private Const IFCAS_ITEM As String = "IFC2X3:IfcAnnotationSurface.Item"
        Private Const IFCAS_TEXTURECOORDINATES As String = "IFC2X3:IfcAnnotationSurface.TextureCoordinates"
    End Class

    Partial Public Class IfcAnnotationSurfaceOccurrence
        ''' <summary>
        ''' Each of the three occurrence classes here declares its own entity key, and their values
        ''' differ only in the entity name after the colon.
        ''' </summary>
        Private Const CST_IfcAnnotationSurfaceOccurrence As String = "IFC2X3:IfcAnnotationSurfaceOccurrence"
    End Class

    Partial Public Class IfcAnnotationSymbolOccurrence
        Private Const CST_IfcAnnotationSymbolOccurrence As String = "IFC2X3:IfcAnnotationSymbolOccurrence"
    End Class

    Partial Public Class IfcAnnotationTextOccurrence
        Private Const CST_IfcAnnotationTextOccurrence As String = "IFC2X3:IfcAnnotationTextOccurrence"
    End Class

    Partial Public Class IfcApplication
        ''' <summary>
        ''' IfcApplication pairs its entity key with four attribute keys. IFCAP_ is distinct from
        ''' the IFCAPP_ prefix of IfcApproval, though Private scope already keeps same-named
        ''' constants in different classes apart.
        ''' </summary>
        Private Const CST_IfcApplication As String = "IFC2X3:IfcApplication"
        Private Const IFCAP_APPLICATIONDEVELOPER As String = "IFC2X3:IfcApplication.ApplicationDeveloper"
        Private Const IFCAP_APPLICATIONFULLNAME As String = "IFC2X3:IfcApplication.ApplicationFullName"
        Private Const IFCAP_APPLICATIONIDENTIFIER As String = "IFC2X3:IfcApplication.ApplicationIdentifier"
        Private Const IFCAP_VERSION As String = "IFC2X3:IfcApplication.Version"
    End Class

    Partial Public Class IfcAppliedValue
        ''' <summary>
        ''' This block gives IfcAppliedValue attribute keys only, for its dates, description, name
        ''' and unit basis; no entity key is declared in it.
        ''' </summary>
        Private Const IFCAV_APPLICABLEDATE As String = "IFC2X3:IfcAppliedValue.ApplicableDate"
        Private Const IFCAV_DESCRIPTION As String = "IFC2X3:IfcAppliedValue.Description"
        Private Const IFCAV_FIXEDUNTILDATE As String = "IFC2X3:IfcAppliedValue.FixedUntilDate"
        Private Const IFCAV_NAME As String = "IFC2X3:IfcAppliedValue.Name"
        Private Const IFCAV_UNITBASIS As String = "IFC2X3:IfcAppliedValue.UnitBasis"
    End Class

    Partial Public Class IfcAppliedValueRelationship
        ''' <summary>
        ''' The Description and Name keys here and in IfcAppliedValue differ only by the entity name
        ''' before the dot, for example "IfcAppliedValueRelationship.Description" against
        ''' "IfcAppliedValue.Description".
        ''' </summary>
        Private Const CST_IfcAppliedValueRelationship As String = "IFC2X3:IfcAppliedValueRelationship"
        Private Const IFCAVRE_ARITHMETICOPERATOR As String = "IFC2X3:IfcAppliedValueRelationship.ArithmeticOperator"
        Private Const IFCAVRE_COMPONENTOFTOTAL As String = "IFC2X3:IfcAppliedValueRelationship.ComponentOfTotal"
        Private Const IFCAVRE_COMPONENTS As String = "IFC2X3:IfcAppliedValueRelationship.Components"
        Private Const IFCAVRE_DESCRIPTION As String = "IFC2X3:IfcAppliedValueRelationship.Description"
        Private Const IFCAVRE_NAME As String = "IFC2X3:IfcAppliedValueRelationship.Name"
    End Class

    Partial Public Class IfcApproval
        ''' <summary>
        ''' IfcApproval has seven attribute keys beside its entity key. Each is a full literal that
        ''' repeats the "IFC2X3:IfcApproval" head rather than joining onto another constant, so
        ''' renaming the entity means editing every value.
        ''' </summary>
        Private Const CST_IfcApproval As String = "IFC2X3:IfcApproval"
        Private Const IFCAPP_APPROVALDATETIME As String = "IFC2X3:IfcApproval.ApprovalDateTime"
        Private Const IFCAPP_APPROVALLEVEL As String = "IFC2X3:IfcApproval.ApprovalLevel"
        Private Const IFCAPP_APPROVALQUALIFIER As String = "IFC2X3:IfcApproval.ApprovalQualifier"
        Private Const IFCAPP_APPROVALSTATUS As String = "IFC2X3:IfcApproval.ApprovalStatus"
        Private Const IFCAPP_DESCRIPTION As String = "IFC2X3:IfcApproval.Description"
        Private Const IFCAPP_IDENTIFIER As String = "IFC2X3:IfcApproval.Identifier"
        Private Const IFCAPP_NAME As String = "IFC2X3:IfcApproval.Name"
    End Class

    Partial Public Class IfcApprovalActorRelationship
        ''' <summary>
        ''' In these keys "Approval" follows the dot and names an attribute. In the IfcApproval keys
        ''' it comes before the dot and names the entity.
        ''' </summary>
        Private Const CST_IfcApprovalActorRelationship As String = "IFC2X3:IfcApprovalActorRelationship"
        Private Const IFCAAR_ACTOR As String = "IFC2X3:IfcApprovalActorRelationship.Actor"
        Private Const IFCAAR_APPROVAL As String = "IFC2X3:IfcApprovalActorRelationship.Approval"
        Private Const IFCAAR_ROLE As String = "IFC2X3:IfcApprovalActorRelationship.Role"
    End Class

    Partial Public Class IfcApprovalPropertyRelationship
        ''' <summary>
        ''' From here the names take a new form: entity name, attribute name and FieldId for
        ''' attribute keys, and TableId for the entity key. The values keep the same
        ''' IFC2X3:Entity.Attribute shape, so the naming style does not change what is stored.
        ''' </summary>
        Private Const IfcApprovalPropertyRelationshipApprovalFieldId As String = "IFC2X3:IfcApprovalPropertyRelationship.Approval"
        Private Const IfcApprovalPropertyRelationshipApprovedPropertiesFieldId As String = "IFC2X3:IfcApprovalPropertyRelationship.ApprovedProperties"
        ''' <summary>
        ''' The TableId value has no dot and ends at the entity name, which is what tells a table
        ''' key from a field key in the value itself.
        ''' </summary>
        Private Const IfcApprovalPropertyRelationshipTableId As String = "IFC2X3:IfcApprovalPropertyRelationship"
    End Class

    Partial Public Class IfcApprovalRelationship
        ''' <summary>
        ''' RelatedApproval and RelatingApproval keys differ only in "Related" versus "Relating"
        ''' after the dot. Swapping the two values would swap which stored attribute each name
        ''' reaches.
        ''' </summary>
        Private Const IfcApprovalRelationshipDescriptionFieldId As String = "IFC2X3:IfcApprovalRelationship.Description"
        Private Const IfcApprovalRelationshipNameFieldId As String = "IFC2X3:IfcApprovalRelationship.Name"
        Private Const IfcApprovalRelationshipRelatedApprovalFieldId As String = "IFC2X3:IfcApprovalRelationship.RelatedApproval"
        Private Const IfcApprovalRelationshipRelatingApprovalFieldId As String = "IFC2X3:IfcApprovalRelationship.RelatingApproval"
        Private Const IfcApprovalRelationshipTableId As String = "IFC2X3:IfcApprovalRelationship"
    End Class

    Partial Public Class IfcArbitraryClosedProfileDef
        ''' <summary>
        ''' The value keeps the schema's casing, OuterCurve with a capital C, rather than any casing
        ''' taken from the constant's name.
        ''' </summary>
        Private Const IfcArbitraryClosedProfileDefOuterCurveFieldId As String = "IFC2X3:IfcArbitraryClosedProfileDef.OuterCurve"
        Private Const IfcArbitraryClosedProfileDefTableId As String = "IFC2X3:IfcArbitraryClosedProfileDef"
    End Class

    Partial Public Class IfcArbitraryOpenProfileDef
        Private Const IfcArbitraryOpenProfileDefCurveFieldId As String = "IFC2X3:IfcArbitraryOpenProfileDef.Curve"
        Private Const IfcArbitraryOpenProfileDefTableId As String = "IFC2X3:IfcArbitraryOpenProfileDef"
    End Class

    Partial Public Class IfcArbitraryProfileDefWithVoids
        ''' <summary>
        ''' InnerCurves keeps the schema's plural attribute name; the key string itself carries no
        ''' count or list marker.
        ''' </summary>
        Private Const IfcArbitraryProfileDefWithVoidsInnerCurvesFieldId As String = "IFC2X3:IfcArbitraryProfileDefWithVoids.InnerCurves"
        Private Const IfcArbitraryProfileDefWithVoidsTableId As String = "IFC2X3:IfcArbitraryProfileDefWithVoids"
    End Class

    Partial Public Class IfcAsset
        ''' <summary>
        ''' IfcAsset has nine field keys and its table key, listed in alphabetical order of constant
        ''' name. That order puts the TableId between ResponsiblePerson and TotalReplacementCost
        ''' rather than first.
        ''' </summary>
        Private Const IfcAssetAssetIDFieldId As String = "IFC2X3:IfcAsset.AssetID"
        Private Const IfcAssetCurrentValueFieldId As String = "IFC2X3:IfcAsset.CurrentValue"
        Private Const IfcAssetDepreciatedValueFieldId As String = "IFC2X3:IfcAsset.DepreciatedValue"
        Private Const IfcAssetIncorporationDateFieldId As String = "IFC2X3:IfcAsset.IncorporationDate"
        Private Const IfcAssetOriginalValueFieldId As String = "IFC2X3:IfcAsset.OriginalValue"
        Private Const IfcAssetOwnerFieldId As String = "IFC2X3:IfcAsset.Owner"
        Private Const IfcAssetResponsiblePersonFieldId As String = "IFC2X3:IfcAsset.ResponsiblePerson"
        ''' <summary>
        ''' Table key for IfcAsset; unlike the field keys around it, its value stops at the entity
        ''' name.
        ''' </summary>
        Private Const IfcAssetTableId As String = "IFC2X3:IfcAsset"
        Private Const IfcAssetTotalReplacementCostFieldId As String = "IFC2X3:IfcAsset.TotalReplacementCost"
        Private Const IfcAssetUserFieldId As String = "IFC2X3:IfcAsset.User"
    End Class

    Partial Public Class IfcAsymmetricIShapeProfileDef
        ''' <summary>
        ''' IfcAsymmetricIShapeProfileDef declares only its table key in this block.
        ''' </summary>
        Private Const IfcAsymmetricIShapeProfileDefTableId As String = "IFC2X3:IfcAsymmetricIShapeProfileDef"
    End Class

    Partial Public Class IfcAxis1Placement
        ''' <summary>
        ''' IfcAxis1Placement and IfcAxis2Placement2D each pair one attribute key, Axis and
        ''' RefDirection, with a table key.
        ''' </summary>
        Private Const IfcAxis1PlacementAxisFieldId As String = "IFC2X3:IfcAxis1Placement.Axis"
        Private Const IfcAxis1PlacementTableId As String = "IFC2X3:IfcAxis1Placement"
    End Class

    Partial Public Class IfcAxis2Placement2D
        Private Const IfcAxis2Placement2DRefDirectionFieldId As String = "IFC2X3:IfcAxis2Placement2D.RefDirection"
        Private Const IfcAxis2Placement2DTableId As String = "IFC2X3:IfcAxis2Placement2D"
    End Class

    Partial Public Class IfcBSplineCurve
        ''' <summary>
        ''' Another naming style begins: ATTRIB_ with the attribute in upper snake case for
        ''' attribute keys, and TABLE_ for entity keys. The values keep schema casing, so
        ''' ATTRIB_CONTROL_POINTS_LIST holds "ControlPointsList". IfcBSplineCurve declares only
        ''' these three attribute keys here.
        ''' </summary>
        Private Const ATTRIB_CONTROL_POINTS_LIST As String = "IFC2X3:IfcBSplineCurve.ControlPointsList"
        Private Const ATTRIB_CURVE_FORM As String = "IFC2X3:IfcBSplineCurve.CurveForm"
        Private Const ATTRIB_DEGREE As String = "IFC2X3:IfcBSplineCurve.Degree"
    End Class

    Partial Public Class IfcBoundingBox
        ''' <summary>
        ''' TABLE_IFC_BOUNDING_BOX splits the entity name into words in the constant's name, but the
        ''' value keeps it joined as IfcBoundingBox.
        ''' </summary>
        Private Const ATTRIB_CORNER As String = "IFC2X3:IfcBoundingBox.Corner"
        Private Const TABLE_IFC_BOUNDING_BOX As String = "IFC2X3:IfcBoundingBox"
    End Class

    Partial Public Class IfcBoxedHalfSpace
        Private Const ATTRIB_ENCLOSURE As String = "IFC2X3:IfcBoxedHalfSpace.Enclosure"
        Private Const TABLE_IFC_BOXED_HALF_SPACE As String = "IFC2X3:IfcBoxedHalfSpace"
    End Class

    Partial Public Class IfcBuilding
        Private Const ATTRIB_BUILDING_ADDRESS As String = "IFC2X3:IfcBuilding.BuildingAddress"
        Private Const TABLE_IFC_BUILDING As String = "IFC2X3:IfcBuilding"
    End Class

    Partial Public Class IfcBuildingElementPart
        Private Const TABLE_IFC_BUILDING_ELEMENT_PART As String = "IFC2X3:IfcBuildingElementPart"
    End Class

    Partial Public Class IfcBuildingElementProxy
        Private Const ATTRIB_COMPOSITION_TYPE As String = "IFC2X3:IfcBuildingElementProxy.CompositionType"
        Private Const TABLE_IFC_BUILDING_ELEMENT_PROXY As String = "IFC2X3:IfcBuildingElementProxy"
    End Class

    Partial Public Class IfcBuildingElementProxyType
        ''' <summary>
        ''' ATTRIB_PREDEFINED_TYPE recurs in the three cable type classes below, each time with its
        ''' own value. Private scope keeps them apart, so code in each class resolves the name to
        ''' its own class's key.
        ''' </summary>
        Private Const ATTRIB_PREDEFINED_TYPE As String = "IFC2X3:IfcBuildingElementProxyType.PredefinedType"
        Private Const TABLE_IFC_BUILDING_ELEMENT_PROXY_TYPE As String = "IFC2X3:IfcBuildingElementProxyType"
    End Class

    Partial Public Class IfcBuildingStorey
        Private Const TABLE_IFC_BUILDING_STOREY As String = "IFC2X3:IfcBuildingStorey"
    End Class

    Partial Public Class IfcCableCarrierFittingType
        ''' <summary>
        ''' This value ends in IfcCableCarrierFittingType.PredefinedType. Copying a class block and
        ''' renaming the class without editing the value would leave the name right and the key
        ''' pointing at the other entity.
        ''' </summary>
        Private Const ATTRIB_PREDEFINED_TYPE As String = "IFC2X3:IfcCableCarrierFittingType.PredefinedType"
        Private Const TABLE_IFC_CABLE_CARRIER_FITTING_TYPE As String = "IFC2X3:IfcCableCarrierFittingType"
    End Class

    Partial Public Class IfcCableCarrierSegmentType
        Private Const ATTRIB_PREDEFINED_TYPE As String = "IFC2X3:IfcCableCarrierSegmentType.PredefinedType"
        Private Const TABLE_IFC_CABLE_CARRIER_SEGMENT_TYPE As String = "IFC2X3:IfcCableCarrierSegmentType"
    End Class

    Partial Public Class IfcCableSegmentType
        Private Const ATTRIB_PREDEFINED_TYPE As String = "IFC2X3:IfcCableSegmentType.PredefinedType"
        Private Const TABLE_IFC_CABLE_SEGMENT_TYPE As String = "IFC2X3:IfcCableSegmentType"
    End Class

    Partial Public Class IfcCalendarDate
        ''' <summary>
        ''' IfcCalendarDate stores day, month and year under three separate attribute keys; nothing
        ''' in these strings joins them into one date.
        ''' </summary>
        Private Const ATTRIB_DAY_COMPONENT As String = "IFC2X3:IfcCalendarDate.DayComponent"
        Private Const ATTRIB_MONTH_COMPONENT As String = "IFC2X3:IfcCalendarDate.MonthComponent"
        Private Const ATTRIB_YEAR_COMPONENT As String = "IFC2X3:IfcCalendarDate.YearComponent"
        Private Const TABLE_IFC_CALENDAR_DATE As String = "IFC2X3:IfcCalendarDate"
    End Class

    Partial Public Class IfcCartesianPoint
        ''' <summary>
        ''' The single Coordinates key names the whole attribute, and the value itself says nothing
        ''' about how many coordinates a point has.
        ''' </summary>
        Private Const ATTRIB_COORDINATES As String = "IFC2X3:IfcCartesianPoint.Coordinates"
        Private Const TABLE_IFC_CARTESIAN_POINT As String = "IFC2X3:IfcCartesianPoint"
    End Class

    Partial Public Class IfcDistributionControlElement
        ''' <summary>
        ''' A fourth style begins: EXPRESSID_ plus the entity name for entity keys, with an
        ''' underscore and the attribute name for attribute keys, mirroring the dot in the value.
        ''' </summary>
        Private Const EXPRESSID_IfcDistributionControlElement As String = "IFC2X3:IfcDistributionControlElement"
        Private Const EXPRESSID_IfcDistributionControlElement_ControlElementId As String = "IFC2X3:IfcDistributionControlElement.ControlElementId"
    End Class

    Partial Public Class IfcDistributionElement
        ''' <summary>
        ''' IfcDistributionElement, IfcDistributionElementType and IfcDistributionFlowElement
        ''' declare entity keys only in this block.
        ''' </summary>
        Private Const EXPRESSID_IfcDistributionElement As String = "IFC2X3:IfcDistributionElement"
    End Class

    Partial Public Class IfcDistributionElementType
        Private Const EXPRESSID_IfcDistributionElementType As String = "IFC2X3:IfcDistributionElementType"
    End Class

    Partial Public Class IfcDistributionFlowElement
        Private Const EXPRESSID_IfcDistributionFlowElement As String = "IFC2X3:IfcDistributionFlowElement"
    End Class

    Partial Public Class IfcDistributionPort
        ''' <summary>
        ''' IfcDistributionPort has its entity key and one attribute key, FlowDirection.
        ''' </summary>
        Private Const EXPRESSID_IfcDistributionPort As String = "IFC2X3:IfcDistributionPort"
        Private Const EXPRESSID_IfcDistributionPort_FlowDirection As String = "IFC2X3:IfcDistributionPort.FlowDirection"
    End Class

    Partial Public Class IfcDocumentElectronicFormat
        ''' <summary>
        ''' Three attribute keys follow this entity key; for example, the MimeSubtype constant holds
        ''' "IFC2X3:IfcDocumentElectronicFormat.MimeSubtype".
        ''' </summary>
        Private Const EXPRESSID_IfcDocumentElectronicFormat As String = "IFC2X3:IfcDocumentElectronicFormat"
        Private Const EXPRESSID_IfcDocumentElectronicFormat_FileExtension As String = "IFC2X3:IfcDocumentElectronicFormat.FileExtension"
        Private Const EXPRESSID_IfcDocumentElectronicFormat_MimeContentType As String = "IFC2X3:IfcDocumentElectronicFormat.MimeContentType"
        Private Const EXPRESSID_IfcDocumentElectronicFormat_MimeSubtype As String = "IFC2X3:IfcDocumentElectronicFormat.MimeSubtype"
    End Class

    Partial Public Class IfcDocumentInformation
        ''' <summary>
        ''' IfcDocumentInformation has the largest set in this block: its entity key and seventeen
        ''' attribute keys, ordered alphabetically by attribute name.
        ''' </summary>
        Private Const EXPRESSID_IfcDocumentInformation As String = "IFC2X3:IfcDocumentInformation"
        Private Const EXPRESSID_IfcDocumentInformation_Confidentiality As String = "IFC2X3:IfcDocumentInformation.Confidentiality"
        Private Const EXPRESSID_IfcDocumentInformation_CreationTime As String = "IFC2X3:IfcDocumentInformation.CreationTime"
        Private Const EXPRESSID_IfcDocumentInformation_Description As String = "IFC2X3:IfcDocumentInformation.Description"
        Private Const EXPRESSID_IfcDocumentInformation_DocumentId As String = "IFC2X3:IfcDocumentInformation.DocumentId"
        Private Const EXPRESSID_IfcDocumentInformation_DocumentOwner As String = "IFC2X3:IfcDocumentInformation.DocumentOwner"
        Private Const EXPRESSID_IfcDocumentInformation_DocumentReferences As String = "IFC2X3:IfcDocumentInformation.DocumentReferences"
        Private Const EXPRESSID_IfcDocumentInformation_Editors As String = "IFC2X3:IfcDocumentInformation.Editors"
        ''' <summary>
        ''' ElectronicFormat here is an attribute of IfcDocumentInformation, placed after the dot;
        ''' it is a different string from the IfcDocumentElectronicFormat entity key above.
        ''' </summary>
        Private Const EXPRESSID_IfcDocumentInformation_ElectronicFormat As String = "IFC2X3:IfcDocumentInformation.ElectronicFormat"
        Private Const EXPRESSID_IfcDocumentInformation_IntendedUse As String = "IFC2X3:IfcDocumentInformation.IntendedUse"
        Private Const EXPRESSID_IfcDocumentInformation_LastRevisionTime As String = "IFC2X3:IfcDocumentInformation.LastRevisionTime"
        Private Const EXPRESSID_IfcDocumentInformation_Name As String = "IFC2X3:IfcDocumentInformation.Name"
        Private Const EXPRESSID_IfcDocumentInformation_Purpose As String = "IFC2X3:IfcDocumentInformation.Purpose"
        Private Const EXPRESSID_IfcDocumentInformation_Revision As String = "IFC2X3:IfcDocumentInformation.Revision"
        Private Const EXPRESSID_IfcDocumentInformation_Scope As String = "IFC2X3:IfcDocumentInformation.Scope"
        Private Const EXPRESSID_IfcDocumentInformation_Status As String = "IFC2X3:IfcDocumentInformation.Status"
        Private Const EXPRESSID_IfcDocumentInformation_ValidFrom As String = "IFC2X3:IfcDocumentInformation.ValidFrom"
        Private Const EXPRESSID_IfcDocumentInformation_ValidUntil As String = "IFC2X3:IfcDocumentInformation.ValidUntil"
    End Class

    Partial Public Class IfcPostalAddress
        ''' <summary>
        ''' The last style uses OMFR_ with the entity name, then an underscore and the attribute
        ''' name. IfcPostalAddress has six attribute keys: Country, InternalLocation, PostalBox,
        ''' PostalCode, Region and Town.
        ''' </summary>
        Private Const OMFR_IfcPostalAddress As String = "IFC2X3:IfcPostalAddress"
        Private Const OMFR_IfcPostalAddress_Country As String = "IFC2X3:IfcPostalAddress.Country"
        Private Const OMFR_IfcPostalAddress_InternalLocation As String = "IFC2X3:IfcPostalAddress.InternalLocation"
        Private Const OMFR_IfcPostalAddress_PostalBox As String = "IFC2X3:IfcPostalAddress.PostalBox"
        Private Const OMFR_IfcPostalAddress_PostalCode As String = "IFC2X3:IfcPostalAddress.PostalCode"
        Private Const OMFR_IfcPostalAddress_Region As String = "IFC2X3:IfcPostalAddress.Region"
        Private Const OMFR_IfcPostalAddress_Town As String = "IFC2X3:IfcPostalAddress.Town"
    End Class

    Partial Public Class IfcPreDefinedDimensionSymbol
        ''' <summary>
        ''' The three predefined symbol classes here each declare only an entity key.
        ''' </summary>
        Private Const OMFR_IfcPreDefinedDimensionSymbol As String = "IFC2X3:IfcPreDefinedDimensionSymbol"
    End Class

    Partial Public Class IfcPreDefinedItem
        ''' <summary>
        ''' IfcPreDefinedItem declares only its Name attribute key here, and that value,
        ''' "IFC2X3:IfcPreDefinedItem.Name", names a different entity from each symbol class's key.
        ''' </summary>
        Private Const OMFR_IfcPreDefinedItem_Name As String = "IFC2X3:IfcPreDefinedItem.Name"
    End Class

    Partial Public Class IfcPreDefinedPointMarkerSymbol
        Private Const OMFR_IfcPreDefinedPointMarkerSymbol As String = "IFC2X3:IfcPreDefinedPointMarkerSymbol"
    End Class

    Partial Public Class IfcPreDefinedTerminatorSymbol
        Private Const OMFR_IfcPreDefinedTerminatorSymbol As String = "IFC2X3:IfcPreDefinedTerminatorSymbol"
    End Class

    Partial Public Class IfcPresentationLayerAssignment
        ''' <summary>
        ''' IfcPresentationLayerAssignment has four attribute keys: AssignedItems, Description,
        ''' Identifier and Name.
        ''' </summary>
        Private Const OMFR_IfcPresentationLayerAssignment As String = "IFC2X3:IfcPresentationLayerAssignment"
        Private Const OMFR_IfcPresentationLayerAssignment_AssignedItems As String = "IFC2X3:IfcPresentationLayerAssignment.AssignedItems"
        Private Const OMFR_IfcPresentationLayerAssignment_Description As String = "IFC2X3:IfcPresentationLayerAssignment.Description"
        Private Const OMFR_IfcPresentationLayerAssignment_Identifier As String = "IFC2X3:IfcPresentationLayerAssignment.Identifier"
        Private Const OMFR_IfcPresentationLayerAssignment_Name As String = "IFC2X3:IfcPresentationLayerAssignment.Name"
    End Class

    Partial Public Class IfcPresentationLayerWithStyle
        Private Const OMFR_IfcPresentationLayerWithStyle As String = "IFC2X3:IfcPresentationLayerWithStyle"
        Private Const OMFR_IfcPresentationLayerWithStyle_LayerStyles As String = "IFC2X3:IfcPresentationLayerWithStyle.LayerStyles"
    End Class

    Partial Public Class IfcPresentationStyle
        ''' <summary>
        ''' Like IfcPreDefinedItem, IfcPresentationStyle declares only a Name attribute key here,
        ''' under its own entity name.
        ''' </summary>
        Private Const OMFR_IfcPresentationStyle_Name As String = "IFC2X3:IfcPresentationStyle.Name"
    End Class

    Partial Public Class IfcPresentationStyleAssignment
        Private Const OMFR_IfcPresentationStyleAssignment As String = "IFC2X3:IfcPresentationStyleAssignment"
        Private Const OMFR_IfcPresentationStyleAssignment_Styles As String = "IFC2X3:IfcPresentationStyleAssignment.Styles"
    End Class

    Partial Public Class IfcProcedure
        ''' <summary>
        ''' ProcedureID ends in upper-case ID, unlike DocumentId above. Each value follows its own
        ''' entity's schema casing, so they cannot be built from one pattern.
        ''' </summary>
        Private Const OMFR_IfcProcedure As String = "IFC2X3:IfcProcedure"
        Private Const OMFR_IfcProcedure_ProcedureID As String = "IFC2X3:IfcProcedure.ProcedureID"
        Private Const OMFR_IfcProcedure_ProcedureType As String = "IFC2X3:IfcProcedure.ProcedureType"
        ''' <summary>
        ''' UserDefinedProcedureType has a key of its own, separate from ProcedureType, so each of
        ''' the two can be read or written without the other.
        ''' </summary>
        Private Const OMFR_IfcProcedure_UserDefinedProcedureType As String = "IFC2X3:IfcProcedure.UserDefinedProcedureType"
    End Class

End Namespace
