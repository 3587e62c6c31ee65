Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ' The source-key prefixes, delimiters and metadata item names TryGetIFC2x3FlatIdentity
    ' (Identities.Ifc2x3FlatIdentity.vb) reads, written from that reader: each prefix is the fixed part of one of the
    ' IFC_FLAT_* key formats above, and each metadata name is the item the matching flat-identity
    ' builder (Identities.FlatIdentities.vb, Identities.IdentityQueries.vb) writes, in the order the IFC2x3 builder takes them.
    Private Const ms_namespace As String = "IFC:F:"
    ''' <summary>
    ''' Separates the namespace from the key codes. It is the same colon as the value delimiter
    ''' below, so both boundaries in a key use one character.
    ''' </summary>
    Private Const ms_namespace_delimeter As String = ":"
    Private Const ms_value_delimeter As String = ":"
    ''' <summary>
    ''' Each prefix below is ms_namespace followed by a short code and a closing colon. The closing
    ''' colon keeps codes that start the same way apart. For example, "IFC:F:IAD:" does not start
    ''' with "IFC:F:IA:", because their ninth characters are D and colon, so a StartsWith test on
    ''' one prefix never matches the other.
    ''' </summary>
    Private Const SpatialStructureElement As String = "IFC:F:IA:"
    Private Const SpatialStructureElementType As String = "IFC:F:TA:"
    Private Const SpatialStructureElementForeignAttribute As String = "IFC:F:FA:"
    Private Const SpatialStructureElementProperty As String = "IFC:F:IP:"
    Private Const SpatialStructureElementTypeProperty As String = "IFC:F:TP:"
    Private Const SpatialStructureElementQuantity As String = "IFC:F:IQ:"
    Private Const SpatialStructureElementTypeQuantity As String = "IFC:F:TQ:"
    Private Const SpatialStructureElementUnit As String = "IFC:F:U:"
    Private Const SpatialStructureElementActor As String = "IFC:F:AO:"
    Private Const SpatialStructureElementMaterial As String = "IFC:F:IM:"
    Private Const SpatialStructureElementTypeMaterial As String = "IFC:F:TM:"
    Private Const SpatialStructureElementClassification As String = "IFC:F:ICR:"
    Private Const SpatialStructureElementTypeClassification As String = "IFC:F:TCR:"
    ''' <summary>
    ''' "IFC:F:IPR:" and the property prefix "IFC:F:IP:" also differ at their ninth character, R
    ''' against colon, so neither is a prefix of the other.
    ''' </summary>
    Private Const SpatialStructureElementProfile As String = "IFC:F:IPR:"
    Private Const SpatialStructureElementTypeProfile As String = "IFC:F:TPR:"
    Private Const SpatialStructureElementAddress As String = "IFC:F:IAD:"
    Private Const SpatialStructureElementApplicationAssignment As String = "IFC:F:IAP:"
    Private Const SpatialStructureElementSpecialPropertySet As String = "IFC:F:ISP:"

    ''' <summary>
    ''' These are the metadata item names used together with the prefixes. Each one aliases a shared
    ''' constant, so its value follows that constant.
    ''' </summary>
    Private Const ms_type_predefinedtype_key As String = Constants_MetaTypeAttributeName
    Private Const ms_propertyset_entity_key As String = Constants_MetaParentEntityName
    Private Const ms_propertyset_name_key As String = Constants_MetaPropertySet
    Private Const ms_propertyset_property_key As String = Constants_MetaPropertyName
    Private Const ms_propertyset_nominalvalue_type_key As String = Constants_MetaTypeName
    ''' <summary>
    ''' This is the same constant as ms_propertyset_entity_key, so property-set and quantity-set
    ''' keys store their parent entity under one item name.
    ''' </summary>
    Private Const ms_quantityset_entity_key As String = Constants_MetaParentEntityName
    Private Const ms_quantityset_name_key As String = Constants_MetaElementQuantityName
    Private Const ms_propertyset_quantity_value_type_key As String = Constants_MetaQuantityName
    ''' <summary>
    ''' The six classification-reference item names come from MetadataConstants, not from the
    ''' Constants_Meta* values above, so their values change with that class.
    ''' </summary>
    Private Const ms_classificationreference_source_name_key As String = MetadataConstants.AttributeName.ClassificationReferenceAttributeName
    Private Const ms_classificationreference_source_location_key As String = MetadataConstants.ReferencedEntityName.ClassificationName
    Private Const ms_classificationreference_edition_key As String = MetadataConstants.ReferencedEntityName.IfcClassificationReferenceObjectName
    Private Const ms_classificationreference_classification_reference_key As String = MetadataConstants.IfcClassificationReference.IfcSource
    Private Const ms_classificationreference_reference_name_key As String = MetadataConstants.IfcClassificationReference.IfcEdition
    Private Const ms_classificationreference_reference_description_key As String = MetadataConstants.IfcClassificationReference.IfcName

End Class
End Namespace
