' Creates semantic identities, registers them in a cube, and looks up identities on columns. Each
' Get...Identity factory builds its key with a matching Get...IdentityKey helper. It then adds the
' identity to cube.Identities with a display name, a description and an identification source, and
' most factories also tag its metadata with the representation, the semantic type and the names it
' came from. The query functions read that data back. The Flat marker set by the factories is what
' TryGetFlatIdentity and GetFlatIdentity search for, and the SourceKey prefix decides which IFC
' schema an identity is counted under. The only state the functions share is the cube passed in.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Ontology
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4
Partial Public Class Identities

#Region "Flat Materials"

    ''' <summary>
    ''' The key is built from materialAttributeName alone, so calls with the same attribute name but
    ''' different entity names produce the same key. materialEntityName is kept only in the
    ''' metadata.
    ''' </summary>
    Public Shared Function GetFlatMaterialIdentityForType(parentEntityName As String, materialEntityName As String, materialAttributeName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatMaterialIdentityKeyForType(materialAttributeName), $"Flat material {GetNaturalLanguageName(materialAttributeName, False)}", $"Flat Identity for type material {materialAttributeName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            ' The ForType factories add the TypeData marker on top of Flat. Their instance
            ' counterparts, such as GetFlatProfileIdentity, leave it out, and this marker plus the
            ' ForType key helper is what separates the two kinds.
            .Metadata.SetItem(MetadataConstants.SemanticType.TypeData)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.Material)
            .Metadata.SetItem(MetadataConstants.EntityName.EntityName, materialEntityName)
            .Metadata.SetItem(MetadataConstants.AttributeName.MaterialAttributeName, materialAttributeName)
        End With
        Return result
    End Function

    ''' <summary>
    ''' The key depends only on the reference attribute name and the classification name. The
    ''' reference object name and the IFC source, edition and name go into metadata only. For
    ''' example, attribute "A" from classification "C" with edition 1 and with edition 2 both map to
    ''' the same key and differ only in what this call writes to metadata.
    ''' </summary>
    Public Shared Function GetFlatClassificationReferenceIdentity(parentEntityName As String, classificationReferenceAttributeName As String, classificationName As String, classificationRefObjName As String, ifcClassificationSource As String, ifcClassificationEdition As String, ifcClassificationName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatClassificationReferenceIdentityKey(classificationReferenceAttributeName, classificationName), $"Classification reference {GetNaturalLanguageName(classificationReferenceAttributeName, True)} from {classificationName}", $"Classification reference {classificationReferenceAttributeName} from {classificationName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.ClassificationReference)
            .Metadata.SetItem(MetadataConstants.AttributeName.ClassificationReferenceAttributeName, classificationReferenceAttributeName)
            .Metadata.SetItem(MetadataConstants.ReferencedEntityName.ClassificationName, classificationName)
            .Metadata.SetItem(MetadataConstants.ReferencedEntityName.IfcClassificationReferenceObjectName, classificationRefObjName)
            .Metadata.SetItem(MetadataConstants.IfcClassificationReference.IfcSource, ifcClassificationSource)
            .Metadata.SetItem(MetadataConstants.IfcClassificationReference.IfcEdition, ifcClassificationEdition)
            .Metadata.SetItem(MetadataConstants.IfcClassificationReference.IfcName, ifcClassificationName)
        End With
        Return result
    End Function

    ''' <summary>
    ''' Mirrors GetFlatClassificationReferenceIdentity but uses the ForType key helper, puts "for
    ''' type" in the display name and adds TypeData. The description text is the same as the
    ''' instance variant's, so the two can only be told apart by key, name and metadata.
    ''' </summary>
    Public Shared Function GetFlatClassificationReferenceIdentityForType(parentEntityName As String, classificationReferenceAttributeName As String, classificationName As String, classificationRefObjName As String, ifcClassificationSource As String, ifcClassificationEdition As String, ifcClassificationName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatClassificationReferenceIdentityKeyForType(classificationReferenceAttributeName, classificationName), $"Classification reference for type {GetNaturalLanguageName(classificationReferenceAttributeName, True)} from {classificationName}", $"Classification reference {classificationReferenceAttributeName} from {classificationName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.TypeData)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.ClassificationReference)
            .Metadata.SetItem(MetadataConstants.AttributeName.ClassificationReferenceAttributeName, classificationReferenceAttributeName)
            .Metadata.SetItem(MetadataConstants.ReferencedEntityName.ClassificationName, classificationName)
            .Metadata.SetItem(MetadataConstants.ReferencedEntityName.IfcClassificationReferenceObjectName, classificationRefObjName)
            .Metadata.SetItem(MetadataConstants.IfcClassificationReference.IfcSource, ifcClassificationSource)
            .Metadata.SetItem(MetadataConstants.IfcClassificationReference.IfcEdition, ifcClassificationEdition)
            .Metadata.SetItem(MetadataConstants.IfcClassificationReference.IfcName, ifcClassificationName)
        End With
        Return result
    End Function

    ''' <summary>
    ''' The key comes from the profile attribute name alone. The attribute name is stored under the
    ''' generic AttributeName constant rather than a profile-specific one, so readers must combine
    ''' it with the Profile semantic type.
    ''' </summary>
    Public Shared Function GetFlatProfileIdentity(parentEntityName As String, profileAttributeName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatProfileIdentityKey(profileAttributeName), $"Profile {GetNaturalLanguageName(profileAttributeName, True)}", $"Identity for profile {profileAttributeName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.Profile)
            .Metadata.SetItem(MetadataConstants.AttributeName.AttributeName, profileAttributeName)
        End With
        Return result
    End Function

    ''' <summary>
    ''' Same as GetFlatProfileIdentity except for the ForType key, the " for type" suffix on the
    ''' display name and the TypeData marker.
    ''' </summary>
    Public Shared Function GetFlatProfileIdentityForType(parentEntityName As String, profileAttributeName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatProfileIdentityKeyForType(profileAttributeName), $"Profile {GetNaturalLanguageName(profileAttributeName, True)} for type", $"Identity for profile {profileAttributeName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.TypeData)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.Profile)
            .Metadata.SetItem(MetadataConstants.AttributeName.AttributeName, profileAttributeName)
        End With
        Return result
    End Function

#End Region

#Region "Natural language"

    Public Shared Function GetJumpAttributeIdentity(entityName As String, attributeName As String, relEntityName As String, cube As Cube) As SemanticIdentity
        Dim key = GetJumpAttributeIdentityKey(entityName, attributeName)
        ' This identity uses the Belritro identification source rather than BSI and gets no Flat
        ' marker. The key is built from entity and attribute only, so relEntityName affects just
        ' the description and metadata.
        Dim result = cube.Identities.Add(key, $"Jumping attribute {attributeName}", $"Ein Springen zum Objekt {relEntityName}", DC.Identities.GetBelritroIdenitificationSource(cube))
        With result
            ' All three original names are recorded, including relEntityName. Since the key leaves
            ' relEntityName out, this metadata and the description are the only places it can be
            ' read back from.
            .Metadata.SetItem(MetadataConstants.EntityName.OriginalRelatedEntityName, relEntityName)
            .Metadata.SetItem(MetadataConstants.EntityName.OriginalEntityName, entityName)
            .Metadata.SetItem(MetadataConstants.AttributeName.OriginalAttributeName, attributeName)
        End With
        Return result
    End Function

    ''' <summary>
    ''' The name comes from a lookup that needs only the entity name, while the description lookup
    ''' also needs the cube. Unlike the flat factories, no metadata is set, so identities made here
    ''' carry neither the Flat marker nor a semantic type.
    ''' </summary>
    Public Shared Function GetNaturalLanguageEntityIdentity(entityName As String, cube As Cube) As SemanticIdentity
        Dim description As String
        Dim name = GetNaturalLanguageEntityName(entityName)
        description = GetNaturalLanguageEntityDescription(entityName, cube)
        Return cube.Identities.Add(GetEntityNaturalLanguageIdentityKey(entityName), name, description, DC.Identities.GetBsiIdentificationSource(cube))
    End Function

    ''' <summary>
    ''' Derives both the name and the description from the entity and attribute names. It produces
    ''' the same key as the overload below when that overload is given an identity whose Name equals
    ''' attributeName.
    ''' </summary>
    Public Shared Function GetNaturalLanguageAttributeIdentity(entityName As String, attributeName As String, cube As Cube) As SemanticIdentity
        Dim description As String
        Dim name = GetNaturalLanguageAttributeName(entityName, attributeName)
        description = GetNaturalLanguageAttributeDescription(entityName, attributeName, cube)
        Return cube.Identities.Add(GetAttributeNaturalLanguageIdentityKey(entityName, attributeName), name, description, DC.Identities.GetBsiIdentificationSource(cube))
    End Function

    ''' <summary>
    ''' Takes the attribute name from ifcIdentity.Name and reuses ifcIdentity.Description as is,
    ''' instead of looking a description up through the cube. For entity "E" and an identity named
    ''' "A", the key is the same as GetNaturalLanguageAttributeIdentity("E", "A", cube).
    ''' </summary>
    Public Shared Function GetNaturalLanguageAttributeIdentity(entityName As String, ifcIdentity As IdentityBase, cube As Cube) As SemanticIdentity
        Dim description As String
        Dim name = GetNaturalLanguageAttributeName(entityName, ifcIdentity.Name)
        description = ifcIdentity.Description
        Return cube.Identities.Add(GetAttributeNaturalLanguageIdentityKey(entityName, ifcIdentity.Name), name, description, DC.Identities.GetBsiIdentificationSource(cube))
    End Function

#End Region

#Region "Flat Addresses, Actors and Property Sets"

    ''' <summary>
    ''' Unlike the material and profile keys, this key includes parentEntityName. The same address
    ''' attribute on two different entities therefore yields two distinct identities. The parent
    ''' name is also written into the description and the metadata.
    ''' </summary>
    Public Shared Function GetFlatAddressIdentity(parentEntityName As String, addressAttributeName As String, cube As Cube) As SemanticIdentity
        Dim result = cube.Identities.Add(GetFlatAddressIdentityKey(parentEntityName, addressAttributeName), $"Address {addressAttributeName}", $"Address {addressAttributeName} of {parentEntityName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.Address)
            .Metadata.SetItem(MetadataConstants.EntityName.ParentEntityName, parentEntityName)
            .Metadata.SetItem(MetadataConstants.AttributeName.AttributeName, addressAttributeName)
        End With
        Return result
    End Function

    Public Shared Function GetFlatActorPersonIdentity(parentEntityName As String, personAttributeName As String, cube As Cube) As SemanticIdentity
        ' The display name is plain concatenation with no natural-language conversion, so an
        ' attribute named "Owner" gets the name "Owner person".
        Dim result = cube.Identities.Add(GetFlatActorPersonIdentityKey(parentEntityName, personAttributeName), personAttributeName & " person", $"Person {personAttributeName} of {parentEntityName}", DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.ActorPerson)
            .Metadata.SetItem(MetadataConstants.EntityName.ParentEntityName, parentEntityName)
            .Metadata.SetItem(MetadataConstants.AttributeName.AttributeName, personAttributeName)
        End With
        Return result
    End Function

    Public Shared Function GetFlatSpecialPropertySetIdentity(parentEntityName As String, propertySetName As String, propertyName As String, typename As String, columnType As String, cube As Cube) As SemanticIdentity
        ' The key combines the parent entity, property set and property names, while typename and
        ' columnType are stored in metadata only. Two calls that differ only in type or column
        ' type therefore share a key. The display name comes from the property name and the
        ' description from the PropertySets lookup.
        Dim result = cube.Identities.Add(GetFlatSpecialPropertySetIdentityKey(parentEntityName, propertySetName, propertyName), GetNaturalLanguageName(propertyName, False), PropertySets.GetPropertyDescription(propertySetName, propertyName), DC.Identities.GetBsiIdentificationSource(cube))
        With result
            .Metadata.SetItem(MetadataConstants.BaseRepresentation.Flat)
            .Metadata.SetItem(MetadataConstants.SemanticType.SemanticType, MetadataConstants.SemanticType.SpecialPropertySet)
            .Metadata.SetItem(MetadataConstants.PropertySet.PropertySetName, propertySetName)
            .Metadata.SetItem(MetadataConstants.PropertySet.PropertyName, propertyName)
            .Metadata.SetItem(MetadataConstants.PropertySet.TypeName, typename)
            .Metadata.SetItem(MetadataConstants.PropertySet.ColumnType, columnType)
            .Metadata.SetItem(MetadataConstants.EntityName.ParentEntityName, parentEntityName)
        End With
        Return result
    End Function

#End Region

#Region "Ifc Identities"

    Public Shared Function IsIfc2x3Identity(item As IdentityBase) As Boolean
        ' The decision rests entirely on the SourceKey prefix; the identity's metadata is not
        ' consulted.
        Return item.SourceKey.StartsWith(SourceKeyPrefixes.Ifc2x3)
    End Function

    Public Shared Function IsIfc4Identity(item As IdentityBase) As Boolean
        ' Three cases. A key with the Ifc4 prefix counts as IFC4. A key with only the generic Ifc
        ' prefix also counts, unless it carries the Ifc2x3 prefix. Any other key does not count.
        ' So an Ifc-prefixed key that is not marked as 2x3 is treated as IFC4 by default.
        If item.SourceKey.StartsWith(SourceKeyPrefixes.Ifc4) Then
            Return True
        ElseIf item.SourceKey.StartsWith(SourceKeyPrefixes.Ifc) Then
            If Not item.SourceKey.StartsWith(SourceKeyPrefixes.Ifc2x3) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Shared Function IsIfcColumn(item As ColumnBase) As Boolean
        ' Either the IfcEntity or the Nominal classification is enough. A column with neither is
        ' not treated as an IFC column, whatever its identities say.
        If item.Classifications.Contains(ColumnClassifications.IfcEntity) Then
            Return True
        ElseIf item.Classifications.Contains(ColumnClassifications.Nominal) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsIfcTable(item As Table) As Boolean
        ' Same rule as IsIfcColumn, applied to table classifications.
        If item.Classifications.Contains(TableClassifications.IfcEntity) Then
            Return True
        ElseIf item.Classifications.Contains(TableClassifications.Nominal) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function TryGetFlatIdentity(item As ColumnBase, ByRef identity As IdentityBase) As Boolean
        ' Returns the first identity, in the order item.Identities enumerates them, that carries
        ' the Flat marker, whatever its IFC version. If a column has flat identities for both
        ' schemas, the earlier one wins. On False, identity is left as the caller passed it.
        For Each i In item.Identities
            If i.Metadata.Contains(MetadataConstants.BaseRepresentation.Flat) Then
                identity = i
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Tries to find flat identity (by Ifc version).
    ''' </summary>
    ''' <param name="item">Column</param>
    ''' <param name="version">Ifc Version</param>
    ''' <param name="identity">Identity.</param>
    ''' <returns>Whether successful</returns>
    Public Shared Function TryGetFlatIdentity(item As ColumnBase, version As IfcVersion, ByRef identity As IdentityBase) As Boolean
        For Each i In item.Identities
            If i.Metadata.Contains(MetadataConstants.BaseRepresentation.Flat) Then
                ' Only flat identities reach the version test. A version value other than Ifc2x3
                ' or Ifc4 matches nothing, so the loop ends and False is returned.
                Select Case version
                    Case IfcVersion.Ifc2x3
                        If IsIfc2x3Identity(i) Then
                            identity = i
                            Return True
                        End If
                    Case IfcVersion.Ifc4
                        If IsIfc4Identity(i) Then
                            identity = i
                            Return True
                        End If
                End Select
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Same search as the version-aware TryGetFlatIdentity, but it signals no match by returning
    ''' Nothing, so callers must check for it before use.
    ''' </summary>
    Public Shared Function GetFlatIdentity(item As ColumnBase, version As IfcVersion) As IdentityBase
        For Each i In item.Identities
            If i.Metadata.Contains(MetadataConstants.BaseRepresentation.Flat) Then
                Select Case version
                    Case IfcVersion.Ifc2x3
                        If IsIfc2x3Identity(i) Then
                            Return i
                        End If
                    Case IfcVersion.Ifc4
                        If IsIfc4Identity(i) Then
                            Return i
                        End If
                End Select
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Version-agnostic like the first TryGetFlatIdentity, and returns Nothing when no identity has
    ''' the Flat marker.
    ''' </summary>
    Public Shared Function GetFlatIdentity(item As ColumnBase) As IdentityBase
        For Each i In item.Identities
            If i.Metadata.Contains(MetadataConstants.BaseRepresentation.Flat) Then
                Return i
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function TryGetIfcIdentity(item As ColumnBase, version As IfcVersion, ByRef result As IdentityBase) As Boolean
        ' Unlike the flat lookups, this search has no Flat filter; only the source key prefix
        ' matters. A non-flat identity listed before a flat one of the same schema is the one
        ' returned, and a version other than the two handled returns False.
        For Each i In item.Identities
            Select Case version
                Case IfcVersion.Ifc2x3
                    If IsIfc2x3Identity(i) Then
                        result = i
                        Return True
                    End If
                Case IfcVersion.Ifc4
                    If IsIfc4Identity(i) Then
                        result = i
                        Return True
                    End If
            End Select
        Next
        Return False
    End Function

#End Region

End Class
End Namespace
