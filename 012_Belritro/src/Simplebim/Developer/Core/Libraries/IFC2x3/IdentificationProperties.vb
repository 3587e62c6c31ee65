Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    ''' <summary>
    ''' Metadata keys that Identities.vb sets on flat identities; they carry the values of the
    ''' matching META_KEY constants of Identities.
    ''' </summary>
    Friend NotInheritable Class IdentificationProperties
        Friend Const IsSemantic As String = Identities.META_KEY_FLAT_IDENTITY
        Friend Const IsType As String = Identities.META_KEY_ISTYPEOBJECT
        Friend Const IsClassifiableBy As String = Identities.META_KEY_SOURCE
        Friend Const PropertySetName As String = Identities.META_KEY_PROPERTYSET
        Friend Const PropertyName As String = Identities.META_KEY_PROPERTY
        Friend Const ModelTypeName As String = Identities.META_KEY_TYPENAME
        Friend Const ColumnType As String = Identities.META_KEY_COLUMNTYPE
        Friend Const ElementQuantityName As String = Identities.META_KEY_ELEMENTQUANTITYNAME
        Friend Const QuantityName As String = Identities.META_KEY_QUANTITYNAME
        Friend Const QuantityType As String = Identities.META_KEY_QUANTITYTYPE
    End Class

    ''' <summary>
    ''' Values of IdentificationProperties.IsClassifiableBy: the META_VALUE branch names of Identities.
    ''' </summary>
    Friend NotInheritable Class IdentificationClasses
        Friend Const FlatProfile As String = Identities.META_VALUE_PROFILE
        Friend Const FlatPropertySet As String = Identities.META_VALUE_PROPERTYSET
        ' The text of META_VALUE_ELEMENTQUANTITY, which is marked obsolete as an error.
        Friend Const FlatQuantity As String = "ELEMENTQUANTITY"
        Friend Const FlatSpecialPropertySet As String = Identities.META_VALUE_SPECIALPROPERTYSET
        Friend Const FlatUnit As String = Identities.META_VALUE_UNIT
        Friend Const FlatActorOrganization As String = Identities.META_VALUE_ACTORORGANIZATION
        Friend Const FlatActorPerson As String = Identities.META_VALUE_ACTORPERSON
        Friend Const FlatAddress As String = Identities.META_VALUE_ADDRESS
        Friend Const FlatSystem As String = Identities.META_VALUE_SYSTEMNAME
    End Class

    ''' <summary>
    ''' Metadata key that Classifications.TypeHierarchyItems.vb sets on type hierarchy classifications: the
    ''' META_KEY_TYPEOBJECT constant of Identities.
    ''' </summary>
    Friend NotInheritable Class TypeHierarchyMetadata
        Friend Const key As String = Identities.META_KEY_TYPEOBJECT
    End Class

End Namespace
