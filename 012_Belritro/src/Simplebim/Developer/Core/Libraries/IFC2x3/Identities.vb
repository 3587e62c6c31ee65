' Builds the flat semantic identities that columns carry in the model's data cube, with one family
' of shared factory functions per kind of source: profiles, single-value properties, quantities,
' special property sets, units, actor organizations and persons, addresses and systems. Each
' factory gets its key from a matching key function and registers an identity in
' model.Cube.Identities. The registration carries a display name, a description and the source
' from GetIAIIdenitificationSource, and the factory then stamps the metadata; only the
' single-value property factory first reuses an identity already stored under its key. Every
' identity made here gets IsSemantic and an IsClassifiableBy class, and the ForType variants add
' IsType. GetFlatIdentity reads the IsSemantic flag back from a column, and HasFlatIdentity and
' TryGetFlatIdentity wrap it.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Developer.Core.Libraries.IFC2x3

    ''' <summary>
    ''' The purpose of building this class is to be able to get flat (DC-compliant) identities from columns with "string" paths
    ''' </summary>
    Partial Public Class Identities

#Region "Get or fetch column specific flat identities"

#Region "Properties"
        ''' <summary>
        ''' Registers the instance-level identity for one attribute of a type's connected profile.
        ''' parentEntityName is accepted for a signature shared with the other factories, but the
        ''' key and texts here depend only on profileAttributeName.
        ''' </summary>
        Public Shared Function GetFlatProfileIdentity(parentEntityName As String, profileAttributeName As String, model As Model) As SemanticIdentity

            ' The display name is the plain form of the attribute name followed by " Name", so the
            ' ForType variant, which appends " Name Type", stays distinguishable in lists.
            Dim identity = model.Cube.Identities.Add(GetFlatProfileIdentityKey(profileAttributeName),
                                                         $"{GetPlainName(profileAttributeName, True)} Name", $"Type's connected profile's {profileAttributeName} attribute",
                                                         GetIAIIdenitificationSource(model))
            With identity.Metadata
                ' IsSemantic is the flag GetFlatIdentity tests, so without it a column holding
                ' this identity would not be reported as having a flat identity.
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatProfile)
            End With
            Return identity
        End Function

        ''' <summary>
        ''' Type-level twin of GetFlatProfileIdentity. It uses its own key function, so instance and
        ''' type identities for the same attribute are stored under separate keys.
        ''' </summary>
        Public Shared Function GetFlatProfileIdentityForType(parentEntityName As String, profileAttributeName As String, model As Model) As SemanticIdentity

            Dim identity = model.Cube.Identities.Add(GetFlatProfileIdentityKeyForType(profileAttributeName),
                                                     $"{GetPlainName(profileAttributeName, True)} Name Type", $"Type's connected profile's {profileAttributeName} attribute",
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                ' IsType is the only metadata flag that separates this identity from the instance
                ' one. IsSemantic and the FlatProfile class are identical in both.
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatProfile)
            End With
            Return identity
        End Function

        ''' <summary>
        ''' Returns the identity for one property of a property set, creating it on first use only.
        ''' Repeated calls with the same set, property and type name return the stored object, and
        ''' the first caller's columnType stays in its metadata.
        ''' </summary>
        Public Shared Function GetFlatPropertySingleValueIdentity(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, model As Model) As SemanticIdentity

            Dim identity As IdentityBase = Nothing
            ' The key is built from the set, property and type names only, so columnType and
            ' parentEntityName do not make a separate identity.
            Dim key = GetFlatPropertySingleValueIdentityKey(propertySetName, propertyName, typename)

            ' We do not want to add a single property into the model's identity collection twice
            If Not model.Cube.Identities.TryGetValue(key, identity) Then
                ' The description comes from PropertySets.GetPropertyDescription for the set and
                ' property. The display name is only the plain property name, so properties with
                ' equal names in different sets share a display name but not a key.
                identity = model.Cube.Identities.Add(key, GetPlainName(propertyName, False), PropertySets.GetPropertyDescription(propertySetName, propertyName),
                                                       GetIAIIdenitificationSource(model))
                With identity.Metadata
                    .SetItem(IdentificationProperties.IsSemantic)
                    .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatPropertySet)
                    ' Storing the set, property, type name and column type lets later code rebuild
                    ' where the column's values come from without parsing the key.
                    .SetItem(IdentificationProperties.PropertySetName, propertySetName)
                    .SetItem(IdentificationProperties.PropertyName, propertyName)
                    .SetItem(IdentificationProperties.ModelTypeName, typename)
                    .SetItem(IdentificationProperties.ColumnType, columnType)
                End With
            End If
            ' On a cache hit this is the object found by TryGetValue. Otherwise it is the newly
            ' added one with its metadata already set.
            Return identity
        End Function

        ''' <summary>
        ''' Type-level variant of GetFlatPropertySingleValueIdentity. It adds directly under its own
        ''' ForType key, with no TryGetValue check beforehand.
        ''' </summary>
        Public Shared Function GetFlatPropertySingleValueIdentityForType(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, model As Model) As SemanticIdentity

            ' Name and description are built exactly as in the instance variant; only the key
            ' function and the IsType flag below differ.
            Dim identity = model.Cube.Identities.Add(GetFlatPropertySingleValueIdentityKeyForType(propertySetName, propertyName, typename),
                                                     GetPlainName(propertyName, False), PropertySets.GetPropertyDescription(propertySetName, propertyName),
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatPropertySet)
                .SetItem(IdentificationProperties.PropertySetName, propertySetName)
                .SetItem(IdentificationProperties.PropertyName, propertyName)
                .SetItem(IdentificationProperties.ModelTypeName, typename)
                .SetItem(IdentificationProperties.ColumnType, columnType)
            End With
            Return identity
        End Function

#End Region

#Region "Quantities"
        ''' <summary>
        ''' Registers the instance-level identity for one quantity inside a named element quantity.
        ''' Unlike the property factories, it passes parentEntityName on to the description lookup.
        ''' </summary>
        Public Shared Function GetFlatQuantityIdentity(parentEntityName As String, elementQuantityName As String, quantityName As String, quantityType As String, model As Model) As SemanticIdentity

            ' The key combines the element quantity name and the quantity name. For example, a
            ' quantity "Length" in two different element quantities yields two identities, both
            ' displayed as the plain form of "Length".
            Dim identity = model.Cube.Identities.Add(GetFlatQuantityIdentityKey(elementQuantityName, quantityName),
                                                     GetPlainName(quantityName, False), ElementQuantities.GetQuantityDescription(parentEntityName, elementQuantityName, quantityName),
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatQuantity)
                ' The Element Quantity Akkord like element.quantities (StanradQuantity or specific Quantity)
                .SetItem(IdentificationProperties.ElementQuantityName, elementQuantityName)
                ' Just the Quantity
                .SetItem(IdentificationProperties.QuantityName, quantityName)
                ' This is the IFC invariant type name
                .SetItem(IdentificationProperties.QuantityType, quantityType)
            End With

            Return identity
        End Function
        ''' <summary>
        ''' Type-level quantity variant. It builds its description inline instead of looking it up,
        ''' for example "TypeQuantity Qto_X in IfcWallType" for element quantity "Qto_X" on
        ''' "IfcWallType".
        ''' </summary>
        Public Shared Function GetFlatQuantityIdentityForType(parentEntityName As String, elementQuantityName As String, quantityName As String, quantityType As String, model As Model) As SemanticIdentity

            ' This variant has its own key function, so it does not collide with the instance
            ' identity built from the same names.
            Dim identity = model.Cube.Identities.Add(GetFlatQuantityIdentityKeyForType(elementQuantityName, quantityName),
                                                     GetPlainName(quantityName, False), $"TypeQuantity {elementQuantityName} in {parentEntityName}",
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatQuantity)
                ' The Element Quantity Akkord like element.quantities (StanradQuantity or specific Quantity)
                .SetItem(IdentificationProperties.ElementQuantityName, elementQuantityName)
                ' Just the Quantity
                .SetItem(IdentificationProperties.QuantityName, quantityName)
                ' This is the IFC invariant type name
                .SetItem(IdentificationProperties.QuantityType, quantityType)
            End With

            Return identity
        End Function

#End Region

#Region "Special property set objects"
        ''' <summary>
        ''' Registers the identity for a property of a special property set object. The key function
        ''' also receives parentEntityName, so the same property under different parent entities
        ''' gets different keys.
        ''' </summary>
        Public Shared Function GetFlatSpecialPropertySetIdentity(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, model As Model) As SemanticIdentity

            ' Apart from the key function, name and description are built exactly as for a
            ' single-value property, and the FlatSpecialPropertySet class below is what marks it
            ' as different.
            Dim identity = model.Cube.Identities.Add(GetFlatSpecialPropertySetIdentityKey(parentEntityName, propertySetName, propertyName),
                                                     GetPlainName(propertyName, False), PropertySets.GetPropertyDescription(propertySetName, propertyName),
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatSpecialPropertySet)
                .SetItem(IdentificationProperties.PropertySetName, propertySetName)
                .SetItem(IdentificationProperties.PropertyName, propertyName)
                .SetItem(IdentificationProperties.ModelTypeName, typename)
                .SetItem(IdentificationProperties.ColumnType, columnType)
            End With
            Return identity
        End Function
        ''' <summary>
        ''' Type-level variant. Its key comes from the same function with the same arguments as the
        ''' instance variant, and the IsType flag is the metadata difference between them.
        ''' </summary>
        Public Shared Function GetFlatSpecialPropertySetIdentityForType(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, model As Model) As SemanticIdentity

            ' No TryGetValue guard precedes this Add, so repeated calls go straight to the
            ' collection's Add.
            Dim identity = model.Cube.Identities.Add(GetFlatSpecialPropertySetIdentityKey(parentEntityName, propertySetName, propertyName),
                                                     GetPlainName(propertyName, False), PropertySets.GetPropertyDescription(propertySetName, propertyName),
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatSpecialPropertySet)
                .SetItem(IdentificationProperties.PropertySetName, propertySetName)
                .SetItem(IdentificationProperties.PropertyName, propertyName)
                .SetItem(IdentificationProperties.ModelTypeName, typename)
                .SetItem(IdentificationProperties.ColumnType, columnType)
            End With
            Return identity
        End Function

#End Region

#Region "Unit"
        ''' <summary>
        ''' Convenience overload that turns a unit type into a key and a display name, then
        ''' delegates to the string overload, so both produce identities with the same metadata.
        ''' </summary>
        Public Shared Function GetFlatUnitIdentity(unitType As Core.Units.UnitType, model As Model) As SemanticIdentity

            Dim unitName As String = ""
            Dim unitKey As String = ""
            ' Both locals start as empty strings and are handed to GetUnitKeyAndName. Whatever
            ' they hold afterwards becomes the key and display name for the string overload.
            Belritro.Simplebim.Developer.Core.Libraries.DC.Units.GetUnitKeyAndName(unitType, unitKey, unitName)
            Return GetFlatUnitIdentity(unitKey, unitName, model)
        End Function

        ''' <summary>
        ''' Registers the identity for one unified unit kind. unitKey feeds both the key function
        ''' and the description, so it must not be Nothing, or ToLower below fails.
        ''' </summary>
        Public Shared Function GetFlatUnitIdentity(unitKey As String, unitName As String, model As Model) As SemanticIdentity
            ' The description lowercases the key. For example, key "Length" gives "Unified units
            ' of length used within  the model.", with the double space kept from the template.
            Dim identity = model.Cube.Identities.Add(GetFlatUnitIdentityKey(unitKey), unitName,
                                                     $"Unified units of {unitKey.ToLower()} used within  the model.",
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatUnit)
            End With
            Return identity
        End Function
#End Region

#Region "Actor Organization"

        ''' <summary>
        ''' Registers the identity for an attribute of an actor's organization. Both the parent
        ''' entity name and the attribute name go into the key, so equal attributes under different
        ''' parents stay separate.
        ''' </summary>
        Public Shared Function GetFlatActorOrganizationIdentity(parentEntityName As String, organizationAttributeName As String, model As Model) As SemanticIdentity

            ' The display name is the raw attribute name plus " Name", with no GetPlainName step.
            ' "Telephone" under "IfcActor" becomes "Telephone Name", described as "Telephone of
            ' actor's IfcActor".
            Dim identity = model.Cube.Identities.Add(GetFlatActorOrganizationIdentityKey(parentEntityName, organizationAttributeName),
                                                     organizationAttributeName & " Name", $"{organizationAttributeName} of actor's {parentEntityName}",
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatActorOrganization)
            End With
            Return identity
        End Function

        ''' <summary>
        ''' Type-level variant of the organization identity. Key, name and description match the
        ''' instance variant exactly, and the IsType flag is what sets it apart.
        ''' </summary>
        Public Shared Function GetFlatActorOrganizationIdentityForType(parentEntityName As String, organizationAttributeName As String, model As Model) As SemanticIdentity

            Dim identity = model.Cube.Identities.Add(GetFlatActorOrganizationIdentityKey(parentEntityName, organizationAttributeName),
                                                     organizationAttributeName & " Name", $"{organizationAttributeName} of actor's {parentEntityName}",
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatActorOrganization)
            End With
            Return identity
        End Function
#End Region

#Region "Actor Person"

        ''' <summary>
        ''' Registers the identity for an attribute of an actor's person, built the same way as the
        ''' organization identity but classified as FlatActorPerson.
        ''' </summary>
        Public Shared Function GetFlatActorPersonIdentity(parentEntityName As String, personAttributeName As String, model As Model) As SemanticIdentity
            Dim identity = model.Cube.Identities.Add(GetFlatActorPersonIdentityKey(parentEntityName, personAttributeName),
                                                           personAttributeName & " Name", $"{personAttributeName} of actor's {parentEntityName}",
                                                           GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatActorPerson)
            End With
            Return identity
        End Function

        ''' <summary>
        ''' Type-level person variant. It uses the same key function and texts as the instance
        ''' variant and adds the IsType flag.
        ''' </summary>
        Public Shared Function GetFlatActorPersonIdentityForType(parentEntityName As String, personAttributeName As String, model As Model) As SemanticIdentity
            Dim identity = model.Cube.Identities.Add(GetFlatActorPersonIdentityKey(parentEntityName, personAttributeName),
                                                           personAttributeName & " Name", $"{personAttributeName} of actor's {parentEntityName}",
                                                           GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatActorPerson)
            End With
            Return identity
        End Function
#End Region

#Region "Address"
        ''' <summary>
        ''' Registers the identity for one address attribute of a parent entity. The description
        ''' reads "{attribute} of address of {parent}".
        ''' </summary>
        Public Shared Function GetFlatAddressIdentity(parentEntityName As String, addressAttributeName As String, model As Model) As SemanticIdentity
            Dim identity = model.Cube.Identities.Add(GetFlatAddressIdentityKey(parentEntityName, addressAttributeName),
                                                           addressAttributeName & " Name", $"{addressAttributeName} of address of {parentEntityName}",
                                                           GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatAddress)
            End With
            Return identity
        End Function
        ''' <summary>
        ''' Type-level address variant. Its key and texts equal the instance variant's, and IsType
        ''' is the distinguishing metadata.
        ''' </summary>
        Public Shared Function GetFlatAddressIdentityForType(parentEntityName As String, addressAttributeName As String, model As Model) As SemanticIdentity
            Dim identity = model.Cube.Identities.Add(GetFlatAddressIdentityKey(parentEntityName, addressAttributeName),
                                                           addressAttributeName & " Name", $"{addressAttributeName} of address of {parentEntityName}",
                                                           GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsType)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatAddress)
            End With
            Return identity
        End Function
#End Region

#Region ".check"

        ''' <summary>
        ''' Registers the identity for one attribute of a system. This kind has a single factory and
        ''' no ForType counterpart, so it never carries IsType.
        ''' </summary>
        Public Shared Function GetFlatSystemIdentity(parentEntityName As String, systemAttributeName As String, model As Model) As SemanticIdentity
            Dim identity = model.Cube.Identities.Add(GetFlatSystemIdentityKey(parentEntityName, systemAttributeName),
                                                     systemAttributeName & " Name", $"{systemAttributeName} of system of {parentEntityName}",
                                                     GetIAIIdenitificationSource(model))
            With identity.Metadata
                .SetItem(IdentificationProperties.IsSemantic)
                .SetItem(IdentificationProperties.IsClassifiableBy, IdentificationClasses.FlatSystem)
            End With
            Return identity
        End Function

#End Region

#End Region

#Region "Test if column has flat identity"
        ''' <summary>
        ''' True exactly when GetFlatIdentity finds a match, so the two always agree for the same
        ''' column.
        ''' </summary>
        Public Shared Function HasFlatIdentity(item As ColumnBase) As Boolean
            Return GetFlatIdentity(item) IsNot Nothing
        End Function

        ''' <summary>
        ''' Gets flat identity
        ''' </summary>
        Public Shared Function GetFlatIdentity(item As ColumnBase) As SemanticIdentity
            ' Walks the column's identities in collection order and stops at the first match. If a
            ' column carries several semantic identities, only the earliest is seen.
            For Each identity In item.Identities
                ' Both tests are needed: the type check restricts the result to SemanticIdentity,
                ' and the IsSemantic flag, which every factory above sets, marks it as flat.
                If TypeOf (identity) Is SemanticIdentity AndAlso
                   identity.Metadata.Contains(IdentificationProperties.IsSemantic) Then
                    Return identity
                End If
            Next
            ' Nothing means no identity passed both tests, including when the column has no
            ' identities at all.
            Return Nothing
        End Function

        ''' <summary>
        ''' Try-pattern wrapper around GetFlatIdentity. The output is written only on success, so on
        ''' a False return the caller's variable keeps whatever it held before.
        ''' </summary>
        Public Shared Function TryGetFlatIdentity(column As ColumnBase, ByRef flatIdentity As SemanticIdentity) As Boolean

            Dim identity = GetFlatIdentity(column)
            If identity IsNot Nothing Then
                flatIdentity = identity
                Return True
            End If
            ' Reached when GetFlatIdentity returned Nothing. flatIdentity is left untouched here.
            Return False
        End Function
#End Region

    End Class

End Namespace
