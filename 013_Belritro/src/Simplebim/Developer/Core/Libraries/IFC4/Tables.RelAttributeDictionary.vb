' Builds a lookup table that maps relation-attribute key constants to library constant values, and
' returns a newly filled Dictionary(Of String, String) on every call. The fixed entries are added
' first in one block. Only afterwards, and only when the caller asks, is the same dictionary
' handed to Ifc2x3Merge so it can append more entries. No state is shared between calls, because
' the table is rebuilt from the constants each time rather than cached. Keys must be distinct but
' values repeat freely, so the table is many-to-one and cannot be inverted without losing entries.
Imports Belritro.SimpleBim.Developer.Constants
Imports Belritro.SimpleBim.Developer.Libraries

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class Tables

        ''' <summary>
        ''' The caller owns the returned dictionary and may change it without affecting what later
        ''' calls return, since each call starts from an empty instance.
        ''' </summary>
        Public Shared Function GetRelAttributeDictionary(includeDeletedIfc2X3Attributes As Boolean) As Dictionary(Of String, String)
            ' No comparer is supplied, so lookups use the default string equality, which is
            ' ordinal and case-sensitive. A key that differs only in letter case will not match.
            Dim r As New Dictionary(Of String, String)
            ' Add, unlike the indexer, throws ArgumentException when a key is already present. Two
            ' key constants with the same string value would therefore make the whole call fail,
            ' rather than quietly keeping the later mapping. Values may repeat: l_IfcReferences,
            ' for example, is added under four different keys in this block.
            r.Add(r_AdvisedEntityAttribute, l_CmN_thing)
            r.Add(r_AnnotatedLibraryInstanceAttribute, l_IfcReferences)
            r.Add(r_ApplicationToFacetAttribute, l_IfcApplication)
            r.Add(r_ApplicationToWorkAttribute, l_IfcSoftwareFunctionality)
            r.Add(r_AppliedApplicationToDefinedByPropertiesAttribute, l_IfcSoftwareFunctionality)
            r.Add(r_AppliedClassificationToAppliedClassificationReferenceAttribute, l_IfcClassification)
            r.Add(r_AreaToGeographicPropertiesAttribute, l_IfcGeographicElement)
            r.Add(r_AssignedGeographicCoordinateSystemAttribute, l_IfcCoordinateReferenceSystem)
            r.Add(r_AssignedObjectiveToRealizedObjectiveAttribute, l_IfcObjective)
            r.Add(r_AssociatedBasisCurveInstanceAttribute, l_IfcSegmentedReferenceCurve)
            r.Add(r_ChangedToChangedByGeneralSectionTypeToProfileAttribute, l_IfcProfileDef)
            r.Add(r_ClassificationReferenceToAppliedClassificationReferencesAttribute, l_IfcClassificationReference2)
            r.Add(r_ClassificationToDerivedMaterialLayerSetToLayerAttribute, l_IfcProfileDef)
            r.Add(r_ClassificationToDerivedMaterialLayerSetToProfileAttribute, l_IfcMaterialLayerSet)
            r.Add(r_ClassificationToDerivedMaterialListToMaterialSetAttribute, l_IfcMaterialLayerSet)
            r.Add(r_ClassificationToSectionTypeAttribute, l_IfcPropertyComplexType)
            r.Add(r_CompositeCurveToCurveSegmentAttribute, l_IfcCompositeCurveSegment)
            r.Add(r_ConstraintToGeometricConstraintToInstantiatedRelatedElementAttribute, l_IfcConstraint)
            r.Add(r_CostControlInstanceToRelatingControlAttribute, l_IfcConstraint)
            r.Add(r_CostItemInstanceToRelatingControlAttribute, l_IfcCostItem)
            r.Add(r_CostItemAssignmentInstanceToRelatingControlAttribute, l_IfcPerson)
            r.Add(r_CostValueInstanceToRelatingControlAttribute, l_IfcDescriptiveMeasure)
            r.Add(r_CurveSegmentToParentCurveBoundedByAttribute, l_IfcCompositeCurve)
            r.Add(r_CurveSegmentToPlacementAttribute, l_IfcDimensionalExponents)
            r.Add(r_DateTimeSelectToDateAttribute, l_IfcCompositeCurveSegment)
            r.Add(r_DateTimeSelectToDateTimeAttribute, l_IfcReferences)
            r.Add(r_DefinedByTypePropertiesAttribute, l_IfcSegmentedReferenceCurve)
            r.Add(r_DependentDimensionAttribute, l_IfcDimensionalExponents)
            r.Add(r_DerivedMaterialLayerSetToLayerAttribute, l_IfcCostItem)
            r.Add(r_DescriptiveMeasureAttribute, l_IfcDescriptiveMeasure)
            r.Add(r_DocumentAttribute, l_IfcReferences)
            r.Add(r_DocumentReferenceToDocumentTargetAttribute, l_IfcElement)
            r.Add(r_DraughtingCalloutToContentsAttribute, l_IfcDraughtingCalloutElement)
            r.Add(r_DraughtingCalloutRelationshipAttribute, l_IfcDraughtingCalloutElement)
            r.Add(r_ElementsOfSetAttribute, l_IfcSet)
            r.Add(r_ExternalObjectRelationshipAttribute, l_IfcSet)
            r.Add(r_ExternallyDefinedRepresentationToRepresentationAttribute, l_IfcRepresentation)
            r.Add(r_ExtrudedDirectionAttribute, l_IfcRepresentation)
            r.Add(r_ExtrusionSurfaceToSurfaceReferenceAttribute, l_IfcSurfaceOrFaceSurface)
            r.Add(r_FacetedSolidToOuterAttribute, l_IfcClassification)
            r.Add(r_FaceToFaceBoundAttribute, l_IfcFaceBound)
            r.Add(r_FillStyleToItemRepresentationAttribute, l_IfcGeometricRepresentationItem)
            r.Add(r_FunctionalitiesAttribute, l_IfcGeometricRepresentationItem)
            r.Add(r_HasAssignedObjectsAttribute, l_IfcGeographicElement)
            r.Add(r_IfcActorAttribute, l_IfcActorSelect)
            r.Add(r_IfcObjectInstanceToActorRoleAttribute, l_IfcActorSelect)
            r.Add(r_IfcProjectLibraryInstanceToDomainAttribute, l_IfcMark)
            r.Add(r_IfcPropertySetDefinitionSelectAttribute, l_IfcPropertyComplexType)
            r.Add(r_IfcPropertySetDefinitionValueAttribute, l_IfcClassificationReference2)
            r.Add(r_ItemsAttribute, l_IfcPresentationLayerAssignment)
            r.Add(r_LayeredItemAttribute, l_IfcPresentationLayerAssignment)
            r.Add(r_LayerMembershipAttribute, l_IfcVirtualGridIntersection)
            r.Add(r_LayerSetToMaterialLayersAttribute, l_IfcVirtualGridIntersection)
            r.Add(r_LibraryInstanceToRevisionStateAttributeAttribute, l_IfcFace)
            r.Add(r_LibraryInstanceToRevisionStateEntityAttribute, l_IfcDirection)
            r.Add(r_LibraryInstanceToRevisionStateValueAttribute, l_IfcGeographicElement)
            r.Add(r_LiningTransitionItemToBasisCurveAttribute, l_IfcMark)
            r.Add(r_LocationAttribute, l_IfcAddress)
            r.Add(r_MeasureWithUnitUnitAttribute, l_IfcClassification)
            r.Add(r_MemberedObjectAttribute, l_IfcAddress)
            r.Add(r_NewToNewLibraryInstanceAttribute, l_IfcRoot)
            r.Add(r_NewToNewLibraryReferenceAttribute, l_IfcRoot)
            r.Add(r_NoTransitionItemToBasisCurveAttribute, l_IfcAnnotationFillArea)
            r.Add(r_ObjectToNewObjectAttribute, l_IfcAnnotationFillArea)
            r.Add(r_ObjectDerivedAttribute, l_IfcMaterialProperties)
            r.Add(r_ObjectDerivedResourceAttribute, l_IfcObjective)
            r.Add(r_ObjectToDocumentTypeAttribute, l_IfcDimensionalExponents)
            r.Add(r_ObjectToResourceAttribute, l_IfcReferences)
            r.Add(r_ObjectToRevisionedObjectAttribute, l_IfcDocumentInformation)
            r.Add(r_OpenShellToOuterAttribute, l_IfcPerson)
            r.Add(r_OrganizationToRespondedCurrentObjectsAttribute, l_IfcOrganization)
            r.Add(r_OrganizationToRespondedPotentialObjectsAttribute, l_IfcActorRole)
            r.Add(r_OrganizationToRespondedPreviousObjectsAttribute, l_IfcOrganization)
            r.Add(r_OrientationOfTwoDirectionsAttribute, l_IfcActorRole)
            r.Add(r_OuterBoundaryAttribute, l_IfcDocumentInformation)
            r.Add(r_OutOfBoundaryItemToDimensionLocationAttribute, l_IfcSurfaceOrFaceSurface)
            r.Add(r_OutOfBoundaryItemToFaceToSegmentAttribute, l_IfcFace)
            r.Add(r_ParameterValueToLeftDirectionBaseLineAttribute, l_IfcDirection)
            r.Add(r_ParentContextAttribute, l_IfcMaterialProperties)

            ' The optional entries are merged after the fixed block so that they land in the same
            ' instance. When the flag is False, the result holds exactly the entries listed above.
            If includeDeletedIfc2X3Attributes Then
                ' The dictionary is passed to the shared helper, which fills this same instance in
                ' place. Any exception raised there propagates out of this method, and the partly
                ' filled table is discarded because it is never returned.
                Ifc2x3Merge.AddDeletedToRelAttributeDictionary(r)
            End If

            ' The caller receives the dictionary instance itself rather than a read-only wrapper,
            ' so later edits by the caller change this table directly.
            Return r

        End Function

    End Class

End Namespace
