Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

    ' The metadata item names and display formats that the flat-identity builders (Identities.FlatIdentities.vb,
    ' Identities.IdentityQueries.vb) write and TryGetFlatIfcIdentityKey reads back, written from those callers.
    ' Item names are upper case because the reader compares elementName.ToUpper(); where the IFC2x3
    ' library keeps the same item, its name is used.
    Private Const Constants_MetaElementName As String = IFC2x3.Identities.META_KEY_SOURCE
    ''' <summary>
    ''' Reusing the IFC2x3 key means the reader finds the type-context flag under the same item name
    ''' whichever library wrote it.
    ''' </summary>
    Private Const Constants_MetaTypeContext As String = IFC2x3.Identities.META_KEY_ISTYPEOBJECT
    ''' <summary>
    ''' This literal is not drawn from the IFC2x3 library, and the type-attribute element name is an
    ''' alias of it, so editing it changes both cases.
    ''' </summary>
    Private Const Constants_MetaElementName_Attribute As String = "ATTRIBUTE"
    ' Type attributes are read back under the attribute case, whose type-context branch handles them.
    Private Const Constants_MetaElementName_TypeAttribute As String = Constants_MetaElementName_Attribute
    ''' <summary>
    ''' The element-name constants take IFC2x3 META_VALUE constants, so they are values stored under
    ''' the element-name item, while these attribute names take META_KEY constants and are item
    ''' names.
    ''' </summary>
    Private Const Constants_MetaAttributeName As String = IFC2x3.Identities.META_KEY_DIRECTATTRIBUTE
    Private Const Constants_MetaTypeAttributeName As String = IFC2x3.Identities.META_KEY_TYPEATTRIBUTE
    Private Const Constants_MetaElementName_ForeignAttribute As String = IFC2x3.Identities.META_VALUE_FOREIGN
    ''' <summary>
    ''' Like UNITKEY, PARENTENTITY and REFERENCEATTRIBUTE below, this item has no IFC2x3
    ''' counterpart, so it must stay upper case to match the reader's comparison.
    ''' </summary>
    Private Const Constants_MetaForeignIdentifier As String = "FOREIGNIDENTIFIER"
    Private Const Constants_MetaPropertySet As String = IFC2x3.Identities.META_KEY_PROPERTYSET
    Private Const Constants_MetaPropertyName As String = IFC2x3.Identities.META_KEY_PROPERTY
    Private Const Constants_MetaTypeName As String = IFC2x3.Identities.META_KEY_TYPENAME
    Private Const Constants_MetaColumnType As String = IFC2x3.Identities.META_KEY_COLUMNTYPE
    Private Const Constants_MetaElementName_Quantity As String = "QUANTITY"
    Private Const Constants_MetaElementQuantityName As String = IFC2x3.Identities.META_KEY_ELEMENTQUANTITYNAME
    Private Const Constants_MetaQuantityName As String = IFC2x3.Identities.META_KEY_QUANTITYNAME
    Private Const Constants_MetaQuantityType As String = IFC2x3.Identities.META_KEY_QUANTITYTYPE
    Private Const Constants_MetaElementName_Unit As String = IFC2x3.Identities.META_VALUE_UNIT
    Private Const Constants_MetaUnitKey As String = "UNITKEY"
    Private Const Constants_MetaElementName_ActorOrganization As String = IFC2x3.Identities.META_VALUE_ACTORORGANIZATION
    Private Const Constants_MetaElementName_ActorPerson As String = IFC2x3.Identities.META_VALUE_ACTORPERSON
    Private Const Constants_MetaElementName_Address As String = IFC2x3.Identities.META_VALUE_ADDRESS
    Private Const Constants_MetaElementName_Profile As String = IFC2x3.Identities.META_VALUE_PROFILE
    Private Const Constants_MetaElementName_Material As String = IFC2x3.Identities.META_VALUE_MATERIAL
    Private Const Constants_MetaElementName_SpecialPropertySet As String = IFC2x3.Identities.META_VALUE_SPECIALPROPERTYSET
    Private Const Constants_MetaParentEntityName As String = "PARENTENTITY"
    Private Const Constants_MetaActorOrganizationAttribute As String = "REFERENCEATTRIBUTE"
    Private Const Constants_MetaMaterialAttributeName As String = IFC2x3.Identities.META_KEY_MATERIALATTRIBUTE
    ''' <summary>
    ''' The related-entity item shares its name with the IFC2x3 material-object key.
    ''' </summary>
    Private Const Constants_MetaRelatedEntity As String = IFC2x3.Identities.META_KEY_MATERIALOBJECT

    ''' <summary>
    ''' With "Door" as {0}, the name reads "Door (type)".
    ''' </summary>
    Private Const Constants_TypeNameFormat As String = "{0} (type)"
    ''' <summary>
    ''' With {0} "Height" and {1} "Wall", the name reads "Height of Wall (type)".
    ''' </summary>
    Private Const Constants_TypeNameFormat2 As String = "{0} of {1} (type)"
    Private Const Constants_OccurenciesInUnitsBasedOnFormat As String = "Occurrences in units based on {0}"
    ''' <summary>
    ''' This is appended, not formatted, so it carries its own leading space: "Owner" becomes "Owner
    ''' organization".
    ''' </summary>
    Private Const Constants_OrganizationIdentityNamePostFix As String = " organization"
    ''' <summary>
    ''' This is the same "of" pattern as the two-part type name, minus the "(type)" suffix.
    ''' </summary>
    Private Const Constants_OccurencyOf As String = "{0} of {1}"
    Private Const Constants_MaterialIdentityNameFormat As String = "{0} material"
    ''' <summary>
    ''' With "Beam" as {0}, the description reads "Material of Beam", while the name format gives
    ''' "Beam material".
    ''' </summary>
    Private Const Constants_MaterialIdentityDescriptionFormat As String = "Material of {0}"

End Class
End Namespace
