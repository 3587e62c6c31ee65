' Builds the string keys and semantic identities under which IFC2x3 entities, attributes and
' flattened values such as properties, quantities, materials, profiles, classification references,
' units, actors, addresses and systems are registered in a model's cube. Each key helper
' substitutes its arguments into a resource format template. The flat and type helpers uppercase
' those arguments, while the entity, attribute, plain and jump helpers keep the caller's casing.
' The identity builders compute a key with the matching helper and add an identity to the cube's
' Identities collection; most then write metadata holding values the key does not carry, such as
' original-case names and type markers. All but the jump builder attach the IFC2x3 identification
' source, which GetIAIIdenitificationSource creates on first use in a cube and looks up
' afterwards, so the cube is the only shared state.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Libraries.IFC2x3
    ''' <summary>
    ''' Class containing functionality to support the creation of IFC Semantic Identities in the cube.Identities collection.
    ''' </summary>
    Partial Public Class Identities

        ''' <summary>
        ''' The private constructor stops instantiation, so the class is reached only through its
        ''' Shared members, which keep no state of their own.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Gets or Create an IdentificationSource instance representing IfcAIProducts (resources/ifc2x3)
        ''' </summary>
        ''' <param name="model">Target model</param>
        ''' <returns>Source instance</returns>
        Public Shared Function GetIAIIdenitificationSource(ByVal model As Model) As IdentificationSource

            ' Starts as Nothing and is filled by TryGetValue when the source already exists; on a
            ' miss this variable is never returned.
            Dim rv As IdentificationSource = Nothing

            ' Get-or-create: looking up by the resource source name means every builder that calls
            ' this method receives the same IdentificationSource instance for a given cube, and
            ' only the first call adds it.
            If model.Cube.IdentificationSources.TryGetValue(My.Resources.IFC2X3.SourceName, rv) Then
                Return rv
            Else
                ' On a miss, the source is registered at SemanticLevel.DesignDomain with a
                ' description and two URIs read from resources; the Uri constructor throws a
                ' UriFormatException if either resource string is not a valid absolute URI, and
                ' then nothing is added.
                Return model.Cube.IdentificationSources.Add(My.Resources.IFC2X3.SourceName, My.Resources.IFC2X3.SourceDescription, SemanticLevel.DesignDomain, New System.Uri(My.Resources.IFC2X3.SourceSchemaLocation), New Uri(My.Resources.IFC2X3.SourceExpresLocation))
            End If
        End Function

        ''' <summary>
        ''' entityName is substituted into the template as given, with no case change, so "Wall" and
        ''' "WALL" produce different keys; the flat and type helpers further down uppercase their
        ''' inputs instead.
        ''' </summary>
        Public Shared Function GetEntityIdentityKey(ByVal entityName As String) As String
            '2x3.ENTITY.SPACE
            '2x3.ENTITY.WALL
            '2x3.ENTITY.WALLSTANDARDCASE
            Return String.Format(My.Resources.IFC2X3.EntityUniqueKey, entityName)
        End Function

        ''' <summary>
        ''' Both names go in unchanged, entity first and attribute second, which gives
        ''' GetAttributeIdentity one key per entity and attribute pair.
        ''' </summary>
        Public Shared Function GetAttributeIdentityKey(ByVal entityName As String, ByVal attributeName As String) As String
            '2x3.ATTRIBUTE.SPACE.NAME
            '2x3.ATTRIBUTE.SPACE.COMPOSITIONTYPE
            Return String.Format(My.Resources.IFC2X3.AttributeUniqueKey, entityName, attributeName)
        End Function

        ''' <summary>
        ''' Uses the same casing convention as GetEntityIdentityKey but a plain template, so one
        ''' entity gets distinct keys for its normal identity and its plain identity.
        ''' </summary>
        Public Shared Function GetPlainEntityIdentityKey(ByVal entityName As String) As String
            '2x3.plain.ENTITY.SPACE
            '2x3.plain.ENTITY.WALL
            '2x3.plain.ENTITY.WALLSTANDARDCASE
            Return String.Format(My.Resources.IFC2X3.PlainEntityUniqueKey, entityName)
        End Function

        ''' <summary>
        ''' Keys the identity created by GetPlainAttributeIdentity; neither name is uppercased.
        ''' </summary>
        Public Shared Function GetPlainAttributeIdentityKey(ByVal entityName As String, ByVal attrbuteName As String) As String
            '2x3.plain.ATTRIBUTE.SPACE.NAME
            '2x3.plain.ATTRIBUTE.SPACE.COMPOSITIONTYPE
            Return String.Format(My.Resources.IFC2X3.PlainAttributeUniqueKey, entityName, attrbuteName)
        End Function

        ''' <summary>
        ''' Uses only the source entity and attribute, so jump identities that differ only in their
        ''' target entity share a key.
        ''' </summary>
        Public Shared Function GetJumpAttributeIdentityKey(ByVal entityName As String, ByVal attrbuteName As String) As String
            '2x3.jump.ATTRIBUTE.SPACE.NAME
            '2x3.jump.ATTRIBUTE.SPACE.COMPOSITIONTYPE
            Return String.Format(My.Resources.IFC2X3.JumpAttributeUniqueKey, entityName, attrbuteName)
        End Function

        ''' <summary>
        ''' Uppercases the identifier, so callers may pass any casing; a Nothing argument fails with
        ''' NullReferenceException at ToUpper, as it does in each helper below that uppercases its
        ''' inputs.
        ''' </summary>
        Public Shared Function GetFlatForeignAttributeIdentityKey(identifier As String) As String
            '2x3.flat.FOREIGNATTRIBUTE.PREDEFINEDTYPE
            Return String.Format(My.Resources.IFC2X3.FlatForeignAttributeUniqueKey, identifier.ToUpper())
        End Function


        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="attributeName">Attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatAttributeIdentityKey(ByVal attributeName As String) As String
            '2x3.flat.attribute.NAME
            '2x3.flat.attribute.COMPOSITIONTYPE
            Return String.Format(My.Resources.IFC2X3.FlatAttributeUniqueKey, attributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Get Identity Key entity type attribute
        ''' </summary>
        ''' <param name="attributeName">Attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetAttributeIdentityKeyForType(ByVal attributeName As String) As String
            '2x3.type.PREDEFINEDTYPE
            Return String.Format(My.Resources.IFC2X3.TypeAttributeIKey, attributeName.ToUpper())
        End Function


        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="attributeName">Attribute name</param>
        ''' <param name="classificationName">Classification name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatClassificationReferenceIdentityKey(ByVal attributeName As String, ByVal classificationName As String) As String
            ' Both arguments are uppercased before substitution, so a classification reference is
            ' keyed by attribute and classification name only; the source, edition and reference
            ' object values that GetFlatClassificationReferenceIdentity stores as metadata do not
            ' affect the key.
            Return String.Format(My.Resources.IFC2X3.FlatClassificationReferenceUniqueKey, attributeName.ToUpper(), classificationName.ToUpper())
        End Function

        Public Shared Function GetFlatClassificationReferenceIdentityKeyForType(ByVal attributeName As String, ByVal classificationName As String) As String
            ' Takes the same inputs and casing as the object variant but uses a different
            ' template, so an element and its type get separate keys for the same classification
            ' reference.
            Return String.Format(My.Resources.IFC2X3.TypeClassificationReferenceIKey, attributeName.ToUpper(), classificationName.ToUpper())
        End Function
        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="attributeName">Attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatMaterialIdentityKey(ByVal attributeName As String) As String
            '2x3.flat.material.NAME.SYSTEM
            Return String.Format(My.Resources.IFC2X3.FlatMaterialUniqueKey, attributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Type-side counterpart of GetFlatMaterialIdentityKey; only the template differs.
        ''' </summary>
        Public Shared Function GetFlatMaterialIdentityKeyForType(ByVal attributeName As String) As String
            '2x3.type.material.PREDEFINEDTYPE.SYSTEM
            Return String.Format(My.Resources.IFC2X3.TypeMaterialIKey, attributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="attributeName">Attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatProfileIdentityKey(ByVal attributeName As String) As String
            '2x3.flat.profile.NAME
            Return String.Format(My.Resources.IFC2X3.FlatProfileUniqueKey, attributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Type-side counterpart of GetFlatProfileIdentityKey, uppercasing the same way.
        ''' </summary>
        Public Shared Function GetFlatProfileIdentityKeyForType(ByVal attributeName As String) As String
            '2x3.type.profile.PREDEFINEDTYPE
            Return String.Format(My.Resources.IFC2X3.TypeProfileIKey, attributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Get Identity key for flat parsing
        ''' </summary>
        ''' <param name="propertySetName">Propertyset name</param>
        ''' <param name="propertyName">Property name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatPropertySingleValueIdentityKey(ByVal propertySetName As String, ByVal propertyName As String, typeName As String) As String
            '2x3.flat.PSET_WALLCOMMON_ISEXTERNAL.BOOLEAN
            Return String.Format(My.Resources.IFC2X3.FlatPropertySingleValueUniqueKey, propertySetName.ToUpper(), propertyName.ToUpper(), DefinedTypes.GetPropertySingleValueResolvedType(typeName))
        End Function

        ''' <summary>
        ''' The set and property names are uppercased, but the third placeholder is whatever
        ''' DefinedTypes.GetPropertySingleValueResolvedType returns for typeName, so two value types
        ''' that resolve to the same result share one key for a given property.
        ''' </summary>
        Public Shared Function GetFlatPropertySingleValueIdentityKeyForType(ByVal propertySetName As String, ByVal propertyName As String, typeName As String) As String
            '2x3.type.PSET_WALLTYPECOMMON_ISEXTERNAL.BOOLEAN
            Return String.Format(My.Resources.IFC2X3.TypePropertySingleValueIKey, propertySetName.ToUpper(), propertyName.ToUpper(), DefinedTypes.GetPropertySingleValueResolvedType(typeName))
        End Function

        ''' <summary>
        ''' Unlike the single-value key, this one includes the entity type and no value type, which
        ''' gives one key per entity type, set and property.
        ''' </summary>
        Public Shared Function GetFlatSpecialPropertySetIdentityKey(ByVal entityType As String, ByVal propertySetName As String, ByVal propertyName As String) As String
            '2x3.flat.SPECIALPSET.PSET_PSET_WALLCOMMON.ISEXTERNAL
            Return String.Format(My.Resources.IFC2X3.FlatSpecialPropertySetUniqueKey, entityType.ToUpper(), propertySetName.ToUpper(), propertyName.ToUpper())
        End Function

        ''' <summary>
        ''' Keyed by quantity set and quantity name only, both uppercased; the quantity's value type
        ''' is not part of the key.
        ''' </summary>
        Public Shared Function GetFlatQuantityIdentityKey(ByVal elementQuantityName As String, ByVal quantityName As String) As String
            '2x3.flat.quantity.QTO_CLASHNIGHTMAD.NAME
            Return String.Format(My.Resources.IFC2X3.FlatQuantityUniqueKey, elementQuantityName.ToUpper(), quantityName.ToUpper())
        End Function

        ''' <summary>
        ''' Reads the FlatTypeQuantityUniqueKey template, whereas the other type-side helpers read
        ''' templates from the Type...IKey family.
        ''' </summary>
        Public Shared Function GetFlatQuantityIdentityKeyForType(ByVal elementQuantityName As String, ByVal quantityName As String) As String
            '2x3.type.quantity.QTO_CLASHNIGHTMAD.NAME
            Return String.Format(My.Resources.IFC2X3.FlatTypeQuantityUniqueKey, elementQuantityName.ToUpper(), quantityName.ToUpper())
        End Function

        ''' <summary>
        ''' The unit name is uppercased, so "squaremeter" and "SQUAREMETER" map to the same key.
        ''' </summary>
        Public Shared Function GetFlatUnitIdentityKey(ByVal unitName As String) As String
            '2x3.flat.%.SQUAREMETER
            Return String.Format(My.Resources.IFC2X3.UnitSiUniqueKey, unitName.ToUpper())
        End Function
        ''' <summary>
        ''' Overload for built-in UnitType values: it turns the enum value into a unit key through
        ''' DC.Units and then reuses the string overload, so both paths share one template and the
        ''' same uppercasing.
        ''' </summary>
        Public Shared Function GetFlatUnitIdentityKey(ByVal unitType As UnitType) As String
            ' Map builtin unit types.
            Dim unitTypeName As String = String.Empty
            ' Both locals are handed to GetUnitKeyAndName, but only unitKey is read afterwards, so
            ' unitTypeName has no effect on the result.
            Dim unitKey As String = String.Empty

            DC.Units.GetUnitKeyAndName(unitType, unitKey, unitTypeName)

            ' The returned key therefore depends only on the unit key that DC.Units supplies for
            ' unitType.
            Return GetFlatUnitIdentityKey(unitKey)
        End Function

        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="parentEntityName">Parent entity relationship name</param>
        ''' <param name="organizationAttributeName">Organization attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatActorOrganizationIdentityKey(ByVal parentEntityName As String, ByVal organizationAttributeName As String) As String
            '.flat.ACTORROLE.ACTORORGANIZATION.POSTALADDRESS
            Return String.Format(My.Resources.IFC2X3.FlatActorAttributeUniqueKey, parentEntityName.ToUpper(), organizationAttributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="parentEntityName">Parent entity relationship name</param>
        ''' <param name="personAttributeName">Person attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatActorPersonIdentityKey(ByVal parentEntityName As String, ByVal personAttributeName As String) As String
            '.flat.ACTORROLE.ACTORPERSON.POSTALADDRESS
            Return String.Format(My.Resources.IFC2X3.FlatPersonAttributeUniqueKey, parentEntityName.ToUpper(), personAttributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="parentEntityName">Parent entity relationship name</param>
        ''' <param name="addressAttributeName">Address attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatAddressIdentityKey(ByVal parentEntityName As String, ByVal addressAttributeName As String) As String
            ' The parent relation and the address attribute are both uppercased, like the inputs
            ' of the actor, person and system helpers.
            Return String.Format(My.Resources.IFC2X3.FlatAddressAttributeUniqueKey, parentEntityName.ToUpper(), addressAttributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Get Identity Key for flat parsing type
        ''' </summary>
        ''' <param name="parentEntityName">Parent entity relationship name</param>
        ''' <param name="systemAttributeName">System attribute name</param>
        ''' <returns>Identity Key</returns>
        Public Shared Function GetFlatSystemIdentityKey(ByVal parentEntityName As String, ByVal systemAttributeName As String) As String
            ' System attributes are keyed per parent relation, so the same attribute name under
            ' two parents yields two keys.
            Return String.Format(My.Resources.IFC2X3.FlatSystemAttributeUniqueKey, parentEntityName.ToUpper(), systemAttributeName.ToUpper())
        End Function

        ''' <summary>
        ''' Create an IFCEntity Identity in the Cube Identities namespace (differentiate between single and typed item sets).
        ''' </summary>
        ''' <param name="entityname"></param>
        ''' <param name="category"></param>
        ''' <param name="schema">IFC Schema prefix : ifc2x3/ifc4</param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetEntityIdentity(ByVal entityname As String, ByVal category As String, ByVal schema As String, ByVal model As DataModel.Model) As SemanticIdentity
            ' The local identifier comes from GetTypeLocalIdentifier using the category and is
            ' passed as the third argument of Add.
            Dim localId As String = GetTypeLocalIdentifier(entityname, category)

            ' The last Add argument is a lowercased path, for example schema "IFC2X3" and entity
            ' "IfcWall" give "ifc2x3/ifcwall"; the key, by contrast, keeps the entity's original
            ' casing.
            Return model.Cube.Identities.Add(GetEntityIdentityKey(entityname), entityname, localId, GetIAIIdenitificationSource(model), $"{schema.ToLower()}/{entityname.ToLower()}")
        End Function

        ''' <summary>
        ''' Create a Attribute Identity Object in the Cube Identities namespace
        ''' </summary>
        ''' <param name="entityName"></param>
        ''' <param name="attributeName"></param>
        ''' <param name="schema">IFC Schema prefix : ifc2x3/ifc4</param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetAttributeIdentity(ByVal entityName As String, ByVal attributeName As String, ByVal schema As String, ByVal model As DataModel.Model) As SemanticIdentity

            ' The description reads like "Name of IfcSpace", and the path is built from the entity
            ' rather than the attribute, so every attribute of one entity carries the same path as
            ' that entity's identity.
            Return model.Cube.Identities.Add(GetAttributeIdentityKey(entityName, attributeName), attributeName, $"{attributeName} of {entityName}", GetIAIIdenitificationSource(model), $"{schema.ToLower()}/{entityName.ToLower()}")
        End Function

        ''' <summary>
        ''' Create an IFCEntity plain Identity in the Cube Identities namespace (differentiate between single and typed item sets).
        ''' </summary>
        ''' <param name="entityName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetPlainEntityIdentity(ByVal entityName As String, ByVal model As DataModel.Model) As SemanticIdentity
            ' GetPlainName is called with True for entities; the attribute variant below passes
            ' False to the same helper.
            Dim key = GetPlainName(entityName, True)
            ' The primitive name is the plain namespace suffix resource followed directly by the
            ' unchanged entity name, with no separator added here.
            Dim primitiveName = $"{My.Resources.IFC2X3.PlainNamespaceSuffix}{entityName}"

            ' Unlike GetEntityIdentity, no path argument is passed and no metadata is written; the
            ' plain name becomes the display name and the primitive name becomes the third
            ' argument.
            Return model.Cube.Identities.Add(GetPlainEntityIdentityKey(entityName), key, primitiveName, GetIAIIdenitificationSource(model))
        End Function

        ''' <summary>
        ''' Create a plain Attribute Identity Object in the Cube Identities namespace
        ''' </summary>
        ''' <param name="entityName"></param>
        ''' <param name="attributeName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetPlainAttributeIdentity(ByVal entityName As String, ByVal attributeName As String, ByVal model As DataModel.Model) As SemanticIdentity
            ' Same as the entity variant, except that GetPlainName receives False.
            Dim key = GetPlainName(attributeName, False)
            Dim primitiveName = $"{My.Resources.IFC2X3.PlainNamespaceSuffix}{attributeName}"

            ' The key is built from both entity and attribute, but the name and primitive name
            ' come from the attribute alone, so the same attribute on two entities gets two
            ' identities with identical names.
            Return model.Cube.Identities.Add(GetPlainAttributeIdentityKey(entityName, attributeName), key, primitiveName, GetIAIIdenitificationSource(model))
        End Function


        ''' <summary>
        ''' Create a plain Attribute Identity Object in the Cube Identities namespace
        ''' </summary>
        ''' <param name="entityName"></param>
        ''' <param name="attributeName"></param>
        ''' <param name="relEntityName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetJumpAttributeIdentity(ByVal entityName As String, ByVal attributeName As String, ByVal relEntityName As String, ByVal model As Model) As SemanticIdentity
            ' Convenience overload that unwraps the model's cube; all identity creation happens in
            ' the Cube overload.
            Return GetJumpAttributeIdentity(entityName, attributeName, relEntityName, model.Cube)
        End Function

        ''' <summary>
        ''' Create a plain Attribute Identity Object in the Cube Identities namespace
        ''' </summary>
        ''' <param name="entityName"></param>
        ''' <param name="attributeName"></param>
        ''' <param name="relEntityName"></param>
        ''' <param name="cube"></param>
        ''' <returns></returns>
        Public Shared Function GetJumpAttributeIdentity(ByVal entityName As String, ByVal attributeName As String, ByVal relEntityName As String, ByVal cube As Cube) As SemanticIdentity
            ' The key carries only the entity and the attribute; relEntityName reaches the
            ' identity only through its description and metadata.
            Dim iKey = GetJumpAttributeIdentityKey(entityName, attributeName)
            ' Unlike all the other builders here, which use the IFC2x3 source, this identity is
            ' bound to the DC identification source. The name is the attribute prefixed with
            ' "NAVIGATE IN ", for example "NAVIGATE IN ContainedInStructure", and the description
            ' is the resource text followed directly by the target entity name.
            Dim rv As SemanticIdentity = cube.Identities.Add(iKey, $"NAVIGATE IN {attributeName}", My.Resources.IFC2X3.JumpIdentityDescription & relEntityName, Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetBelritroIdenitificationSource(cube))

            ' Records the target entity, source entity and source attribute as separate metadata
            ' items, so the three values can be read back without parsing the name or description.
            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.JumpIdentityAttributeKeyTargetEntity, relEntityName)
                .SetItem(My.Resources.IFC2X3.JumpIdentityAttributeKeySourceEntity, entityName)
                .SetItem(My.Resources.IFC2X3.JumpIdentityAttributeKeySourceAttribute, attributeName)
            End With

            Return rv
        End Function

        ''' <summary>
        ''' Create a plain Attribute Identity Object in the Cube Identities namespace
        ''' </summary>
        ''' <param name="identifier"></param>
        ''' <param name="name"></param>
        ''' <param name="description"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetFlatForeignAttributeIdentity(identifier As String, name As String, description As String, ByVal model As Model) As SemanticIdentity
            Dim iKey = GetFlatForeignAttributeIdentityKey(identifier)
            ' The name and description are used as given; only the key is derived from the
            ' identifier, in uppercase.
            Dim rv As SemanticIdentity = model.Cube.Identities.Add(iKey, name, description, GetIAIIdenitificationSource(model))

            With rv.Metadata
                ' The single-argument SetItem stores the attribute type marker key on its own,
                ' without the explicit value given to the parsing type item that follows.
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                ' Tags the identity with the flat lowercase parsing type, the same value used by
                ' the flat attribute, classification and material builders.
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.FlatLowerCaseName)
            End With

            Return rv
        End Function

        ''' <summary>
        ''' Create a plain Attribute Identity for flat parser
        ''' </summary>
        ''' <param name="attributeName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetFlatAttributeIdentity(ByVal attributeName As String, ByVal model As DataModel.Model) As SemanticIdentity
            ' The attribute name serves both as the name and as the third Add argument; only the
            ' key is uppercased, inside GetFlatAttributeIdentityKey.
            Dim key As String = attributeName
            Dim iKey As String = GetFlatAttributeIdentityKey(key)
            Dim rv As SemanticIdentity
            rv = model.Cube.Identities.Add(iKey, attributeName, key, GetIAIIdenitificationSource(model))

            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.FlatLowerCaseName)
                ' Keeps the original-case attribute name in metadata, since the key holds only the
                ' uppercased form.
                .SetItem(My.Resources.IFC2X3.AttributeKeyPrimitiveName, attributeName)
            End With

            Return rv
        End Function
        ''' <summary>
        ''' Create an identity for flat parsing of defined types
        ''' </summary>
        ''' <param name="typeAttributeName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetFlatAttributeIdentityForType(ByVal typeAttributeName As String, ByVal model As DataModel.Model) As SemanticIdentity
            Dim iKey As String = GetAttributeIdentityKeyForType(typeAttributeName)
            ' The name joins the plain form of the type attribute and the Type resource with an
            ' underscore; GetPlainName receives False here, as it does for attributes.
            Dim name = $"{GetPlainName(typeAttributeName, False)}_{My.Resources.IFC2X3.Type}"
            Dim rv As SemanticIdentity
            rv = model.Cube.Identities.Add(iKey, name, typeAttributeName, GetIAIIdenitificationSource(model))

            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                ' The IsType marker sets this identity apart from its object-side counterparts,
                ' which omit it.
                .SetItem(My.Resources.IFC2X3.AttributeKeyIsType)
                ' This is the only builder here that sets the parsing type to TypeUpperCaseName;
                ' the type-side classification and material builders keep FlatLowerCaseName.
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.TypeUpperCaseName)
                ' Keeps the original defined type name, since the key stores it uppercased.
                .SetItem(My.Resources.IFC2X3.AttributeKeyDefinedTypeName, typeAttributeName)
            End With

            Return rv
        End Function


        ''' <summary>
        ''' Create an identity for flat parsing of classification referencess
        ''' </summary>
        ''' <param name="parentEntityName"></param>
        ''' <param name="classificationReferenceAttributeName"></param>
        ''' <param name="classificationName"></param>
        ''' <param name="classificationRefObjName"></param>
        ''' <param name="ifcClassificationSource"></param>
        ''' <param name="ifcClassificationEdition"></param>
        ''' <param name="ifcClassificationName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetFlatClassificationReferenceIdentity(ByVal parentEntityName As String, ByVal classificationReferenceAttributeName As String, ByVal classificationName As String, ByVal classificationRefObjName As String, ByVal ifcClassificationSource As String, ByVal ifcClassificationEdition As String, ByVal ifcClassificationName As String, ByVal model As DataModel.Model) As SemanticIdentity
            ' The value passed as the third Add argument keeps the original casing of both names
            ' while iKey is uppercased; the name uses GetPlainName with True, as entities do.
            Dim key As String = String.Format(My.Resources.IFC2X3.NameClassificationReference, classificationReferenceAttributeName, classificationName)
            Dim iKey As String = GetFlatClassificationReferenceIdentityKey(classificationReferenceAttributeName, classificationName)
            Dim name = String.Format(My.Resources.IFC2X3.PrimitiveNameClassificationReference, GetPlainName(classificationReferenceAttributeName, True), classificationName)
            Dim rv As SemanticIdentity
            ' Because iKey ignores the reference object name, source, edition and IFC
            ' classification name, two calls that differ only in those values produce the same
            ' key.
            rv = model.Cube.Identities.Add(iKey, name, key, GetIAIIdenitificationSource(model))

            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.FlatLowerCaseName)
                ' Six metadata items store the reference attribute, the classification name and
                ' the classification's reference object name, source, edition and IFC name exactly
                ' as passed in, so values absent from the key are still recorded on the identity.
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceTypeName, classificationReferenceAttributeName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationName, classificationName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationRefObjName, classificationRefObjName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationSource, ifcClassificationSource)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationEdition, ifcClassificationEdition)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceIfcClassificationName, ifcClassificationName)
            End With

            Return rv
        End Function

        ''' <summary>
        ''' Mirrors GetFlatClassificationReferenceIdentity with the same name and third argument;
        ''' only the key template and the IsType marker differ, and the parsing type stays
        ''' FlatLowerCaseName.
        ''' </summary>
        Public Shared Function GetFlatClassificationReferenceIdentityForType(ByVal parentEntityName As String, ByVal classificationReferenceAttributeName As String, ByVal classificationName As String, ByVal classificationRefObjName As String, ByVal ifcClassificationSource As String, ByVal ifcClassificationEdition As String, ByVal ifcClassificationName As String, ByVal model As DataModel.Model) As SemanticIdentity
            Dim key As String = String.Format(My.Resources.IFC2X3.NameClassificationReference, classificationReferenceAttributeName, classificationName)
            Dim iKey As String = GetFlatClassificationReferenceIdentityKeyForType(classificationReferenceAttributeName, classificationName)
            Dim name = String.Format(My.Resources.IFC2X3.PrimitiveNameClassificationReference, GetPlainName(classificationReferenceAttributeName, True), classificationName)
            Dim rv As SemanticIdentity
            rv = model.Cube.Identities.Add(iKey, name, key, GetIAIIdenitificationSource(model))

            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                ' IsType is the only metadata item this variant adds over the object-side builder.
                .SetItem(My.Resources.IFC2X3.AttributeKeyIsType)
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.FlatLowerCaseName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceTypeName, classificationReferenceAttributeName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationName, classificationName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationRefObjName, classificationRefObjName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationSource, ifcClassificationSource)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceClassificationEdition, ifcClassificationEdition)
                .SetItem(My.Resources.IFC2X3.AttributeKeyFlatClassificationReferenceIfcClassificationName, ifcClassificationName)
            End With

            Return rv
        End Function

        ''' <summary>
        ''' Create an identity for flat parsing material
        ''' </summary>
        ''' <param name="parentEntityName"></param>
        ''' <param name="materialEntityName"></param>
        ''' <param name="materialAttributeName"></param>
        ''' <param name="model"></param>
        ''' <returns></returns>
        Public Shared Function GetFlatMaterialIdentity(ByVal parentEntityName As String, ByVal materialEntityName As String, ByVal materialAttributeName As String, ByVal model As DataModel.Model) As SemanticIdentity
            ' Material identities are keyed by the material attribute name only;
            ' materialEntityName is stored in metadata and does not change the key.
            Dim key As String = String.Format(My.Resources.IFC2X3.NameMaterialReference, materialAttributeName)
            Dim iKey As String = GetFlatMaterialIdentityKey(materialAttributeName)
            ' GetPlainName receives False here, whereas the classification reference builders pass
            ' True.
            Dim name = String.Format(My.Resources.IFC2X3.PrimitiveNameMaterialReference, GetPlainName(materialAttributeName, False))
            Dim rv As SemanticIdentity
            rv = model.Cube.Identities.Add(iKey, name, key, GetIAIIdenitificationSource(model))

            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.FlatLowerCaseName)
                ' Stores the material entity name and the unchanged attribute name, the latter
                ' because the key holds it uppercased.
                .SetItem(My.Resources.IFC2X3.AttributeKeyMaterialReferenceTypeName, materialEntityName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyMaterialReferenceAttributeName, materialAttributeName)
            End With

            Return rv
        End Function

        ''' <summary>
        ''' Type-side material builder: it uses the same third Add argument as the object variant,
        ''' but the type key template for the key and NameMaterialReferenceForType for the name.
        ''' </summary>
        Public Shared Function GetFlatMaterialIdentityForType(ByVal parentEntityName As String, ByVal materialEntityName As String, ByVal materialAttributeName As String, ByVal model As DataModel.Model) As SemanticIdentity
            Dim key As String = String.Format(My.Resources.IFC2X3.NameMaterialReference, materialAttributeName)
            Dim iKey As String = GetFlatMaterialIdentityKeyForType(materialAttributeName)
            Dim name = String.Format(My.Resources.IFC2X3.NameMaterialReferenceForType, GetPlainName(materialAttributeName, False))
            Dim rv As SemanticIdentity
            rv = model.Cube.Identities.Add(iKey, name, key, GetIAIIdenitificationSource(model))

            With rv.Metadata
                .SetItem(My.Resources.IFC2X3.AttributeKeyAttributeType)
                ' Adds the IsType marker; everything else in the metadata matches
                ' GetFlatMaterialIdentity.
                .SetItem(My.Resources.IFC2X3.AttributeKeyIsType)
                .SetItem(My.Resources.IFC2X3.AttributeKeyParsingType, My.Resources.IFC2X3.FlatLowerCaseName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyMaterialReferenceTypeName, materialEntityName)
                .SetItem(My.Resources.IFC2X3.AttributeKeyMaterialReferenceAttributeName, materialAttributeName)
            End With

            Return rv
        End Function

    End Class
End Namespace
