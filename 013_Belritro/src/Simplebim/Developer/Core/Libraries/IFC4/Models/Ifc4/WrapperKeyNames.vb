Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    ' Table and attribute keys the wrappers below read under names of their own, written from
    ' those wrappers: a name read in a model constructor or as a table key holds the entity key,
    ' one read in a property holds that property's attribute key.

    Partial Public Class IfcClassification
        ''' <summary>
        ''' Each attribute key is "IFC4:", the entity name, a dot and the attribute name; for
        ''' example, descriptionId is "IFC4:IfcClassification.Description". Inside every class
        ''' below, the constants are listed in ordinal order of their names, and the classes
        ''' themselves run in ordinal order of entity name.
        ''' </summary>
        Private Const descriptionId As String = "IFC4:IfcClassification.Description"
        ''' <summary>
        ''' editionDateId sorts before editionId because ordinal order puts "D" ahead of "I". The
        ''' two values differ only by the trailing "Date", so a slip between them reads the
        ''' neighbouring attribute with no compiler error.
        ''' </summary>
        Private Const editionDateId As String = "IFC4:IfcClassification.EditionDate"
        Private Const editionId As String = "IFC4:IfcClassification.Edition"
        ''' <summary>
        ''' The keys are plain strings. Changing a value changes which attribute its wrapper reads,
        ''' and nothing at compile time checks that the new key exists.
        ''' </summary>
        Private Const locationId As String = "IFC4:IfcClassification.Location"
        Private Const nameId As String = "IFC4:IfcClassification.Name"
        Private Const sourceId As String = "IFC4:IfcClassification.Source"
        ''' <summary>
        ''' userId is the bare entity key, with no dot part, and every other constant in this class
        ''' extends it. It is Private, yet it is visible to every Partial declaration of
        ''' IfcClassification, because VB merges those declarations into one class.
        ''' </summary>
        Private Const userId As String = "IFC4:IfcClassification"
    End Class

    Partial Public Class IfcClassificationReference
        ''' <summary>
        ''' This Description key differs from IfcClassification's in its entity part. The two cannot
        ''' stand in for each other even though the attribute name is the same.
        ''' </summary>
        Private Const descriptionId As String = "IFC4:IfcClassificationReference.Description"
        ''' <summary>
        ''' ReferencedSource and Sort get one key each under the IfcClassificationReference prefix.
        ''' </summary>
        Private Const referencedSourceId As String = "IFC4:IfcClassificationReference.ReferencedSource"
        Private Const sortId As String = "IFC4:IfcClassificationReference.Sort"
        Private Const userId As String = "IFC4:IfcClassificationReference"
    End Class

    Partial Public Class IfcClosedShell
        ''' <summary>
        ''' IfcClosedShell declares only its entity key here, with no attribute keys beside it.
        ''' </summary>
        Private Const userId As String = "IFC4:IfcClosedShell"
    End Class

    Partial Public Class IfcCoil
        ''' <summary>
        ''' IfcCoil and IfcCoilType each have a PredefinedType key under their own entity name. An
        ''' element and its type therefore read that attribute under different keys.
        ''' </summary>
        Private Const predefinedTypeId As String = "IFC4:IfcCoil.PredefinedType"
        Private Const userId As String = "IFC4:IfcCoil"
    End Class

    Partial Public Class IfcCoilType
        Private Const predefinedTypeId As String = "IFC4:IfcCoilType.PredefinedType"
        Private Const userId As String = "IFC4:IfcCoilType"
    End Class

    Partial Public Class IfcColourRgb
        ''' <summary>
        ''' There is one key per colour channel. The three differ only after the dot.
        ''' </summary>
        Private Const blueId As String = "IFC4:IfcColourRgb.Blue"
        Private Const greenId As String = "IFC4:IfcColourRgb.Green"
        Private Const redId As String = "IFC4:IfcColourRgb.Red"
        Private Const userId As String = "IFC4:IfcColourRgb"
    End Class

    Partial Public Class IfcColourRgbList
        ''' <summary>
        ''' A single key covers the whole ColourList attribute.
        ''' </summary>
        Private Const colourListId As String = "IFC4:IfcColourRgbList.ColourList"
        Private Const userId As String = "IFC4:IfcColourRgbList"
    End Class

    Partial Public Class IfcColourSpecification
        ''' <summary>
        ''' IfcColourSpecification declares only its Name attribute key here, and no entity key
        ''' stands beside it.
        ''' </summary>
        Private Const nameId As String = "IFC4:IfcColourSpecification.Name"
    End Class

    Partial Public Class IfcColumn
        ''' <summary>
        ''' Here IfcColumn, IfcColumnStandardCase and IfcColumnType each hold a separate entity key.
        ''' Only IfcColumn and IfcColumnType add a PredefinedType key.
        ''' </summary>
        Private Const predefinedTypeId As String = "IFC4:IfcColumn.PredefinedType"
        Private Const userId As String = "IFC4:IfcColumn"
    End Class

    Partial Public Class IfcColumnStandardCase
        ''' <summary>
        ''' This entity key is distinct from IfcColumn's, although "IFC4:IfcColumn" is a leading
        ''' part of it.
        ''' </summary>
        Private Const userId As String = "IFC4:IfcColumnStandardCase"
    End Class

    Partial Public Class IfcColumnType
        Private Const predefinedTypeId As String = "IFC4:IfcColumnType.PredefinedType"
        Private Const userId As String = "IFC4:IfcColumnType"
    End Class

    Partial Public Class IfcCommunicationsAppliance
        ''' <summary>
        ''' The same two-key pattern of PredefinedType plus entity key repeats for the appliance and
        ''' its type.
        ''' </summary>
        Private Const predefinedTypeId As String = "IFC4:IfcCommunicationsAppliance.PredefinedType"
        Private Const userId As String = "IFC4:IfcCommunicationsAppliance"
    End Class

    Partial Public Class IfcCommunicationsApplianceType
        Private Const predefinedTypeId As String = "IFC4:IfcCommunicationsApplianceType.PredefinedType"
        Private Const userId As String = "IFC4:IfcCommunicationsApplianceType"
    End Class

    Partial Public Class IfcComplexProperty
        ''' <summary>
        ''' HasProperties and UsageName are the two attribute keys for a complex property. userId
        ''' below holds its entity key.
        ''' </summary>
        Private Const hasPropertiesId As String = "IFC4:IfcComplexProperty.HasProperties"
        Private Const usageNameId As String = "IFC4:IfcComplexProperty.UsageName"
        Private Const userId As String = "IFC4:IfcComplexProperty"
    End Class

    Partial Public Class IfcDistributionControlElement
        ''' <summary>
        ''' The naming changes from here on. ENTITY_TABLE_INDEX is a String that holds the bare
        ''' entity key, not a number, and later attribute keys take a "Property" suffix. Each class
        ''' declares its own Private copy of the name, so the repeats do not clash.
        ''' </summary>
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDistributionControlElement"
    End Class

    Partial Public Class IfcDistributionElement
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDistributionElement"
    End Class

    Partial Public Class IfcDistributionElementType
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDistributionElementType"
    End Class

    Partial Public Class IfcDistributionFlowElement
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDistributionFlowElement"
    End Class

    Partial Public Class IfcDistributionPort
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDistributionPort"
        ''' <summary>
        ''' Three attribute keys for a port: FlowDirection, PredefinedType and SystemType. The
        ''' constant names end in "Property", but the values do not.
        ''' </summary>
        Private Const FlowDirectionProperty As String = "IFC4:IfcDistributionPort.FlowDirection"
        Private Const PredefinedTypeProperty As String = "IFC4:IfcDistributionPort.PredefinedType"
        Private Const SystemTypeProperty As String = "IFC4:IfcDistributionPort.SystemType"
    End Class

    Partial Public Class IfcDistributionSystem
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDistributionSystem"
        ''' <summary>
        ''' LongName and PredefinedType are keyed under the IfcDistributionSystem prefix.
        ''' </summary>
        Private Const LongNameProperty As String = "IFC4:IfcDistributionSystem.LongName"
        Private Const PredefinedTypeProperty As String = "IFC4:IfcDistributionSystem.PredefinedType"
    End Class

    Partial Public Class IfcDocumentInformation
        ''' <summary>
        ''' IfcDocumentInformation holds seventeen attribute keys and one entity key.
        ''' ENTITY_TABLE_INDEX sits between DocumentOwnerProperty and EditorsProperty because
        ''' ordinal order puts upper-case "N" before lower-case "d".
        ''' </summary>
        Private Const ConfidentialityProperty As String = "IFC4:IfcDocumentInformation.Confidentiality"
        ''' <summary>
        ''' CreationTime, LastRevisionTime, ValidFrom and ValidUntil each get their own key. None is
        ''' derived from another.
        ''' </summary>
        Private Const CreationTimeProperty As String = "IFC4:IfcDocumentInformation.CreationTime"
        Private Const DescriptionProperty As String = "IFC4:IfcDocumentInformation.Description"
        Private Const DocumentOwnerProperty As String = "IFC4:IfcDocumentInformation.DocumentOwner"
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDocumentInformation"
        Private Const EditorsProperty As String = "IFC4:IfcDocumentInformation.Editors"
        Private Const ElectronicFormatProperty As String = "IFC4:IfcDocumentInformation.ElectronicFormat"
        Private Const IdentificationProperty As String = "IFC4:IfcDocumentInformation.Identification"
        Private Const IntendedUseProperty As String = "IFC4:IfcDocumentInformation.IntendedUse"
        Private Const LastRevisionTimeProperty As String = "IFC4:IfcDocumentInformation.LastRevisionTime"
        Private Const LocationProperty As String = "IFC4:IfcDocumentInformation.Location"
        Private Const NameProperty As String = "IFC4:IfcDocumentInformation.Name"
        Private Const PurposeProperty As String = "IFC4:IfcDocumentInformation.Purpose"
        Private Const RevisionProperty As String = "IFC4:IfcDocumentInformation.Revision"
        Private Const ScopeProperty As String = "IFC4:IfcDocumentInformation.Scope"
        Private Const StatusProperty As String = "IFC4:IfcDocumentInformation.Status"
        Private Const ValidFromProperty As String = "IFC4:IfcDocumentInformation.ValidFrom"
        Private Const ValidUntilProperty As String = "IFC4:IfcDocumentInformation.ValidUntil"
    End Class

    Partial Public Class IfcDocumentInformationRelationship
        Private Const ENTITY_TABLE_INDEX As String = "IFC4:IfcDocumentInformationRelationship"
        ''' <summary>
        ''' Three keys sit here: the related documents, the relating document and RelationshipType.
        ''' RelatedDocuments precedes RelatingDocument in ordinal order, since "e" comes before "i".
        ''' </summary>
        Private Const RelatedDocumentsProperty As String = "IFC4:IfcDocumentInformationRelationship.RelatedDocuments"
        Private Const RelatingDocumentProperty As String = "IFC4:IfcDocumentInformationRelationship.RelatingDocument"
        Private Const RelationshipTypeProperty As String = "IFC4:IfcDocumentInformationRelationship.RelationshipType"
    End Class

    Partial Public Class IfcDocumentReference
        ''' <summary>
        ''' Another naming set starts here. CLASS_NAME holds the entity key, and FIELD_NAME_
        ''' followed by the attribute name holds each attribute key, with the attribute part kept in
        ''' IFC capitalisation.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDocumentReference"
        Private Const FIELD_NAME_Description As String = "IFC4:IfcDocumentReference.Description"
        Private Const FIELD_NAME_ReferencedDocument As String = "IFC4:IfcDocumentReference.ReferencedDocument"
    End Class

    Partial Public Class IfcDoor
        ''' <summary>
        ''' IfcDoor keeps OperationType and UserDefinedOperationType as separate keys, beside
        ''' OverallHeight, OverallWidth and PredefinedType.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDoor"
        Private Const FIELD_NAME_OperationType As String = "IFC4:IfcDoor.OperationType"
        Private Const FIELD_NAME_OverallHeight As String = "IFC4:IfcDoor.OverallHeight"
        Private Const FIELD_NAME_OverallWidth As String = "IFC4:IfcDoor.OverallWidth"
        Private Const FIELD_NAME_PredefinedType As String = "IFC4:IfcDoor.PredefinedType"
        Private Const FIELD_NAME_UserDefinedOperationType As String = "IFC4:IfcDoor.UserDefinedOperationType"
    End Class

    Partial Public Class IfcDoorLiningProperties
        ''' <summary>
        ''' The lining properties have thirteen attribute keys plus CLASS_NAME, the largest set in
        ''' this group.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDoorLiningProperties"
        Private Const FIELD_NAME_CasingDepth As String = "IFC4:IfcDoorLiningProperties.CasingDepth"
        Private Const FIELD_NAME_CasingThickness As String = "IFC4:IfcDoorLiningProperties.CasingThickness"
        Private Const FIELD_NAME_LiningDepth As String = "IFC4:IfcDoorLiningProperties.LiningDepth"
        Private Const FIELD_NAME_LiningOffset As String = "IFC4:IfcDoorLiningProperties.LiningOffset"
        Private Const FIELD_NAME_LiningThickness As String = "IFC4:IfcDoorLiningProperties.LiningThickness"
        ''' <summary>
        ''' These two keys differ only in the final X or Y of their values.
        ''' </summary>
        Private Const FIELD_NAME_LiningToPanelOffsetX As String = "IFC4:IfcDoorLiningProperties.LiningToPanelOffsetX"
        Private Const FIELD_NAME_LiningToPanelOffsetY As String = "IFC4:IfcDoorLiningProperties.LiningToPanelOffsetY"
        ''' <summary>
        ''' ShapeAspectStyle also appears under IfcDoorPanelProperties. Each copy carries its own
        ''' entity prefix, so the two are separate keys.
        ''' </summary>
        Private Const FIELD_NAME_ShapeAspectStyle As String = "IFC4:IfcDoorLiningProperties.ShapeAspectStyle"
        Private Const FIELD_NAME_ThresholdDepth As String = "IFC4:IfcDoorLiningProperties.ThresholdDepth"
        Private Const FIELD_NAME_ThresholdOffset As String = "IFC4:IfcDoorLiningProperties.ThresholdOffset"
        Private Const FIELD_NAME_ThresholdThickness As String = "IFC4:IfcDoorLiningProperties.ThresholdThickness"
        Private Const FIELD_NAME_TransomOffset As String = "IFC4:IfcDoorLiningProperties.TransomOffset"
        Private Const FIELD_NAME_TransomThickness As String = "IFC4:IfcDoorLiningProperties.TransomThickness"
    End Class

    Partial Public Class IfcDoorPanelProperties
        ''' <summary>
        ''' The panel keys are PanelDepth, PanelOperation, PanelPosition, PanelWidth and
        ''' ShapeAspectStyle, all prefixed with IfcDoorPanelProperties.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDoorPanelProperties"
        Private Const FIELD_NAME_PanelDepth As String = "IFC4:IfcDoorPanelProperties.PanelDepth"
        Private Const FIELD_NAME_PanelOperation As String = "IFC4:IfcDoorPanelProperties.PanelOperation"
        Private Const FIELD_NAME_PanelPosition As String = "IFC4:IfcDoorPanelProperties.PanelPosition"
        Private Const FIELD_NAME_PanelWidth As String = "IFC4:IfcDoorPanelProperties.PanelWidth"
        Private Const FIELD_NAME_ShapeAspectStyle As String = "IFC4:IfcDoorPanelProperties.ShapeAspectStyle"
    End Class

    Partial Public Class IfcDoorStandardCase
        ''' <summary>
        ''' IfcDoorStandardCase declares only its entity key here.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDoorStandardCase"
    End Class

    Partial Public Class IfcDoorStyle
        ''' <summary>
        ''' IfcDoorStyle and IfcDoorType both have OperationType and ParameterTakesPrecedence keys,
        ''' under different entity prefixes. Only the style has ConstructionType and Sizeable, and
        ''' only the type has PredefinedType and UserDefinedOperationType.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDoorStyle"
        Private Const FIELD_NAME_ConstructionType As String = "IFC4:IfcDoorStyle.ConstructionType"
        Private Const FIELD_NAME_OperationType As String = "IFC4:IfcDoorStyle.OperationType"
        Private Const FIELD_NAME_ParameterTakesPrecedence As String = "IFC4:IfcDoorStyle.ParameterTakesPrecedence"
        Private Const FIELD_NAME_Sizeable As String = "IFC4:IfcDoorStyle.Sizeable"
    End Class

    Partial Public Class IfcDoorType
        Private Const CLASS_NAME As String = "IFC4:IfcDoorType"
        Private Const FIELD_NAME_OperationType As String = "IFC4:IfcDoorType.OperationType"
        Private Const FIELD_NAME_ParameterTakesPrecedence As String = "IFC4:IfcDoorType.ParameterTakesPrecedence"
        Private Const FIELD_NAME_PredefinedType As String = "IFC4:IfcDoorType.PredefinedType"
        Private Const FIELD_NAME_UserDefinedOperationType As String = "IFC4:IfcDoorType.UserDefinedOperationType"
    End Class

    Partial Public Class IfcDraughtingPreDefinedColour
        ''' <summary>
        ''' Only the entity key is declared for this colour entity.
        ''' </summary>
        Private Const CLASS_NAME As String = "IFC4:IfcDraughtingPreDefinedColour"
    End Class

    Partial Public Class IfcDraughtingPreDefinedCurveFont
        ''' <summary>
        ''' The naming changes again. TABLE_ plus the upper-case entity name holds the entity key.
        ''' </summary>
        Private Const TABLE_IFCDRAUGHTINGPREDEFINEDCURVEFONT As String = "IFC4:IfcDraughtingPreDefinedCurveFont"
    End Class

    Partial Public Class IfcDuctFitting
        ''' <summary>
        ''' COL_ plus the upper-case entity and attribute names holds the attribute key. In each
        ''' class of this group, COL_ sorts ahead of TABLE_.
        ''' </summary>
        Private Const COL_IFCDUCTFITTING_PREDEFINEDTYPE As String = "IFC4:IfcDuctFitting.PredefinedType"
        Private Const TABLE_IFCDUCTFITTING As String = "IFC4:IfcDuctFitting"
    End Class

    Partial Public Class IfcDuctFittingType
        Private Const COL_IFCDUCTFITTINGTYPE_PREDEFINEDTYPE As String = "IFC4:IfcDuctFittingType.PredefinedType"
        Private Const TABLE_IFCDUCTFITTINGTYPE As String = "IFC4:IfcDuctFittingType"
    End Class

    Partial Public Class IfcDuctSegment
        ''' <summary>
        ''' The duct fitting, segment and silencer entities and their types each get their own
        ''' PredefinedType key, making six distinct PredefinedType keys in the duct classes.
        ''' </summary>
        Private Const COL_IFCDUCTSEGMENT_PREDEFINEDTYPE As String = "IFC4:IfcDuctSegment.PredefinedType"
        Private Const TABLE_IFCDUCTSEGMENT As String = "IFC4:IfcDuctSegment"
    End Class

    Partial Public Class IfcDuctSegmentType
        Private Const COL_IFCDUCTSEGMENTTYPE_PREDEFINEDTYPE As String = "IFC4:IfcDuctSegmentType.PredefinedType"
        Private Const TABLE_IFCDUCTSEGMENTTYPE As String = "IFC4:IfcDuctSegmentType"
    End Class

    Partial Public Class IfcDuctSilencer
        Private Const COL_IFCDUCTSILENCER_PREDEFINEDTYPE As String = "IFC4:IfcDuctSilencer.PredefinedType"
        Private Const TABLE_IFCDUCTSILENCER As String = "IFC4:IfcDuctSilencer"
    End Class

    Partial Public Class IfcDuctSilencerType
        Private Const COL_IFCDUCTSILENCERTYPE_PREDEFINEDTYPE As String = "IFC4:IfcDuctSilencerType.PredefinedType"
        Private Const TABLE_IFCDUCTSILENCERTYPE As String = "IFC4:IfcDuctSilencerType"
    End Class

    Partial Public Class IfcEdge
        ''' <summary>
        ''' IfcEdge has two attribute keys, for EdgeStart and EdgeEnd. EdgeEnd is listed first only
        ''' because of name order.
        ''' </summary>
        Private Const COL_IFCEDGE_EDGEEND As String = "IFC4:IfcEdge.EdgeEnd"
        Private Const COL_IFCEDGE_EDGESTART As String = "IFC4:IfcEdge.EdgeStart"
        Private Const TABLE_IFCEDGE As String = "IFC4:IfcEdge"
    End Class

    Partial Public Class IfcEdgeCurve
        ''' <summary>
        ''' EdgeGeometry and SameSense are keyed under IfcEdgeCurve. IfcFaceSurface has its own
        ''' SameSense key, which differs in the entity part.
        ''' </summary>
        Private Const COL_IFCEDGECURVE_EDGEGEOMETRY As String = "IFC4:IfcEdgeCurve.EdgeGeometry"
        Private Const COL_IFCEDGECURVE_SAMESENSE As String = "IFC4:IfcEdgeCurve.SameSense"
        Private Const TABLE_IFCEDGECURVE As String = "IFC4:IfcEdgeCurve"
    End Class

    Partial Public Class IfcEdgeLoop
        ''' <summary>
        ''' One key covers the whole EdgeList attribute.
        ''' </summary>
        Private Const COL_IFCEDGELOOP_EDGELIST As String = "IFC4:IfcEdgeLoop.EdgeList"
        Private Const TABLE_IFCEDGELOOP As String = "IFC4:IfcEdgeLoop"
    End Class

    Partial Public Class IfcElectricAppliance
        Private Const COL_IFCELECTRICAPPLIANCE_PREDEFINEDTYPE As String = "IFC4:IfcElectricAppliance.PredefinedType"
        Private Const TABLE_IFCELECTRICAPPLIANCE As String = "IFC4:IfcElectricAppliance"
    End Class

    Partial Public Class IfcElectricApplianceType
        Private Const COL_IFCELECTRICAPPLIANCETYPE_PREDEFINEDTYPE As String = "IFC4:IfcElectricApplianceType.PredefinedType"
        Private Const TABLE_IFCELECTRICAPPLIANCETYPE As String = "IFC4:IfcElectricApplianceType"
    End Class

    Partial Public Class IfcElectricDistributionBoard
        ''' <summary>
        ''' The distribution board and its type follow the same COL_ and TABLE_ pairing as the
        ''' appliances above.
        ''' </summary>
        Private Const COL_IFCELECTRICDISTRIBUTIONBOARD_PREDEFINEDTYPE As String = "IFC4:IfcElectricDistributionBoard.PredefinedType"
        Private Const TABLE_IFCELECTRICDISTRIBUTIONBOARD As String = "IFC4:IfcElectricDistributionBoard"
    End Class

    Partial Public Class IfcElectricDistributionBoardType
        Private Const COL_IFCELECTRICDISTRIBUTIONBOARDTYPE_PREDEFINEDTYPE As String = "IFC4:IfcElectricDistributionBoardType.PredefinedType"
        Private Const TABLE_IFCELECTRICDISTRIBUTIONBOARDTYPE As String = "IFC4:IfcElectricDistributionBoardType"
    End Class

    Partial Public Class IfcElectricFlowStorageDevice
        Private Const COL_IFCELECTRICFLOWSTORAGEDEVICE_PREDEFINEDTYPE As String = "IFC4:IfcElectricFlowStorageDevice.PredefinedType"
        Private Const TABLE_IFCELECTRICFLOWSTORAGEDEVICE As String = "IFC4:IfcElectricFlowStorageDevice"
    End Class

    Partial Public Class IfcElectricFlowStorageDeviceType
        Private Const COL_IFCELECTRICFLOWSTORAGEDEVICETYPE_PREDEFINEDTYPE As String = "IFC4:IfcElectricFlowStorageDeviceType.PredefinedType"
        Private Const TABLE_IFCELECTRICFLOWSTORAGEDEVICETYPE As String = "IFC4:IfcElectricFlowStorageDeviceType"
    End Class

    Partial Public Class IfcExternalReferenceRelationship
        ''' <summary>
        ''' In this group the constant names carry only a number, so only the value shows each
        ''' constant's role. Here __CTE3 is the bare entity key, and __CTE4 and __CTE6 are the
        ''' RelatingReference and RelatedResourceObjects attribute keys.
        ''' </summary>
        Private Const __CTE3 As String = "IFC4:IfcExternalReferenceRelationship"
        Private Const __CTE4 As String = "IFC4:IfcExternalReferenceRelationship.RelatingReference"
        Private Const __CTE6 As String = "IFC4:IfcExternalReferenceRelationship.RelatedResourceObjects"
    End Class

    Partial Public Class IfcExternalSpatialElement
        ''' <summary>
        ''' __CTE12 is the entity key and __CTE68 is the PredefinedType attribute key.
        ''' </summary>
        Private Const __CTE12 As String = "IFC4:IfcExternalSpatialElement"
        Private Const __CTE68 As String = "IFC4:IfcExternalSpatialElement.PredefinedType"
    End Class

    Partial Public Class IfcExtrudedAreaSolid
        ''' <summary>
        ''' __CTE26 is the entity key, __CTE70 is ExtrudedDirection and __CTE71 is Depth.
        ''' </summary>
        Private Const __CTE26 As String = "IFC4:IfcExtrudedAreaSolid"
        Private Const __CTE70 As String = "IFC4:IfcExtrudedAreaSolid.ExtrudedDirection"
        Private Const __CTE71 As String = "IFC4:IfcExtrudedAreaSolid.Depth"
    End Class

    Partial Public Class IfcExtrudedAreaSolidTapered
        ''' <summary>
        ''' The tapered solid declares its entity key and one attribute key here, EndSweptArea,
        ''' under its own prefix.
        ''' </summary>
        Private Const __CTE72 As String = "IFC4:IfcExtrudedAreaSolidTapered"
        Private Const __CTE73 As String = "IFC4:IfcExtrudedAreaSolidTapered.EndSweptArea"
    End Class

    Partial Public Class IfcFace
        ''' <summary>
        ''' __CTE13 is the entity key and __CTE74 is the Bounds attribute key.
        ''' </summary>
        Private Const __CTE13 As String = "IFC4:IfcFace"
        Private Const __CTE74 As String = "IFC4:IfcFace.Bounds"
    End Class

    Partial Public Class IfcFaceBasedSurfaceModel
        ''' <summary>
        ''' __CTE17 is the entity key and __CTE18 is the FbsmFaces attribute key.
        ''' </summary>
        Private Const __CTE17 As String = "IFC4:IfcFaceBasedSurfaceModel"
        Private Const __CTE18 As String = "IFC4:IfcFaceBasedSurfaceModel.FbsmFaces"
    End Class

    Partial Public Class IfcFaceBound
        ''' <summary>
        ''' __CTE14 is the entity key, and __CTE75 and __CTE76 are the Bound and Orientation
        ''' attribute keys.
        ''' </summary>
        Private Const __CTE14 As String = "IFC4:IfcFaceBound"
        Private Const __CTE75 As String = "IFC4:IfcFaceBound.Bound"
        Private Const __CTE76 As String = "IFC4:IfcFaceBound.Orientation"
    End Class

    Partial Public Class IfcFaceOuterBound
        ''' <summary>
        ''' IfcFaceOuterBound declares only its entity key here. The Bound and Orientation keys
        ''' above carry the IfcFaceBound prefix.
        ''' </summary>
        Private Const __CTE15 As String = "IFC4:IfcFaceOuterBound"
    End Class

    Partial Public Class IfcFaceSurface
        ''' <summary>
        ''' __CTE16 is the entity key, and __CTE77 and __CTE78 are the FaceSurface and SameSense
        ''' attribute keys.
        ''' </summary>
        Private Const __CTE16 As String = "IFC4:IfcFaceSurface"
        Private Const __CTE77 As String = "IFC4:IfcFaceSurface.FaceSurface"
        Private Const __CTE78 As String = "IFC4:IfcFaceSurface.SameSense"
    End Class

    Partial Public Class IfcFacetedBrep
        ''' <summary>
        ''' IfcFacetedBrep declares only its entity key here.
        ''' </summary>
        Private Const __CTE35 As String = "IFC4:IfcFacetedBrep"
    End Class

    Partial Public Class IfcFacetedBrepWithVoids
        ''' <summary>
        ''' __CTE34 is the entity key and __CTE79 is the Voids attribute key.
        ''' </summary>
        Private Const __CTE34 As String = "IFC4:IfcFacetedBrepWithVoids"
        Private Const __CTE79 As String = "IFC4:IfcFacetedBrepWithVoids.Voids"
    End Class

    Partial Public Class IfcFooting
        ''' <summary>
        ''' The naming changes again. IFC_ plus the upper-case entity name plus _TABLE_NAME holds
        ''' the entity key, and IFC_ plus the entity plus _ plus the attribute holds each attribute
        ''' key.
        ''' </summary>
        Private Const IFC_FOOTING_PREDEFINEDTYPE As String = "IFC4:IfcFooting.PredefinedType"
        Private Const IFC_FOOTING_TABLE_NAME As String = "IFC4:IfcFooting"
    End Class

    Partial Public Class IfcFootingType
        Private Const IFC_FOOTINGTYPE_PREDEFINEDTYPE As String = "IFC4:IfcFootingType.PredefinedType"
        Private Const IFC_FOOTINGTYPE_TABLE_NAME As String = "IFC4:IfcFootingType"
    End Class

    Partial Public Class IfcFurnishingElement
        ''' <summary>
        ''' Only the entity key is declared for the furnishing element and for its type.
        ''' </summary>
        Private Const IFC_FURNISHINGELEMENT_TABLE_NAME As String = "IFC4:IfcFurnishingElement"
    End Class

    Partial Public Class IfcFurnishingElementType
        Private Const IFC_FURNISHINGELEMENTTYPE_TABLE_NAME As String = "IFC4:IfcFurnishingElementType"
    End Class

    Partial Public Class IfcFurniture
        Private Const IFC_FURNITURE_PREDEFINEDTYPE As String = "IFC4:IfcFurniture.PredefinedType"
        Private Const IFC_FURNITURE_TABLE_NAME As String = "IFC4:IfcFurniture"
    End Class

    Partial Public Class IfcFurnitureType
        ''' <summary>
        ''' IfcFurnitureType has two attribute keys, AssemblyPlace and PredefinedType. IfcFurniture
        ''' has only PredefinedType.
        ''' </summary>
        Private Const IFC_FURNITURETYPE_ASSEMBLYPLACE As String = "IFC4:IfcFurnitureType.AssemblyPlace"
        Private Const IFC_FURNITURETYPE_PREDEFINEDTYPE As String = "IFC4:IfcFurnitureType.PredefinedType"
        Private Const IFC_FURNITURETYPE_TABLE_NAME As String = "IFC4:IfcFurnitureType"
    End Class

    Partial Public Class IfcGeographicElement
        Private Const IFC_GEOGRAPHICELEMENT_PREDEFINEDTYPE As String = "IFC4:IfcGeographicElement.PredefinedType"
        Private Const IFC_GEOGRAPHICELEMENT_TABLE_NAME As String = "IFC4:IfcGeographicElement"
    End Class

    Partial Public Class IfcGeographicElementType
        Private Const IFC_GEOGRAPHICELEMENTTYPE_PREDEFINEDTYPE As String = "IFC4:IfcGeographicElementType.PredefinedType"
        Private Const IFC_GEOGRAPHICELEMENTTYPE_TABLE_NAME As String = "IFC4:IfcGeographicElementType"
    End Class

    Partial Public Class IfcGeometricCurveSet
        ''' <summary>
        ''' IfcGeometricCurveSet declares only its entity key. The Elements key below belongs to
        ''' IfcGeometricSet.
        ''' </summary>
        Private Const IFC_GEOMETRICCURVESET_TABLE_NAME As String = "IFC4:IfcGeometricCurveSet"
    End Class

    Partial Public Class IfcGeometricRepresentationContext
        ''' <summary>
        ''' The context has four attribute keys: CoordinateSpaceDimension, Precision, TrueNorth and
        ''' WorldCoordinateSystem. TABLE_NAME sorts between PRECISION and TRUENORTH in ordinal
        ''' order.
        ''' </summary>
        Private Const IFC_GEOMETRICREPRESENTATIONCONTEXT_COORDINATESPACEDIMENSION As String = "IFC4:IfcGeometricRepresentationContext.CoordinateSpaceDimension"
        Private Const IFC_GEOMETRICREPRESENTATIONCONTEXT_PRECISION As String = "IFC4:IfcGeometricRepresentationContext.Precision"
        Private Const IFC_GEOMETRICREPRESENTATIONCONTEXT_TABLE_NAME As String = "IFC4:IfcGeometricRepresentationContext"
        Private Const IFC_GEOMETRICREPRESENTATIONCONTEXT_TRUENORTH As String = "IFC4:IfcGeometricRepresentationContext.TrueNorth"
        Private Const IFC_GEOMETRICREPRESENTATIONCONTEXT_WORLDCOORDINATESYSTEM As String = "IFC4:IfcGeometricRepresentationContext.WorldCoordinateSystem"
    End Class

    Partial Public Class IfcGeometricRepresentationSubContext
        ''' <summary>
        ''' The sub-context keys use their own entity prefix: ParentContext, TargetScale, TargetView
        ''' and UserDefinedTargetView.
        ''' </summary>
        Private Const IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_PARENTCONTEXT As String = "IFC4:IfcGeometricRepresentationSubContext.ParentContext"
        Private Const IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TABLE_NAME As String = "IFC4:IfcGeometricRepresentationSubContext"
        Private Const IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TARGETSCALE As String = "IFC4:IfcGeometricRepresentationSubContext.TargetScale"
        Private Const IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_TARGETVIEW As String = "IFC4:IfcGeometricRepresentationSubContext.TargetView"
        Private Const IFC_GEOMETRICREPRESENTATIONSUBCONTEXT_USERDEFINEDTARGETVIEW As String = "IFC4:IfcGeometricRepresentationSubContext.UserDefinedTargetView"
    End Class

    Partial Public Class IfcGeometricSet
        Private Const IFC_GEOMETRICSET_ELEMENTS As String = "IFC4:IfcGeometricSet.Elements"
        Private Const IFC_GEOMETRICSET_TABLE_NAME As String = "IFC4:IfcGeometricSet"
    End Class

    Partial Public Class IfcLShapeProfileDef
        ''' <summary>
        ''' Another naming set starts here. The entity name plus the attribute name plus "Name"
        ''' gives an attribute key's constant, and the entity name plus "Table" gives the entity
        ''' key's. The "Name" suffix does not appear in any value.
        ''' </summary>
        Private Const IfcLShapeProfileDefDepthName As String = "IFC4:IfcLShapeProfileDef.Depth"
        Private Const IfcLShapeProfileDefEdgeRadiusName As String = "IFC4:IfcLShapeProfileDef.EdgeRadius"
        Private Const IfcLShapeProfileDefFilletRadiusName As String = "IFC4:IfcLShapeProfileDef.FilletRadius"
        Private Const IfcLShapeProfileDefLegSlopeName As String = "IFC4:IfcLShapeProfileDef.LegSlope"
        Private Const IfcLShapeProfileDefTable As String = "IFC4:IfcLShapeProfileDef"
        Private Const IfcLShapeProfileDefThicknessName As String = "IFC4:IfcLShapeProfileDef.Thickness"
        Private Const IfcLShapeProfileDefWidthName As String = "IFC4:IfcLShapeProfileDef.Width"
    End Class

    Partial Public Class IfcLightSourceDirectional
        ''' <summary>
        ''' The directional light has one attribute key, Orientation. IfcLightSourceSpot has its own
        ''' Orientation key.
        ''' </summary>
        Private Const IfcLightSourceDirectionalOrientationName As String = "IFC4:IfcLightSourceDirectional.Orientation"
        Private Const IfcLightSourceDirectionalTable As String = "IFC4:IfcLightSourceDirectional"
    End Class

    Partial Public Class IfcLightSourceGoniometric
        ''' <summary>
        ''' The goniometric light has six attribute keys plus the Table key.
        ''' </summary>
        Private Const IfcLightSourceGoniometricColourAppearanceName As String = "IFC4:IfcLightSourceGoniometric.ColourAppearance"
        Private Const IfcLightSourceGoniometricColourTemperatureName As String = "IFC4:IfcLightSourceGoniometric.ColourTemperature"
        Private Const IfcLightSourceGoniometricLightDistributionDataSourceName As String = "IFC4:IfcLightSourceGoniometric.LightDistributionDataSource"
        Private Const IfcLightSourceGoniometricLightEmissionSourceName As String = "IFC4:IfcLightSourceGoniometric.LightEmissionSource"
        Private Const IfcLightSourceGoniometricLuminousFluxName As String = "IFC4:IfcLightSourceGoniometric.LuminousFlux"
        Private Const IfcLightSourceGoniometricPositionName As String = "IFC4:IfcLightSourceGoniometric.Position"
        Private Const IfcLightSourceGoniometricTable As String = "IFC4:IfcLightSourceGoniometric"
    End Class

    Partial Public Class IfcLightSourcePositional
        Private Const IfcLightSourcePositionalConstantAttenuationName As String = "IFC4:IfcLightSourcePositional.ConstantAttenuation"
        Private Const IfcLightSourcePositionalDistanceAttenuationName As String = "IFC4:IfcLightSourcePositional.DistanceAttenuation"
        ''' <summary>
        ''' A Position key also exists under IfcLightSourceGoniometric. The two values differ in the
        ''' entity part.
        ''' </summary>
        Private Const IfcLightSourcePositionalPositionName As String = "IFC4:IfcLightSourcePositional.Position"
        Private Const IfcLightSourcePositionalQuadricAttenuationName As String = "IFC4:IfcLightSourcePositional.QuadricAttenuation"
        ''' <summary>
        ''' The positional light has five attribute keys: three attenuation keys, Position and
        ''' Radius.
        ''' </summary>
        Private Const IfcLightSourcePositionalRadiusName As String = "IFC4:IfcLightSourcePositional.Radius"
        Private Const IfcLightSourcePositionalTable As String = "IFC4:IfcLightSourcePositional"
    End Class

    Partial Public Class IfcLightSourceSpot
        ''' <summary>
        ''' The spot light has four attribute keys plus the Table key: BeamWidthAngle,
        ''' ConcentrationExponent, Orientation and SpreadAngle.
        ''' </summary>
        Private Const IfcLightSourceSpotBeamWidthAngleName As String = "IFC4:IfcLightSourceSpot.BeamWidthAngle"
        Private Const IfcLightSourceSpotConcentrationExponentName As String = "IFC4:IfcLightSourceSpot.ConcentrationExponent"
        Private Const IfcLightSourceSpotOrientationName As String = "IFC4:IfcLightSourceSpot.Orientation"
        Private Const IfcLightSourceSpotSpreadAngleName As String = "IFC4:IfcLightSourceSpot.SpreadAngle"
        Private Const IfcLightSourceSpotTable As String = "IFC4:IfcLightSourceSpot"
    End Class

    Partial Public Class IfcLine
        ''' <summary>
        ''' The values keep the short IFC attribute names Dir and Pnt as written.
        ''' </summary>
        Private Const IfcLineDirName As String = "IFC4:IfcLine.Dir"
        Private Const IfcLinePntName As String = "IFC4:IfcLine.Pnt"
        Private Const IfcLineTable As String = "IFC4:IfcLine"
    End Class

    Partial Public Class IfcLocalPlacement
        ''' <summary>
        ''' PlacementRelTo and RelativePlacement are the two attribute keys of IfcLocalPlacement.
        ''' </summary>
        Private Const IfcLocalPlacementPlacementRelToName As String = "IFC4:IfcLocalPlacement.PlacementRelTo"
        Private Const IfcLocalPlacementRelativePlacementName As String = "IFC4:IfcLocalPlacement.RelativePlacement"
        Private Const IfcLocalPlacementTable As String = "IFC4:IfcLocalPlacement"
    End Class

    Partial Public Class IfcLoop
        ''' <summary>
        ''' IfcLoop declares only its entity key here.
        ''' </summary>
        Private Const IfcLoopTable As String = "IFC4:IfcLoop"
    End Class

    Partial Public Class IfcManifoldSolidBrep
        ''' <summary>
        ''' IfcManifoldSolidBrep declares only the Outer attribute key here, and no entity key
        ''' stands beside it.
        ''' </summary>
        Private Const IfcManifoldSolidBrepOuterName As String = "IFC4:IfcManifoldSolidBrep.Outer"
    End Class

    Partial Public Class IfcRectangularTrimmedSurface
        ''' <summary>
        ''' Another naming set starts here. ifcEntityName holds the entity key in each class of this
        ''' group, and the attribute constants are all lower case. The values keep the IFC
        ''' capitalisation, so ifcrectangulartrimmedsurface_usense holds
        ''' "IFC4:IfcRectangularTrimmedSurface.Usense".
        ''' </summary>
        Private Const ifcEntityName As String = "IFC4:IfcRectangularTrimmedSurface"
        Private Const ifcrectangulartrimmedsurface_basissurface As String = "IFC4:IfcRectangularTrimmedSurface.BasisSurface"
        ''' <summary>
        ''' U1, U2, V1 and V2 are four separate attribute keys.
        ''' </summary>
        Private Const ifcrectangulartrimmedsurface_u1 As String = "IFC4:IfcRectangularTrimmedSurface.U1"
        Private Const ifcrectangulartrimmedsurface_u2 As String = "IFC4:IfcRectangularTrimmedSurface.U2"
        Private Const ifcrectangulartrimmedsurface_usense As String = "IFC4:IfcRectangularTrimmedSurface.Usense"
        Private Const ifcrectangulartrimmedsurface_v1 As String = "IFC4:IfcRectangularTrimmedSurface.V1"
        Private Const ifcrectangulartrimmedsurface_v2 As String = "IFC4:IfcRectangularTrimmedSurface.V2"
        Private Const ifcrectangulartrimmedsurface_vsense As String = "IFC4:IfcRectangularTrimmedSurface.Vsense"
    End Class

    Partial Public Class IfcRecurrencePattern
        ''' <summary>
        ''' ifcEntityName is declared again here. It is Private to each class, so the repeated name
        ''' does not clash.
        ''' </summary>
        Private Const ifcEntityName As String = "IFC4:IfcRecurrencePattern"
        Private Const ifcrecurrencepattern_interval As String = "IFC4:IfcRecurrencePattern.Interval"
        ''' <summary>
        ''' Interval, Occurrences, Position, RecurrenceType and TimePeriods each get one key under
        ''' the IfcRecurrencePattern prefix.
        ''' </summary>
        Private Const ifcrecurrencepattern_occurrences As String = "IFC4:IfcRecurrencePattern.Occurrences"
        Private Const ifcrecurrencepattern_position As String = "IFC4:IfcRecurrencePattern.Position"
        Private Const ifcrecurrencepattern_recurrencetype As String = "IFC4:IfcRecurrencePattern.RecurrenceType"
        Private Const ifcrecurrencepattern_timeperiods As String = "IFC4:IfcRecurrencePattern.TimePeriods"
    End Class

    Partial Public Class IfcReference
        Private Const ifcEntityName As String = "IFC4:IfcReference"
        ''' <summary>
        ''' IfcReference has four attribute keys. InnerReference is keyed like the others, as a
        ''' plain string.
        ''' </summary>
        Private Const ifcreference_attributeidentifier As String = "IFC4:IfcReference.AttributeIdentifier"
        Private Const ifcreference_innerreference As String = "IFC4:IfcReference.InnerReference"
        Private Const ifcreference_instancename As String = "IFC4:IfcReference.InstanceName"
        Private Const ifcreference_typeidentifier As String = "IFC4:IfcReference.TypeIdentifier"
    End Class

    Partial Public Class IfcRegularTimeSeries
        Private Const ifcEntityName As String = "IFC4:IfcRegularTimeSeries"
        ''' <summary>
        ''' TimeStep and Values are the two attribute keys of the regular time series.
        ''' </summary>
        Private Const ifcregulartimeseries_timestep As String = "IFC4:IfcRegularTimeSeries.TimeStep"
        Private Const ifcregulartimeseries_values As String = "IFC4:IfcRegularTimeSeries.Values"
    End Class

    Partial Public Class IfcReinforcementBarProperties
        Private Const ifcEntityName As String = "IFC4:IfcReinforcementBarProperties"
        ''' <summary>
        ''' The bar properties have six attribute keys, from BarCount to TotalCrossSectionArea, in
        ''' name order.
        ''' </summary>
        Private Const ifcreinforcementbarproperties_barcount As String = "IFC4:IfcReinforcementBarProperties.BarCount"
        Private Const ifcreinforcementbarproperties_barsurface As String = "IFC4:IfcReinforcementBarProperties.BarSurface"
        Private Const ifcreinforcementbarproperties_effectivedepth As String = "IFC4:IfcReinforcementBarProperties.EffectiveDepth"
        Private Const ifcreinforcementbarproperties_nominalbardiameter As String = "IFC4:IfcReinforcementBarProperties.NominalBarDiameter"
        Private Const ifcreinforcementbarproperties_steelgrade As String = "IFC4:IfcReinforcementBarProperties.SteelGrade"
        Private Const ifcreinforcementbarproperties_totalcrosssectionarea As String = "IFC4:IfcReinforcementBarProperties.TotalCrossSectionArea"
    End Class

    Partial Public Class IfcReinforcementDefinitionProperties
        Private Const ifcEntityName As String = "IFC4:IfcReinforcementDefinitionProperties"
        ''' <summary>
        ''' DefinitionType and ReinforcementSectionDefinitions are the attribute keys of the
        ''' reinforcement definition properties.
        ''' </summary>
        Private Const ifcreinforcementdefinitionproperties_definitiontype As String = "IFC4:IfcReinforcementDefinitionProperties.DefinitionType"
        Private Const ifcreinforcementdefinitionproperties_reinforcementsectiondefinitions As String = "IFC4:IfcReinforcementDefinitionProperties.ReinforcementSectionDefinitions"
    End Class

    Partial Public Class IfcRelServicesBuildings
        ''' <summary>
        ''' The last naming set starts here. FIELDID_ plus the entity plus _ plus the attribute
        ''' holds an attribute key, and TABLEID_ plus the entity holds the entity key. FIELDID_
        ''' names sort before TABLEID_.
        ''' </summary>
        Private Const FIELDID_IfcRelServicesBuildings_RelatedBuildings As String = "IFC4:IfcRelServicesBuildings.RelatedBuildings"
        Private Const FIELDID_IfcRelServicesBuildings_RelatingSystem As String = "IFC4:IfcRelServicesBuildings.RelatingSystem"
        Private Const TABLEID_IfcRelServicesBuildings As String = "IFC4:IfcRelServicesBuildings"
    End Class

    Partial Public Class IfcRelSpaceBoundary
        ''' <summary>
        ''' The space boundary has five attribute keys and one entity key.
        ''' </summary>
        Private Const FIELDID_IfcRelSpaceBoundary_ConnectionGeometry As String = "IFC4:IfcRelSpaceBoundary.ConnectionGeometry"
        Private Const FIELDID_IfcRelSpaceBoundary_InternalOrExternalBoundary As String = "IFC4:IfcRelSpaceBoundary.InternalOrExternalBoundary"
        Private Const FIELDID_IfcRelSpaceBoundary_PhysicalOrVirtualBoundary As String = "IFC4:IfcRelSpaceBoundary.PhysicalOrVirtualBoundary"
        Private Const FIELDID_IfcRelSpaceBoundary_RelatedBuildingElement As String = "IFC4:IfcRelSpaceBoundary.RelatedBuildingElement"
        Private Const FIELDID_IfcRelSpaceBoundary_RelatingSpace As String = "IFC4:IfcRelSpaceBoundary.RelatingSpace"
        Private Const TABLEID_IfcRelSpaceBoundary As String = "IFC4:IfcRelSpaceBoundary"
    End Class

    Partial Public Class IfcRelSpaceBoundary1stLevel
        ''' <summary>
        ''' The 1stLevel entity adds one attribute key, ParentBoundary, under its own prefix. The
        ''' digit stays as written in both the constant name and the value.
        ''' </summary>
        Private Const FIELDID_IfcRelSpaceBoundary1stLevel_ParentBoundary As String = "IFC4:IfcRelSpaceBoundary1stLevel.ParentBoundary"
        Private Const TABLEID_IfcRelSpaceBoundary1stLevel As String = "IFC4:IfcRelSpaceBoundary1stLevel"
    End Class

    Partial Public Class IfcRelSpaceBoundary2ndLevel
        ''' <summary>
        ''' The 2ndLevel entity adds the CorrespondingBoundary key under its own prefix.
        ''' </summary>
        Private Const FIELDID_IfcRelSpaceBoundary2ndLevel_CorrespondingBoundary As String = "IFC4:IfcRelSpaceBoundary2ndLevel.CorrespondingBoundary"
        Private Const TABLEID_IfcRelSpaceBoundary2ndLevel As String = "IFC4:IfcRelSpaceBoundary2ndLevel"
    End Class

    Partial Public Class IfcRelVoidsElement
        ''' <summary>
        ''' The voids relationship has two attribute keys, one for the opening and one for the
        ''' building element it cuts.
        ''' </summary>
        Private Const FIELDID_IfcRelVoidsElement_RelatedOpeningElement As String = "IFC4:IfcRelVoidsElement.RelatedOpeningElement"
        Private Const FIELDID_IfcRelVoidsElement_RelatingBuildingElement As String = "IFC4:IfcRelVoidsElement.RelatingBuildingElement"
        Private Const TABLEID_IfcRelVoidsElement As String = "IFC4:IfcRelVoidsElement"
    End Class

    Partial Public Class IfcReparametrisedCompositeCurveSegment
        ''' <summary>
        ''' One attribute key, ParamLength, plus the entity key.
        ''' </summary>
        Private Const FIELDID_IfcReparametrisedCompositeCurveSegment_ParamLength As String = "IFC4:IfcReparametrisedCompositeCurveSegment.ParamLength"
        Private Const TABLEID_IfcReparametrisedCompositeCurveSegment As String = "IFC4:IfcReparametrisedCompositeCurveSegment"
    End Class

    Partial Public Class IfcRepresentation
        ''' <summary>
        ''' IfcRepresentation declares four attribute keys here and no TABLEID_ constant.
        ''' </summary>
        Private Const FIELDID_IfcRepresentation_ContextOfItems As String = "IFC4:IfcRepresentation.ContextOfItems"
        Private Const FIELDID_IfcRepresentation_Items As String = "IFC4:IfcRepresentation.Items"
        Private Const FIELDID_IfcRepresentation_RepresentationIdentifier As String = "IFC4:IfcRepresentation.RepresentationIdentifier"
        Private Const FIELDID_IfcRepresentation_RepresentationType As String = "IFC4:IfcRepresentation.RepresentationType"
    End Class

    Partial Public Class IfcRepresentationContext
        ''' <summary>
        ''' ContextIdentifier and ContextType are the only keys declared for
        ''' IfcRepresentationContext here.
        ''' </summary>
        Private Const FIELDID_IfcRepresentationContext_ContextIdentifier As String = "IFC4:IfcRepresentationContext.ContextIdentifier"
        Private Const FIELDID_IfcRepresentationContext_ContextType As String = "IFC4:IfcRepresentationContext.ContextType"
    End Class

    Partial Public Class IfcRepresentationMap
        ''' <summary>
        ''' MappedRepresentation and MappingOrigin, plus the entity key.
        ''' </summary>
        Private Const FIELDID_IfcRepresentationMap_MappedRepresentation As String = "IFC4:IfcRepresentationMap.MappedRepresentation"
        Private Const FIELDID_IfcRepresentationMap_MappingOrigin As String = "IFC4:IfcRepresentationMap.MappingOrigin"
        Private Const TABLEID_IfcRepresentationMap As String = "IFC4:IfcRepresentationMap"
    End Class

    Partial Public Class IfcResource
        ''' <summary>
        ''' Identification and LongDescription are keyed under the IfcResource prefix, with no
        ''' entity key declared beside them here.
        ''' </summary>
        Private Const FIELDID_IfcResource_Identification As String = "IFC4:IfcResource.Identification"
        Private Const FIELDID_IfcResource_LongDescription As String = "IFC4:IfcResource.LongDescription"
    End Class

End Namespace
