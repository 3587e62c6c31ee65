' Translates an IFC4 flat identity into the matching flat identity from the IFC2x3 library, so
' that one value can be located in a model under the older schema. The public entry point reads
' the identity's source key and picks a branch by prefix. Each branch gathers its inputs either
' from the identity's metadata, through a helper that warns on a missing key, or by cutting the
' source key after its prefix, through a splitting helper. It then asks the IFC2x3 Identities
' class for the element or type variant. Nothing is stored between calls; every result depends
' only on the arguments.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Simplebim.Developer.Core.Libraries.IFC4
    Partial Public Class Identities

        ''' <summary>
        ''' Returns True and sets ifc2x3Identity only when a branch produced a non-null identity.
        ''' Otherwise it returns False and leaves ifc2x3Identity as the caller passed it. Keys
        ''' outside ms_namespace, keys matching no listed prefix, and any failed metadata lookup all
        ''' end in the False path.
        ''' </summary>
        Public Shared Function TryGetIFC2x3FlatIdentity(ByVal identity As IdentityBase, ByVal model As Model, ByRef ifc2x3Identity As IdentityBase) As Boolean
            ' Stays Nothing unless one of the library calls below assigns it, and this is the
            ' single signal checked at the end.
            Dim ifc2x3SemanticIdentity As SemanticIdentity = Nothing
            ' Holds the parts of the source key after the branch prefix. Branches index into it
            ' directly, so they rely on the key having enough delimiter-separated segments.
            Dim selection As String() = Nothing

            ' These locals are reused as generic slots, and their names fit only the property-set
            ' branches. For example, propertySetName holds the material value in the material
            ' branches and the classification source location in the classification branches.
            ' Check each branch before renaming or reusing them.
            Dim entityName As String = Nothing
            Dim propertySetName As String = Nothing
            Dim propertyName As String = Nothing
            Dim propertySetAttributeName As String = Nothing
            Dim classificationNotationKey As String = Nothing
            Dim classificationNotationValue As String = Nothing

            ' The outer test filters out foreign keys before any prefix branch runs. The ElseIf
            ' chain then takes the first prefix that matches. If one constant were a prefix of
            ' another, the longer one would have to come first, or its keys would fall into the
            ' shorter branch.
            If identity.SourceKey.StartsWith(ms_namespace) Then

                If identity.SourceKey.StartsWith(Identities.SpatialStructureElement) Then
                    'Handles identities for:
                    'SpatialStructureElement
                    If TryGetMetadataValue(identity, ms_namespace & "predefinedtype", "Spatial Structure Element", entityName) Then

                        ' The element branch reads its entity name from ms_namespace plus
                        ' "predefinedtype", while the type branch below reads
                        ' ms_type_predefinedtype_key. The two kinds of identity therefore carry
                        ' different metadata keys.
                        ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatAttributeIdentity(entityName, model)
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementType) Then
                    'Handles identities for:
                    'SpatialStructureElementType
                    If TryGetMetadataValue(identity, ms_type_predefinedtype_key, "Spatial Structure Element Type", entityName) Then

                        ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatAttributeIdentityForType(entityName, model)
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementForeignAttribute) Then
                    'Handles identities for:
                    'SpatialStructureElementForeignAttribute
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementForeignAttribute, ms_namespace_delimeter)
                    ' Only the first segment after the prefix is used, and the identity's own Name
                    ' and Description are passed on unchanged.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatForeignAttributeIdentity(selection(0), identity.Name, identity.Description, model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementProperty) Then
                    'Handles identities for:
                    'SpatialStructureElementProperty
                    If TryGetMetadataValue(identity, ms_propertyset_entity_key, "Spatial Structure Element Property", entityName) Then
                        ' The nested Ifs stop at the first missing key. An identity missing
                        ' several keys therefore produces one warning, for the first key looked
                        ' up.
                        If TryGetMetadataValue(identity, ms_propertyset_name_key, "Spatial Structure Element Property", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_propertyset_property_key, "Spatial Structure Element Property", propertyName) Then
                                If TryGetMetadataValue(identity, ms_propertyset_nominalvalue_type_key, "Spatial Structure Element Property", propertySetAttributeName) Then

                                    ' All four values must be present. They go to the library in
                                    ' the order entity, set, property, then nominal value type.
                                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentity(String.Empty, entityName, propertySetName, propertyName, propertySetAttributeName, model)
                                End If
                            End If
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementTypeProperty) Then
                    'Handles identities for:
                    'SpatialStructureElementTypeProperty
                    If TryGetMetadataValue(identity, ms_propertyset_entity_key, "Spatial Structure Element Type Property", entityName) Then
                        If TryGetMetadataValue(identity, ms_propertyset_name_key, "Spatial Structure Element Type Property", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_propertyset_property_key, "Spatial Structure Element Type Property", propertyName) Then
                                If TryGetMetadataValue(identity, ms_propertyset_nominalvalue_type_key, "Spatial Structure Element Type Property", propertySetAttributeName) Then

                                    ' Same four metadata keys as the element property branch, but
                                    ' resolved with the ForType variant.
                                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentityForType(String.Empty, entityName, propertySetName, propertyName, propertySetAttributeName, model)
                                End If
                            End If
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementQuantity) Then
                    'Handles identities for:
                    'SpatialStructureElementQuantity
                    If TryGetMetadataValue(identity, ms_quantityset_entity_key, "Spatial Structure Element Quantity", entityName) Then
                        ' Quantity branches read the quantity-set entity and name keys, then put
                        ' the value type from ms_propertyset_quantity_value_type_key into
                        ' propertyName.
                        If TryGetMetadataValue(identity, ms_quantityset_name_key, "Spatial Structure Element Quantity", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_propertyset_quantity_value_type_key, "Spatial Structure Element Quantity", propertyName) Then

                                ' Takes only three metadata values, unlike the property branches,
                                ' which need four.
                                ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatQuantityIdentity(String.Empty, entityName, propertySetName, propertyName, model)
                            End If
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementTypeQuantity) Then
                    'Handles identities for:
                    'SpatialStructureElementTypeQuantity
                    If TryGetMetadataValue(identity, ms_quantityset_entity_key, "Spatial Structure Element Type Quantity", entityName) Then
                        ' Same three quantity keys as the element branch; only the library method
                        ' differs.
                        If TryGetMetadataValue(identity, ms_quantityset_name_key, "Spatial Structure Element Type Quantity", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_propertyset_quantity_value_type_key, "Spatial Structure Element Type Quantity", propertyName) Then

                                ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatQuantityIdentityForType(String.Empty, entityName, propertySetName, propertyName, model)
                            End If
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementUnit) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementUnit
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementUnit, ms_namespace_delimeter)
                    ' The unit kind comes from the key remainder, and the unit name comes from
                    ' identity.Name rather than from metadata.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatUnitIdentity(selection(0), identity.Name, model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementActor) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementActor
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementActor, ms_value_delimeter)
                    ' Splits on ms_value_delimeter and reads two segments. A remainder without
                    ' that delimiter yields a one-element array, so selection(1) raises
                    ' IndexOutOfRangeException rather than returning False.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatActorOrganizationIdentity(selection(0), selection(1), model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementMaterial) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementMaterial
                    If TryGetMetadataValue(identity, ms_namespace & "predefinedtype.name", "Spatial Structure Element Material", entityName) Then
                        ' Material branches build both keys from ms_namespace and read a name into
                        ' entityName and a value into propertySetName.
                        If TryGetMetadataValue(identity, ms_namespace & "predefinedtype.value", "Spatial Structure Element Material", propertySetName) Then

                            ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatMaterialIdentity(String.Empty, entityName, propertySetName, model)
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementTypeMaterial) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementTypeMaterial
                    If TryGetMetadataValue(identity, ms_namespace & "predefinedtype.name", "Spatial Structure Element Type Material", entityName) Then
                        ' Same keys as the element material branch; only the ForType target
                        ' differs.
                        If TryGetMetadataValue(identity, ms_namespace & "predefinedtype.value", "Spatial Structure Element Type Material", propertySetName) Then

                            ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatMaterialIdentityForType(String.Empty, entityName, propertySetName, model)
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementClassification) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementClassification
                    If TryGetMetadataValue(identity, ms_classificationreference_source_name_key, "Spatial Structure Element Classification", entityName) Then
                        ' Classification needs six metadata values, read in order: source name,
                        ' source location, edition, classification reference, reference name,
                        ' reference description. The first missing one ends the branch.
                        If TryGetMetadataValue(identity, ms_classificationreference_source_location_key, "Spatial Structure Element Classification", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_classificationreference_edition_key, "Spatial Structure Element Classification", propertyName) Then
                                If TryGetMetadataValue(identity, ms_classificationreference_classification_reference_key, "Spatial Structure Element Classification", propertySetAttributeName) Then
                                    If TryGetMetadataValue(identity, ms_classificationreference_reference_name_key, "Spatial Structure Element Classification", classificationNotationKey) Then
                                        If TryGetMetadataValue(identity, ms_classificationreference_reference_description_key, "Spatial Structure Element Classification", classificationNotationValue) Then

                                            ' The six values are passed positionally in the same
                                            ' order they were read. Reordering the lookups above
                                            ' without reordering these arguments would silently
                                            ' swap fields.
                                            ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentity(String.Empty, entityName, propertySetName, propertyName, propertySetAttributeName, classificationNotationKey, classificationNotationValue, model)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementTypeClassification) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementTypeClassification
                    If TryGetMetadataValue(identity, ms_classificationreference_source_name_key, "Spatial Structure Element Type Classification", entityName) Then
                        ' Mirrors the element classification branch key for key, and feeds the
                        ' ForType method.
                        If TryGetMetadataValue(identity, ms_classificationreference_source_location_key, "Spatial Structure Element Type Classification", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_classificationreference_edition_key, "Spatial Structure Element Type Classification", propertyName) Then
                                If TryGetMetadataValue(identity, ms_classificationreference_classification_reference_key, "Spatial Structure Element Type Classification", propertySetAttributeName) Then
                                    If TryGetMetadataValue(identity, ms_classificationreference_reference_name_key, "Spatial Structure Element Type Classification", classificationNotationKey) Then
                                        If TryGetMetadataValue(identity, ms_classificationreference_reference_description_key, "Spatial Structure Element Type Classification", classificationNotationValue) Then

                                            ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityForType(String.Empty, entityName, propertySetName, propertyName, propertySetAttributeName, classificationNotationKey, classificationNotationValue, model)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementProfile) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementProfile
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementProfile, ms_namespace_delimeter)
                    ' Profiles use only the first namespace-delimited segment; any further
                    ' segments are ignored.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatProfileIdentity(String.Empty, selection(0), model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementTypeProfile) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementTypeProfile
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementTypeProfile, ms_namespace_delimeter)
                    ' Same split as the element profile branch, resolved for the type.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatProfileIdentityForType(String.Empty, selection(0), model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementAddress) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementAddress
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementAddress, ms_value_delimeter)
                    ' Like the actor branch, this needs two value-delimited segments after the
                    ' prefix.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatAddressIdentity(selection(0), selection(1), model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementApplicationAssignment) Then
                    'Handles identities for:
                    'SpatialStructureElementApplicationAssignment
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementApplicationAssignment, ms_value_delimeter)
                    ' Application assignment keys resolve to an actor person identity, built from
                    ' two value-delimited segments.
                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatActorPersonIdentity(selection(0), selection(1), model)

                ElseIf identity.SourceKey.StartsWith(Identities.SpatialStructureElementSpecialPropertySet) Then
                    'Handles identities for:
                    'IfcSpatialStructureElementPropertySet
                    selection = SplitSourceKey(identity.SourceKey, Identities.SpatialStructureElementSpecialPropertySet, ms_value_delimeter)
                    ' Reads the same four property-set keys as the property branch. The split
                    ' result assigned just above is not used by this call.
                    If TryGetMetadataValue(identity, ms_propertyset_entity_key, "Spatial Structure Element Special Property Set", entityName) Then
                        If TryGetMetadataValue(identity, ms_propertyset_name_key, "Spatial Structure Element Special Property Set", propertySetName) Then
                            If TryGetMetadataValue(identity, ms_propertyset_property_key, "Spatial Structure Element Special Property Set", propertyName) Then
                                If TryGetMetadataValue(identity, ms_propertyset_nominalvalue_type_key, "Spatial Structure Element Special Property Set", propertySetAttributeName) Then

                                    ifc2x3SemanticIdentity = Libraries.IFC2x3.Identities.GetFlatSpecialPropertySetIdentity(String.Empty, entityName, propertySetName, propertyName, propertySetAttributeName, model)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached whether the branches matched or not, so it is the single place where failure
            ' is reported to the caller.
            If ifc2x3SemanticIdentity Is Nothing Then

                Return False
            End If
            ' The semantic identity is handed back through the IdentityBase out parameter, and it
            ' is assigned only on success.
            ifc2x3Identity = ifc2x3SemanticIdentity
            Return True
        End Function

        ''' <summary>
        ''' Looks up one metadata key. On a miss it reports a warning built from the branch
        ''' description, the identity's debugger display text and the key, then returns False
        ''' without touching value. This lets callers chain lookups with nested Ifs.
        ''' </summary>
        Private Shared Function TryGetMetadataValue(ByVal identity As IdentityBase, ByVal key As String, ByVal description As String, ByRef value As String) As Boolean
            Dim foundValue As String = Nothing
            ' TryGetValue leaves foundValue as Nothing on a miss. The early return keeps that
            ' Nothing from reaching the caller's variable.
            If Not identity.Metadata.TryGetValue(key, foundValue) Then
                ReportWarning(description & " - not found while resolving moniker " & identity.DebuggerDisplayValue & " - key " & key)
                Return False
            End If
            ' A key present with an empty or Nothing value still counts as found and is copied
            ' through.
            value = foundValue
            Return True
        End Function

        ''' <summary>
        ''' Sets message and returns True only when identityName begins with prefix. Otherwise it
        ''' returns False and leaves message as passed in.
        ''' </summary>
        Private Shared Function TrySplitIdentity(ByVal identityName As String, ByVal prefix As String, ByVal description As String, ByRef message As String) As Boolean
            If identityName.StartsWith(prefix) Then
                ' The format string has a single placeholder, {0}, which is filled by description.
                message = String.Format("Unexpected You should forward this information to Simplebim support to fix this and forward also Error_Log report produced by Simplebim version_details files (ctrl+d+i inside Simplebim product and menu tool assistance page), together with description of problem: {0}", description, identityName.Substring(prefix.Length))
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the pieces of sourceKey after prefix, cut at delimiter. For example, a key
        ''' "PREFIXa;b" with prefix "PREFIX" and delimiter ";" gives {"a", "b"}. Empty pieces are
        ''' kept, so "PREFIX;b" gives {"", "b"}.
        ''' </summary>
        Private Shared Function SplitSourceKey(ByVal sourceKey As String, ByVal prefix As String, ByVal delimiter As String) As String()

            ' Assumes sourceKey begins with prefix, which each caller checks with StartsWith
            ' first. A key shorter than the prefix would make Substring throw
            ' ArgumentOutOfRangeException.
            sourceKey = sourceKey.Substring(prefix.Length)

            ' With no delimiter in the remainder, the result is a single-element array holding the
            ' whole remainder, so index 0 is always present.
            Return sourceKey.Split(delimiter)
        End Function
    End Class

End Namespace
