' Builds and translates the string keys that identify IFC4 data in a model. Entity and attribute
' keys start with "IFC4:", jump and natural-language keys with "IFC:J:" and "IFC:NL:", and
' flattened keys with "IFC:F:" plus a short code and upper-cased parts. The Get... functions fill
' these composite-format patterns with String.Format and keep no state. TryGetIFC4Key and
' TryGetIFC2x3Key walk an ordered chain of TryGetKey calls that pair a pattern from one schema's
' Identities class with the matching pattern from the other, and they stop at the first call that
' succeeds. The two TryGetIFC2x3...Identity functions pick a branch by source-key prefix and build
' an IFC2x3 identity from the model.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Identities

        ''' <summary>
        ''' Relative path template with two String.Format slots, in the same composite-format style
        ''' as the key patterns below.
        ''' </summary>
        Public Const IFC4_DOC_URL = "/ifc/IFC4/Add1/html/schema/{0}/lexical/{1}.htm"
        ''' <summary>
        ''' Entity key pattern. It is the pattern tried last in both translation chains, paired
        ''' there with the bare "IFC4:" prefix.
        ''' </summary>
        Public Const IFC_ENTITY_IDENTITYKEY = "IFC4:{0}"
        ''' <summary>
        ''' The two slots are joined by a dot, so "IfcWall" and "Name" give "IFC4:IfcWall.Name".
        ''' </summary>
        Public Const IFC_ATTRIBUTE_IDENTITYKEY = "IFC4:{0}.{1}"

        ''' <summary>
        ''' Every flattened key shares the "IFC:F:" prefix followed by a code. Instance (I...) and
        ''' type (T...) variants differ only in that code, so swapping a Get... function for its
        ''' ...ForType partner silently yields a different key.
        ''' </summary>
        Public Const IFC_FLAT_INSTANCE_ATTRIBUTE_IDENTITYKEY = "IFC:F:IA:{0}"
        Public Const IFC_FLAT_TYPE_ATTRIBUTE_IDENTITYKEY = "IFC:F:TA:{0}"
        ''' <summary>
        ''' The three slots hold the property set name, the property name and a resolved value type.
        ''' The type variant below has the same layout.
        ''' </summary>
        Public Const IFC_FLAT_INSTANCE_PROP_IDENTITYKEY = "IFC:F:IP:{0}:{1}:{2}"
        Public Const IFC_FLAT_TYPE_PROP_IDENTITYKEY = "IFC:F:TP:{0}:{1}:{2}"
        ''' <summary>
        ''' The two slots hold the element quantity name and the quantity name.
        ''' </summary>
        Public Const IFC_FLAT_INSTANCE_QUANTITY_IDENTITYKEY = "IFC:F:IQ:{0}:{1}"
        Public Const IFC_FLAT_TYPE_QUANTITY_IDENTITYKEY = "IFC:F:TQ:{0}:{1}"

        ''' <summary>
        ''' Single slot, filled by both GetFlatUnitIdentityKey overloads.
        ''' </summary>
        Public Const IFC_FLAT_UNIT_IDENTITYKEY = "IFC:F:U:{0}"

        ''' <summary>
        ''' The two slots hold the parent entity name and the organization attribute name, in that
        ''' order.
        ''' </summary>
        Public Const IFC_FLAT_ACTOROGANIZATION_IDENTITYKEY = "IFC:F:AO:{0}:{1}"
        Public Const IFC_FLAT_INSTANCE_MATERIAL_IDENTITYKEY = "IFC:F:IM:{0}"
        Public Const IFC_FLAT_TYPE_MATERIAL_IDENTITYKEY = "IFC:F:TM:{0}"
        Public Const IFC_FLAT_INSTANCE_CLASSIFICATIONREFERENCE_IDENTITYKEY = "IFC:F:ICR:{0}:{1}"
        Public Const IFC_FLAT_TYPE_CLASSIFICATIONREFERENCE_IDENTITYKEY = "IFC:F:TCR:{0}:{1}"
        Public Const IFC_FLAT_INSTANCE_PROFILE_IDENTITYKEY = "IFC:F:IPR:{0}"
        Public Const IFC_FLAT_TYPE_PROFILE_IDENTITYKEY = "IFC:F:TPR:{0}"
        Public Const IFC_FLAT_FOREIGN_ATTRIBUTE_IDENTITYKEY = "IFC:F:FA:{0}"
        Public Const IFC_FLAT_INSTANCE_ADDRESS_IDENTITYKEY = "IFC:F:IAD:{0}:{1}"
        Public Const IFC_FLAT_INSTANCE_ACTORPERSON_IDENTITYKEY = "IFC:F:IAP:{0}:{1}"
        ''' <summary>
        ''' Special property keys carry three slots with the entity type first, unlike the two-slot
        ''' instance keys above.
        ''' </summary>
        Public Const IFC_FLAT_INSTANCE_SPECIALPROP_IDENTITYKEY = "IFC:F:ISP:{0}:{1}:{2}"

        ''' <summary>
        ''' Jump keys join entity and attribute with a dot under the "IFC:J:" prefix. Like "IFC:NL:"
        ''' and "IFC:F:", this prefix begins with "IFC:".
        ''' </summary>
        Public Const IFC_JUMP_ATTRIBUTE_IDENTITYKEY = "IFC:J:{0}.{1}"

        ''' <summary>
        ''' Natural-language keys reuse the dotted entity.attribute layout of the IFC4 attribute
        ''' key, but under "IFC:NL:".
        ''' </summary>
        Public Const IFC_ENTITY_NATURAL_LANGUAGE_IDENTITYKEY = "IFC:NL:{0}"
        Public Const IFC_ATTRIBUTE_NATURAL_LANGUAGE_IDENTITYKEY = "IFC:NL:{0}.{1}"

        ''' <summary>
        ''' Private and empty, so the class cannot be instantiated from outside. Every member shown
        ''' is Shared or Const.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' The entity name is inserted as given, without upper-casing, so "IfcWall" gives
        ''' "IFC4:IfcWall", and that key differs from the one for "IFCWALL".
        ''' </summary>
        Public Shared Function GetEntityIdentityKey(entityName As String) As String
            Return String.Format(IFC_ENTITY_IDENTITYKEY, entityName)
        End Function

        Public Shared Function GetAttributeIdentityKey(entityName As String, attributeName As String) As String
            Return String.Format(IFC_ATTRIBUTE_IDENTITYKEY, entityName, attributeName)
        End Function

        ''' <summary>
        ''' As with the IFC4 entity key, the name keeps its case.
        ''' </summary>
        Public Shared Function GetEntityNaturalLanguageIdentityKey(entityName As String) As String
            Return String.Format(IFC_ENTITY_NATURAL_LANGUAGE_IDENTITYKEY, entityName)
        End Function

        Public Shared Function GetAttributeNaturalLanguageIdentityKey(entityName As String, attributeName As String) As String
            Return String.Format(IFC_ATTRIBUTE_NATURAL_LANGUAGE_IDENTITYKEY, entityName, attributeName)
        End Function

        ''' <summary>
        ''' Both names keep their case. For ("IfcWall", "Name") the result is "IFC:J:IfcWall.Name".
        ''' </summary>
        Public Shared Function GetJumpAttributeIdentityKey(entityName As String, attrbuteName As String) As String
            Return String.Format(IFC_JUMP_ATTRIBUTE_IDENTITYKEY, entityName, attrbuteName)
        End Function

        ''' <summary>
        ''' The name is upper-cased with the current culture, so "Name" and "name" both give
        ''' "IFC:F:IA:NAME". A Nothing argument throws NullReferenceException, as do the other
        ''' ToUpper calls below.
        ''' </summary>
        Public Shared Function GetFlatAttributeIdentityKey(attributeName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_ATTRIBUTE_IDENTITYKEY, attributeName.ToUpper)
        End Function

        Public Shared Function GetFlatAttributeIdentityKeyForType(attributeName As String) As String
            Return String.Format(IFC_FLAT_TYPE_ATTRIBUTE_IDENTITYKEY, attributeName.ToUpper)
        End Function

        ''' <summary>
        ''' The identifier is upper-cased the same way as attribute names, giving "IFC:F:FA:"
        ''' followed by that text.
        ''' </summary>
        Public Shared Function GetFlatForeignAttributeIdentityKey(identifier As String) As String
            Return String.Format(IFC_FLAT_FOREIGN_ATTRIBUTE_IDENTITYKEY, identifier.ToUpper)
        End Function

        ''' <summary>
        ''' The set and property names are upper-cased, but the third slot takes whatever
        ''' DefinedTypes.GetPropertySingleValueResolvedType returns for typeName, unchanged here.
        ''' For example, "Pset_WallCommon" and "IsExternal" give
        ''' "IFC:F:IP:PSET_WALLCOMMON:ISEXTERNAL:" followed by that resolved type.
        ''' </summary>
        Public Shared Function GetFlatPropertySingleValueIdentityKey(propertySetName As String, propertyName As String, typeName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_PROP_IDENTITYKEY, propertySetName.ToUpper,
                                 propertyName.ToUpper, DefinedTypes.GetPropertySingleValueResolvedType(typeName))
        End Function

        ''' <summary>
        ''' Same resolution and casing as the instance variant. Only the "TP" code differs, so an
        ''' instance key and a type key for the same property never coincide.
        ''' </summary>
        Public Shared Function GetFlatPropertySingleValueIdentityKeyForType(propertySetName As String, propertyName As String, typeName As String) As String
            Return String.Format(IFC_FLAT_TYPE_PROP_IDENTITYKEY, propertySetName.ToUpper,
                                 propertyName.ToUpper, DefinedTypes.GetPropertySingleValueResolvedType(typeName))
        End Function

        ''' <summary>
        ''' "Qto_WallBaseQuantities" and "Length" give "IFC:F:IQ:QTO_WALLBASEQUANTITIES:LENGTH".
        ''' </summary>
        Public Shared Function GetFlatQuantityIdentityKey(elementQuantityName As String, quantityName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_QUANTITY_IDENTITYKEY, elementQuantityName.ToUpper, quantityName.ToUpper)
        End Function

        ''' <summary>
        ''' Differs from GetFlatQuantityIdentityKey only by the "TQ" code.
        ''' </summary>
        Public Shared Function GetFlatQuantityIdentityKeyForType(elementQuantityName As String, quantityName As String) As String
            Return String.Format(IFC_FLAT_TYPE_QUANTITY_IDENTITYKEY, elementQuantityName.ToUpper, quantityName.ToUpper)
        End Function

        ''' <summary>
        ''' "mm" gives "IFC:F:U:MM", the same key as "MM".
        ''' </summary>
        Public Shared Function GetFlatUnitIdentityKey(unitName As String) As String
            Return String.Format(IFC_FLAT_UNIT_IDENTITYKEY, unitName.ToUpper)
        End Function

        ''' <summary>
        ''' Obtains the key for unitType and routes it through the string overload, so it is
        ''' upper-cased exactly like a unit name passed directly.
        ''' </summary>
        Public Shared Function GetFlatUnitIdentityKey(unitType As Belritro.Simplebim.Developer.Core.Units.UnitType) As String
            Dim unitName As String = String.Empty
            Dim unitKey As String = String.Empty
            ' Both outputs are passed ByRef and start as String.Empty. Only unitKey feeds the
            ' result; unitName is discarded.
            DC.Units.GetUnitKeyAndName(unitType, unitKey, unitName)
            Return GetFlatUnitIdentityKey(unitKey)
        End Function

        ''' <summary>
        ''' Two upper-cased slots: "IfcOwnerHistory" and "OwningUser" give
        ''' "IFC:F:AO:IFCOWNERHISTORY:OWNINGUSER".
        ''' </summary>
        Public Shared Function GetFlatActorOrganizationIdentityKey(parentEntityName As String, organizationAttributeName As String) As String
            Return String.Format(IFC_FLAT_ACTOROGANIZATION_IDENTITYKEY, parentEntityName.ToUpper, organizationAttributeName.ToUpper)
        End Function

        ''' <summary>
        ''' Material, classification and profile keys follow the same upper-cased instance/type
        ''' split as the attribute keys.
        ''' </summary>
        Public Shared Function GetFlatMaterialIdentityKey(attributeName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_MATERIAL_IDENTITYKEY, attributeName.ToUpper)
        End Function

        Public Shared Function GetFlatMaterialIdentityKeyForType(attributeName As String) As String
            Return String.Format(IFC_FLAT_TYPE_MATERIAL_IDENTITYKEY, attributeName.ToUpper)
        End Function

        ''' <summary>
        ''' The attribute name comes first and the classification name second. Swapping the
        ''' arguments produces a different key, not an error.
        ''' </summary>
        Public Shared Function GetFlatClassificationReferenceIdentityKey(attributeName As String, classificationName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_CLASSIFICATIONREFERENCE_IDENTITYKEY, attributeName.ToUpper,
                                 classificationName.ToUpper)
        End Function

        Public Shared Function GetFlatClassificationReferenceIdentityKeyForType(attributeName As String, classificationName As String) As String
            Return String.Format(IFC_FLAT_TYPE_CLASSIFICATIONREFERENCE_IDENTITYKEY, attributeName.ToUpper,
                                 classificationName.ToUpper)
        End Function

        Public Shared Function GetFlatProfileIdentityKey(attributeName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_PROFILE_IDENTITYKEY, attributeName.ToUpper)
        End Function

        Public Shared Function GetFlatProfileIdentityKeyForType(attributeName As String) As String
            Return String.Format(IFC_FLAT_TYPE_PROFILE_IDENTITYKEY, attributeName.ToUpper)
        End Function

        ''' <summary>
        ''' The parent entity name comes first and the address attribute name second, both
        ''' upper-cased.
        ''' </summary>
        Public Shared Function GetFlatAddressIdentityKey(parentEntityName As String, addressAttributeName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_ADDRESS_IDENTITYKEY, parentEntityName.ToUpper, addressAttributeName.ToUpper)
        End Function

        Public Shared Function GetFlatActorPersonIdentityKey(parentEntityName As String, personAttributeName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_ACTORPERSON_IDENTITYKEY, parentEntityName.ToUpper,
                                 personAttributeName.ToUpper)
        End Function

        ''' <summary>
        ''' All three parts are upper-cased, so ("IfcWall", "Pset_X", "P1") gives
        ''' "IFC:F:ISP:IFCWALL:PSET_X:P1".
        ''' </summary>
        Public Shared Function GetFlatSpecialPropertySetIdentityKey(entityType As String, propertySetName As String, propertyName As String) As String
            Return String.Format(IFC_FLAT_INSTANCE_SPECIALPROP_IDENTITYKEY, entityType.ToUpper, propertySetName.ToUpper,
                                 propertyName.ToUpper)
        End Function

        ''' <summary>
        ''' Tries to produce an IFC4-form key from key. Each TryGetKey call here passes the IFC2x3
        ''' pattern first and the IFC4 pattern second, the reverse of TryGetIFC2x3Key.
        ''' </summary>
        Public Shared Function TryGetIFC4Key(key As String, ByRef ifc4Key As String) As Boolean
            ' Any key not beginning with "IFC4:" returns False at once, so no TryGetKey call runs
            ' and ifc4Key is left untouched. A Nothing key throws here.
            If Not (key.StartsWith("IFC4:")) Then
                Return False
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_JUMP_ATTRIBUTE_IDENTITYKEY, "IFC:", ifc4Key) = True Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_ATTRIBUTE_NATURAL_LANGUAGE_IDENTITYKEY, "IFC:NL:", ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_ATTRIBUTE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_ATTRIBUTE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_ATTRIBUTE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_ATTRIBUTE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_PROP_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_PROP_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_PROP_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_PROP_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_QUANTITY_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_QUANTITY_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_QUANTITY_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_QUANTITY_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_UNIT_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_UNIT_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_ACTOROGANIZATION_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_ACTOROGANIZATION_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_MATERIAL_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_MATERIAL_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_MATERIAL_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_MATERIAL_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_CLASSIFICATIONREFERENCE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_CLASSIFICATIONREFERENCE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_CLASSIFICATIONREFERENCE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_CLASSIFICATIONREFERENCE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_PROFILE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_PROFILE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_PROFILE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_PROFILE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_ADDRESS_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_ADDRESS_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_ACTORPERSON_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_ACTORPERSON_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_SPECIALPROP_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_SPECIALPROP_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_FOREIGN_ATTRIBUTE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_FOREIGN_ATTRIBUTE_IDENTITYKEY, ifc4Key) _
                OrElse TryGetKey(key, "IFC4:", Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_ENTITY_IDENTITYKEY, ifc4Key) Then
                ' Reached when one call in the OrElse chain succeeded. OrElse short-circuits, so
                ' later patterns are skipped once one matches. The generic "IFC4:" entity pattern
                ' sits last so that every specific pattern is tried before it.
                Return True
            Else Return False
            End If
        End Function

        ''' <summary>
        ''' Unlike TryGetIFC4Key, this has no prefix guard. Each branch passes the IFC4 pattern
        ''' first and the IFC2x3 pattern second. The first branch whose TryGetKey returns True ends
        ''' the search, and ifc2x3Key holds whatever that call left in it.
        ''' </summary>
        Public Shared Function TryGetIFC2x3Key(key As String, ByRef ifc2x3Key As String) As Boolean
            ' The jump branch runs first and pairs the bare "IFC:" prefix with the IFC2x3 jump
            ' pattern, mirroring its counterpart in TryGetIFC4Key.
            If TryGetKey(key, "IFC:", Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_JUMP_ATTRIBUTE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, "IFC:NL:", Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_ATTRIBUTE_NATURAL_LANGUAGE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_ATTRIBUTE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_ATTRIBUTE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_ATTRIBUTE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_ATTRIBUTE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_PROP_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_PROP_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_PROP_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_PROP_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_QUANTITY_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_QUANTITY_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_QUANTITY_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_QUANTITY_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_UNIT_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_UNIT_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_ACTOROGANIZATION_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_ACTOROGANIZATION_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_MATERIAL_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_MATERIAL_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_MATERIAL_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_MATERIAL_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_CLASSIFICATIONREFERENCE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_CLASSIFICATIONREFERENCE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_CLASSIFICATIONREFERENCE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_CLASSIFICATIONREFERENCE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_PROFILE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_PROFILE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_TYPE_PROFILE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_TYPE_PROFILE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_ADDRESS_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_ADDRESS_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_ACTORPERSON_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_ACTORPERSON_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_INSTANCE_SPECIALPROP_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_INSTANCE_SPECIALPROP_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_FLAT_FOREIGN_ATTRIBUTE_IDENTITYKEY, Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.IFC_FLAT_FOREIGN_ATTRIBUTE_IDENTITYKEY, ifc2x3Key) Then
                Return True
            ElseIf TryGetKey(key, Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities.IFC_ENTITY_IDENTITYKEY, "IFC4:", ifc2x3Key) Then
                Return True
            Else Return False
            End If
        End Function

        ''' <summary>
        ''' Builds an IFC2x3 jump attribute identity from the identity's metadata. Only the
        ''' source-key prefix decides whether this path is taken.
        ''' </summary>
        Public Shared Function TryGetIFC2x3JumpIdentity(identity As IdentityBase, model As Model, ByRef ifc2x3Identity As IdentityBase) As Boolean
            Dim ifc2x3JumpAttr As SemanticIdentity = Nothing

            ' Every "IFC:NL:" and "IFC:F:" key also starts with "IFC:", so this test alone does
            ' not separate jump keys from those. A caller that also uses
            ' TryGetIFC2x3NaturalLanguageIdentity must decide the order of the two calls.
            If identity.SourceKey.StartsWith("IFC:") Then
                ' Reads the "ENTITY", "ATTRIBUTENAME" and "USERTYPE" metadata items and passes
                ' their values with model.Cube. The identity must carry all three items for this
                ' lookup to work.
                ifc2x3JumpAttr = Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.GetJumpAttributeIdentity(identity.Metadata.Item("ENTITY").Value,
                                                                                                                           identity.Metadata.Item("ATTRIBUTENAME").Value,
                                                                                                                           identity.Metadata.Item("USERTYPE").Value,
                                                                                                                           model.Cube)
                ifc2x3Identity = ifc2x3JumpAttr
                ' True is returned once the prefix matched, whatever GetJumpAttributeIdentity
                ' produced, so a True result can still carry Nothing.
                Return True
            End If

            ' On this path the ByRef ifc2x3Identity is not assigned and keeps the caller's value.
            Return False
        End Function

        ''' <summary>
        ''' Splits a natural-language source key into its two parts and asks the IFC2x3 library for
        ''' the plain attribute identity of that pair in the model.
        ''' </summary>
        Public Shared Function TryGetIFC2x3NaturalLanguageIdentity(identity As IdentityBase, model As Model, ByRef ifc2x3Identity As IdentityBase) As Boolean
            Dim _ifc2x3NaturalLanguageAttr As SemanticIdentity = Nothing
            Dim _identity As String
            Dim resultArray As String() = Nothing

            _identity = identity.SourceKey

            ' Only keys beginning with "IFC:NL:" take this path. Others return False and leave
            ' ifc2x3Identity unassigned.
            If _identity.StartsWith("IFC:NL:") Then
                ' The unqualified Identities here is this IFC4 class, whose natural-language
                ' pattern is "IFC:NL:{0}.{1}", so a key such as "IFC:NL:IfcWall.Name" is split
                ' against that layout.
                resultArray = SplitString(_identity, "IFC:NL:", Identities.IFC_ATTRIBUTE_NATURAL_LANGUAGE_IDENTITYKEY)
                ' resultArray(0) and resultArray(1) are indexed directly, so a split yielding
                ' fewer than two elements throws IndexOutOfRangeException, and a Nothing array
                ' throws NullReferenceException.
                _ifc2x3NaturalLanguageAttr = Belritro.Simplebim.Developer.Core.Libraries.IFC2x3.Identities.GetPlainAttributeIdentity(resultArray(0), resultArray(1), model)
                ifc2x3Identity = _ifc2x3NaturalLanguageAttr
                ' As in the jump case, True only reports that the prefix matched. The returned
                ' identity itself is not checked.
                Return True
            End If

            Return False
        End Function


    End Class
End Namespace
