' Builds and reads back the "flat" identities that the IFC4 library registers in a Cube's identity
' collection. These cover attributes, foreign attributes, property values, quantities, units,
' actors and materials. Each Get...Identity generator computes a key with a matching
' Get...IdentityKey function, adds the identity to cube.Identities, and tags its Metadata with the
' common element-language marker, an element name and the names that went into the key.
' TryGetFlatIfcIdentityKey runs the other way: it reads those metadata items back and calls the
' same key function again, so both sides must agree on which metadata item holds which argument.
' The valueless type-context marker selects the ...ForType key variants.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

#Region "Identity key generators"

    ''' <summary>
    ''' Rebuilds the flat key of an existing identity from its metadata alone. Returns True and sets
    ''' key only when a key function produced a non-blank string. On any failure key keeps whatever
    ''' the caller passed in, so callers should check the return value rather than the argument.
    ''' </summary>
    Public Shared Function TryGetFlatIfcIdentityKey(identity As IdentityBase, ByRef key As String) As Boolean
        Dim result As String = Nothing
        Dim elementName As String = Nothing
        ' Identities without metadata, without the common element-language marker or without an
        ' element name skip the Select entirely and fall through to the False return. AndAlso
        ' short-circuits, so Contains and TryGetValue are never reached on a null Metadata.
        If identity.Metadata IsNot Nothing AndAlso
            identity.Metadata.Contains(MetadataCollection.ElementLanguageCommon) AndAlso
            identity.Metadata.TryGetValue(Constants_MetaElementName, elementName) Then
            ' Only the presence of this item matters; the generators set it without a value. Its
            ' existence switches the Attribute, PropertySet, Quantity, Material and Profile
            ' branches to their ForType key functions.
            Dim typeContext As Boolean = identity.Metadata.Contains(Constants_MetaTypeContext)
            ' The stored element name is upper-cased before it is compared with the Case
            ' constants. An element name that matches no Case leaves result as Nothing, which ends
            ' in False.
            Select Case elementName.ToUpper()
                Case Constants_MetaElementName_Attribute
                    ' Type-context attributes are keyed from the type attribute name item and
                    ' others from the attribute name item; if the needed item is absent, result
                    ' stays Nothing. Example: metadata with the attribute element name and
                    ' attribute name "Name" but no type-context marker yields
                    ' GetFlatAttributeIdentityKey("Name") and a True return.
                    If typeContext Then
                        Dim typeAttributeName As String = Nothing
                        If identity.Metadata.TryGetValue(Constants_MetaTypeAttributeName, typeAttributeName) Then
                            result = GetFlatAttributeIdentityKeyForType(typeAttributeName)
                        End If
                    Else
                        Dim attributeName As String = Nothing
                        If identity.Metadata.TryGetValue(Constants_MetaAttributeName, attributeName) Then
                            result = GetFlatAttributeIdentityKey(attributeName)
                        End If
                    End If
                Case Constants_MetaElementName_ForeignAttribute
                    Dim identifier As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaForeignIdentifier, identifier) Then
                        result = GetFlatForeignAttributeIdentityKey(identifier)
                    End If
                Case Constants_MetaPropertySet
                    Dim propertySetName As String = Nothing
                    Dim propertyName As String = Nothing
                    Dim typeName As String = Nothing
                    ' All three items (property set, property name and type name) must be present,
                    ' or AndAlso stops and no key is produced. These are the same three values the
                    ' property generators write, so a property identity created there can have its
                    ' key recomputed here.
                    If identity.Metadata.TryGetValue(Constants_MetaPropertySet, propertySetName) AndAlso
                            identity.Metadata.TryGetValue(Constants_MetaPropertyName, propertyName) AndAlso
                            identity.Metadata.TryGetValue(Constants_MetaTypeName, typeName) Then
                        If typeContext Then
                            result = GetFlatPropertySingleValueIdentityKeyForType(propertySetName, propertyName, typeName)
                        Else
                            result = GetFlatPropertySingleValueIdentityKey(propertySetName, propertyName, typeName)
                        End If
                    End If
                ' Quantity keys need both the element quantity name and the quantity name. The
                ' quantity type that the generators also store is not part of the key.
                Case Constants_MetaElementName_Quantity
                    Dim elementQuantityName As String = Nothing
                    Dim quantityName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaElementQuantityName, elementQuantityName) AndAlso
                            identity.Metadata.TryGetValue(Constants_MetaQuantityName, quantityName) Then
                        If typeContext Then
                            result = GetFlatQuantityIdentityKeyForType(elementQuantityName, quantityName)
                        Else
                            result = GetFlatQuantityIdentityKey(elementQuantityName, quantityName)
                        End If
                    End If
                ' Unit keys depend only on the unit key item written by GetFlatUnitIdentity; the
                ' unit name is not read back.
                Case Constants_MetaElementName_Unit
                    Dim unitKey As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaUnitKey, unitKey) Then
                        result = GetFlatUnitIdentityKey(unitKey)
                    End If
                ' Organization keys combine the parent entity name with the attribute name stored
                ' under Constants_MetaActorOrganizationAttribute, the two items
                ' GetFlatActorOrganizationIdentity writes.
                Case Constants_MetaElementName_ActorOrganization
                    Dim parentEntityName As String = Nothing
                    Dim organizationAttribueName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaParentEntityName, parentEntityName) AndAlso
                            identity.Metadata.TryGetValue(Constants_MetaActorOrganizationAttribute, organizationAttribueName) Then
                        result = GetFlatActorOrganizationIdentityKey(parentEntityName, organizationAttribueName)
                    End If
                ' Material keys use only the material attribute name. The related entity item that
                ' GetFlatMaterialIdentity also stores is not needed to rebuild the key.
                Case Constants_MetaElementName_Material
                    Dim materialAttributeName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaMaterialAttributeName, materialAttributeName) Then
                        If typeContext Then
                            result = GetFlatMaterialIdentityKeyForType(materialAttributeName)
                        Else
                            result = GetFlatMaterialIdentityKey(materialAttributeName)
                        End If
                    End If
                ' The Profile, Address and ActorPerson branches read their attribute name from the
                ' Constants_MetaActorOrganizationAttribute item, the same item the organization
                ' branch uses.
                Case Constants_MetaElementName_Profile
                    Dim attributeName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaActorOrganizationAttribute, attributeName) Then
                        If typeContext Then
                            result = GetFlatProfileIdentityKeyForType(attributeName)
                        Else
                            result = GetFlatProfileIdentityKey(attributeName)
                        End If
                    End If
                ' Address and ActorPerson keys, like organization keys, need the parent entity
                ' name as well as the attribute name; if either is missing, result stays Nothing.
                Case Constants_MetaElementName_Address
                    Dim parentEntityName As String = Nothing
                    Dim addressAttributeName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaParentEntityName, parentEntityName) AndAlso
                         identity.Metadata.TryGetValue(Constants_MetaActorOrganizationAttribute, addressAttributeName) Then
                        result = GetFlatAddressIdentityKey(parentEntityName, addressAttributeName)
                    End If
                Case Constants_MetaElementName_ActorPerson
                    Dim parentEntityName As String = Nothing
                    Dim personAttributeName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaParentEntityName, parentEntityName) AndAlso
                                            identity.Metadata.TryGetValue(Constants_MetaActorOrganizationAttribute, personAttributeName) Then
                        result = GetFlatActorPersonIdentityKey(parentEntityName, personAttributeName)
                    End If
                ' The special property set name is taken from the parent entity name item and
                ' passed first, followed by the property set and property names. All three items
                ' must be present.
                Case Constants_MetaElementName_SpecialPropertySet
                    Dim specialPropertySetName As String = Nothing
                    Dim propertySetName As String = Nothing
                    Dim propertyName As String = Nothing
                    If identity.Metadata.TryGetValue(Constants_MetaPropertySet, propertySetName) AndAlso
                            identity.Metadata.TryGetValue(Constants_MetaPropertyName, propertyName) AndAlso
                            identity.Metadata.TryGetValue(Constants_MetaParentEntityName, specialPropertySetName) Then
                        result = GetFlatSpecialPropertySetIdentityKey(specialPropertySetName, propertySetName, propertyName)
                    End If
            End Select
        End If

        ' A key function that returns an empty or whitespace-only string counts the same as no
        ' match, so such identities report False.
        If String.IsNullOrWhiteSpace(result) Then
            Return False
        Else
            key = result
            Return True
        End If
    End Function

#End Region

#Region "Generation of identity in the metamodel"


#Region "Attributes"

    ''' <summary>
    ''' Registers a non-type attribute identity whose name and description are both the raw
    ''' attribute name. The metadata written below is exactly what TryGetFlatIfcIdentityKey reads to
    ''' recompute GetFlatAttributeIdentityKey for it later.
    ''' </summary>
    Public Shared Function GetFlatAttributeIdentity(attributeName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatAttributeIdentityKey(attributeName), attributeName, attributeName, DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_Attribute)
            .SetItem(Constants_MetaAttributeName, attributeName)
        End With
        Return result
    End Function

    Public Shared Function GetFlatAttributeIdentityForType(typeAttributeName As String, cube As Cube) As SemanticIdentity
        ' The displayed name is the natural-language form of the type attribute name inserted into
        ' Constants_TypeNameFormat, while the description keeps the raw name.
        Dim result = cube.Identities.Add(GetFlatAttributeIdentityKeyForType(typeAttributeName), String.Format(Constants_TypeNameFormat, GetNaturalLanguageName(typeAttributeName, False)), typeAttributeName, DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            ' Its presence is what TryGetFlatIfcIdentityKey checks when choosing the ForType key
            ' variants.
            .SetItem(Constants_MetaTypeContext)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_TypeAttribute)
            .SetItem(Constants_MetaTypeAttributeName, typeAttributeName)
        End With
        Return result
    End Function

#End Region

#Region "Foreign attributes"

    ''' <summary>
    ''' Name and description come from the caller, but only the identifier goes into the key and
    ''' into metadata. Two calls with the same identifier and different names therefore target the
    ''' same key.
    ''' </summary>
    Public Shared Function GetFlatForeignAttributeIdentity(identifier As String, name As String, description As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatForeignAttributeIdentityKey(identifier), name, description, DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_ForeignAttribute)
            .SetItem(Constants_MetaForeignIdentifier, identifier)
        End With
        Return result
    End Function

#End Region

#Region "Properties"


    ''' <summary>
    ''' Unlike most generators here, this one looks the key up first and returns any identity
    ''' already registered under it, so repeated calls for the same property set, property name and
    ''' type name share one identity. The metadata, including the column type, is written only when
    ''' the identity is newly added. A later call with a different column type leaves the stored one
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetFlatPropertySingleValueIdentity(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, cube As Cube) As SemanticIdentity

        Dim result As IdentityBase = Nothing

        Dim key As String = GetFlatPropertySingleValueIdentityKey(propertySetName, propertyName, typename)

        ' On success TryGetValue fills result with the existing identity, which is returned as is;
        ' only on failure is a new one added.
        If cube.Identities.TryGetValue(key, result) = False Then
            ' The name is the natural-language form of the property name, and the description
            ' comes from PropertySets.GetPropertyDescription for the set and property pair.
            result = cube.Identities.Add(key, GetNaturalLanguageName(propertyName, False), PropertySets.GetPropertyDescription(propertySetName, propertyName), DC.Identities.GetBsiIdentificationSource(cube))


            With result.Metadata
                .SetItem(MetadataCollection.ElementLanguageCommon)
                .SetItem(Constants_MetaElementName, Constants_MetaPropertySet)
                .SetItem(Constants_MetaPropertySet, propertySetName)
                .SetItem(Constants_MetaPropertyName, propertyName)
                .SetItem(Constants_MetaTypeName, typename)
                .SetItem(Constants_MetaColumnType, columnType)
            End With
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses the same look-up-then-add pattern as GetFlatPropertySingleValueIdentity, but keys with
    ''' the ForType key function, names through Constants_TypeNameFormat and adds the type-context
    ''' marker.
    ''' </summary>
    Public Shared Function GetFlatPropertySingleValueIdentityForType(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, cube As Cube) As SemanticIdentity

        Dim result As IdentityBase = Nothing

        Dim key As String = GetFlatPropertySingleValueIdentityKeyForType(propertySetName, propertyName, typename)

        If cube.Identities.TryGetValue(key, result) = False Then
            ' The key is computed again from the same arguments rather than reusing key. Both
            ' computations must stay in step so that the lookup and the add use the same key.
            result = cube.Identities.Add(GetFlatPropertySingleValueIdentityKeyForType(propertySetName, propertyName, typename), String.Format(Constants_TypeNameFormat, GetNaturalLanguageName(propertyName, False)), PropertySets.GetPropertyDescription(propertySetName, propertyName), DC.Identities.GetBsiIdentificationSource(cube))
            With result.Metadata
                .SetItem(MetadataCollection.ElementLanguageCommon)
                .SetItem(Constants_MetaTypeContext)
                .SetItem(Constants_MetaElementName, Constants_MetaPropertySet)
                .SetItem(Constants_MetaPropertySet, propertySetName)
                .SetItem(Constants_MetaPropertyName, propertyName)
                .SetItem(Constants_MetaTypeName, typename)
                .SetItem(Constants_MetaColumnType, columnType)
            End With
        End If
        Return result
    End Function

#End Region

#Region "Quantities"

    ''' <summary>
    ''' Adds the identity directly, without a prior lookup. The description comes from
    ''' ElementQuantities.GetQuantityDescription, the only place parentEntityName is passed here.
    ''' The quantity type is stored as metadata but does not enter the key.
    ''' </summary>
    Public Shared Function GetFlatQuantityIdentity(parentEntityName As String, elementQuantityName As String, quantityName As String, quantityType As String, cube As Cube) As SemanticIdentity

        Dim result = cube.Identities.Add(GetFlatQuantityIdentityKey(elementQuantityName, quantityName), GetNaturalLanguageName(quantityName, False), ElementQuantities.GetQuantityDescription(parentEntityName, elementQuantityName, quantityName), DC.Identities.GetBsiIdentificationSource(cube))

        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_Quantity)
            .SetItem(Constants_MetaElementQuantityName, elementQuantityName)
            .SetItem(Constants_MetaQuantityName, quantityName)
            .SetItem(Constants_MetaQuantityType, quantityType)
        End With
        Return result
    End Function

    Public Shared Function GetFlatQuantityIdentityForType(parentEntityName As String, elementQuantityName As String, quantityName As String, quantityType As String, cube As Cube) As SemanticIdentity

        ' In type context the description is Constants_TypeNameFormat2 filled with the element
        ' quantity name and then the parent entity name, not a looked-up description. The
        ' displayed name is built the same way as in the occurrence variant.
        Dim result = cube.Identities.Add(GetFlatQuantityIdentityKeyForType(elementQuantityName, quantityName), GetNaturalLanguageName(quantityName, False), String.Format(Constants_TypeNameFormat2, elementQuantityName, parentEntityName), DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaTypeContext)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_Quantity)
            .SetItem(Constants_MetaElementQuantityName, elementQuantityName)
            .SetItem(Constants_MetaQuantityName, quantityName)
            .SetItem(Constants_MetaQuantityType, quantityType)
        End With
        Return result
    End Function

#End Region

#Region "Units and conversion based units"

    ''' <summary>
    ''' Both strings start empty and are passed ByRef to DC.Units.GetUnitKeyAndName; whatever they
    ''' hold afterwards goes to the string overload.
    ''' </summary>
    Public Shared Function GetFlatUnitIdentity(unitType As UnitType, cube As Cube) As SemanticIdentity
        Dim unitName As String = String.Empty
        Dim unitKey As String = String.Empty
        DC.Units.GetUnitKeyAndName(unitType, unitKey, unitName)
        Return GetFlatUnitIdentity(unitKey, unitName, cube)
    End Function

    ''' <summary>
    ''' Keys the identity by unit key alone. The name is the supplied unit name, and the description
    ''' is Constants_OccurenciesInUnitsBasedOnFormat filled with the lower-cased unit key. Only the
    ''' unit key goes into metadata, which is all TryGetFlatIfcIdentityKey reads for units.
    ''' </summary>
    Public Shared Function GetFlatUnitIdentity(unitKey As String, unitName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatUnitIdentityKey(unitKey), unitName, String.Format(Constants_OccurenciesInUnitsBasedOnFormat, unitKey.ToLower()), DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_Unit)
            .SetItem(Constants_MetaUnitKey, unitKey)
        End With
        Return result
    End Function

#End Region

#Region "Actors"

    Public Shared Function GetFlatActorOrganizationIdentity(parentEntityName As String, organizationAttributeName As String, cube As Cube) As SemanticIdentity

        ' The displayed name is the attribute name with Constants_OrganizationIdentityNamePostFix
        ' appended. The description is Constants_OccurencyOf filled with the attribute name and
        ' then the parent entity name. Both names go into the key and into metadata.
        Dim result = cube.Identities.Add(GetFlatActorOrganizationIdentityKey(parentEntityName, organizationAttributeName), organizationAttributeName + Constants_OrganizationIdentityNamePostFix, String.Format(Constants_OccurencyOf, organizationAttributeName, parentEntityName), DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_ActorOrganization)
            .SetItem(Constants_MetaParentEntityName, parentEntityName)
            .SetItem(Constants_MetaActorOrganizationAttribute, organizationAttributeName)
        End With


        Return result
    End Function

#End Region

#Region "Materials"

    Public Shared Function GetFlatMaterialIdentity(parentEntityName As String, materialEntityName As String, materialAttributeName As String, cube As Cube) As SemanticIdentity

        ' The key depends only on the material attribute name, so parentEntityName and
        ' materialEntityName do not affect it. The name and description wrap that attribute name
        ' in their material format constants, the name in its natural-language form.
        Dim result = cube.Identities.Add(GetFlatMaterialIdentityKey(materialAttributeName), String.Format(Constants_MaterialIdentityNameFormat, GetNaturalLanguageName(materialAttributeName, False)), String.Format(Constants_MaterialIdentityDescriptionFormat, materialAttributeName), DC.Identities.GetBsiIdentificationSource(cube))
        With result.Metadata
            .SetItem(MetadataCollection.ElementLanguageCommon)
            .SetItem(Constants_MetaElementName, Constants_MetaElementName_Material)
            ' materialEntityName is kept only as the related entity metadata item.
            .SetItem(Constants_MetaRelatedEntity, materialEntityName)
            .SetItem(Constants_MetaMaterialAttributeName, materialAttributeName)
        End With

        Return result
    End Function


#End Region

#End Region

End Class
End Namespace
