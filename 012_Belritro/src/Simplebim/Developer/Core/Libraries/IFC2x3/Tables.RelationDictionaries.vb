' Provides two lookup tables keyed by the same 36 IFC2x3 relationship entity names, one for the
' related side and one for the relating side of each relationship. Both tables list their keys in
' the same order, so a caller can take a relationship type name and pair its two sides through one
' key. A value is either a type-prefixed name such as "IfcRelAggregates_RelatedObjects" or a bare
' attribute name such as "RelatingPort". The methods share no state, and they can be called in any
' order.
Namespace Simplebim.Developer.Core.Libraries.IFC2x3
Partial Public Class Tables

    ''' <summary>
    ''' Returns the related-side name for each relationship type. Keys use the default comparer, so
    ''' lookups are ordinal and case-sensitive. For example, "ifcrelaggregates" finds nothing. Using
    ''' the indexer with an unknown name throws KeyNotFoundException, so use TryGetValue when the
    ''' name may not be listed.
    ''' </summary>
    Public Shared Function GetRelRelatedDictionary() As Dictionary(Of String, String)
        ' Each call builds a fresh dictionary, so a caller may add or remove entries without
        ' changing later results, at the cost of an allocation per call. Several subtypes share
        ' one value: "IfcRelAssignsToGroup" and "IfcRelAssignsToProduct" both give
        ' "IfcRelAssignsToControl_RelatedObjects", and all eight associates names give
        ' "IfcRelAssociates_RelatedObjects". The initializer calls Add for each pair, so a
        ' repeated key would throw ArgumentException on every call.
        Return New Dictionary(Of String, String) From {
            {"IfcRelAggregates", "IfcRelAggregates_RelatedObjects"},
            {"IfcRelAssigns", "IfcRelAssigns_RelatedObjects"},
            {"IfcRelAssignsToActor", "IfcRelAssignsToControl_RelatedObjects"},
            {"IfcRelAssignsToControl", "IfcRelAssignsToControl_RelatedObjects"},
            {"IfcRelAssignsToGroup", "IfcRelAssignsToControl_RelatedObjects"},
            {"IfcRelAssignsToProcess", "IfcRelAssignsToControl_RelatedObjects"},
            {"IfcRelAssignsToProduct", "IfcRelAssignsToControl_RelatedObjects"},
            {"IfcRelAssignsToResource", "IfcRelAssignsToControl_RelatedObjects"},
            {"IfcRelAssociates", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesAppliedValue", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesApproval", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesClassification", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesConstraint", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesDocument", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesLibrary", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesMaterial", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelAssociatesProfileDef", "IfcRelAssociates_RelatedObjects"},
            {"IfcRelConnectsElements", "RelatingElement"},
            {"IfcRelConnectsPathElements", "RelatingElement"},
            {"IfcRelConnectsPorts", "RelatingPort"},
            {"IfcRelConnectsStructuralElement", "RelatingElement"},
            {"IfcRelConnectsStructuralMember", "RelatingStructuralMember"},
            {"IfcRelContainedInSpatialStructure", "IfcRelContainedInSpatialStructure_RelatedElements"},
            {"IfcRelDeclares", "IfcRelDeclares_RelatedDefinitions"},
            {"IfcRelDefinesByProperties", "IfcRelDefinesByProperties_RelatedObjects"},
            {"IfcRelDefinesByTemplate", "IfcRelDefinesByTemplate_RelatedPropertySets"},
            {"IfcRelDefinesByType", "IfcRelDefinesByType_RelatedObjects"},
            {"IfcRelFillsElement", "RelatedBuildingElement"},
            {"IfcRelFlowControlElements", "RelatedControlElements"},
            {"IfcRelInterferesElements", "RelatedElement"},
            {"IfcRelNests", "IfcRelNests_RelatedObjects"},
            {"IfcRelProjectsElement", "RelatedFeatureElement"},
            {"IfcRelReferencedInSpatialStructure", "IfcRelReferencedInSpatialStructure_RelatedElements"},
            {"IfcRelSequence", "RelatedProcess"},
            {"IfcRelVoidsElement", "RelatedOpeningElement"},
            {"IfcRelSpaceBoundary", "RelatedBuildingElement"}
        }
    End Function

    ''' <summary>
    ''' Returns the relating-side name for each relationship type. Its keys match those of
    ''' GetRelRelatedDictionary one for one, so a name found in one table is found in the other. For
    ''' example, "IfcRelConnectsPorts" gives "RelatedPort" here and "RelatingPort" from the
    ''' related-side table.
    ''' </summary>
    Public Shared Function GetRelRelatingDictionary() As Dictionary(Of String, String)
        ' Like the related-side table, this one is rebuilt on each call, and its initializer
        ' throws ArgumentException if a key appears twice. Grouped subtypes repeat one value here
        ' too: every "IfcRelAssociates..." key gives "IfcRelAssociates_RelatingObject". When
        ' adding a relationship type, add it to both tables so that the two key sets stay equal.
        Return New Dictionary(Of String, String) From {
            {"IfcRelAggregates", "IfcRelAggregates_RelatingObject"},
            {"IfcRelAssigns", "IfcRelAssigns_RelatingObject"},
            {"IfcRelAssignsToActor", "IfcRelAssignsToControl_RelatingObject"},
            {"IfcRelAssignsToControl", "IfcRelAssignsToControl_RelatingObject"},
            {"IfcRelAssignsToGroup", "IfcRelAssignsToControl_RelatingObject"},
            {"IfcRelAssignsToProcess", "IfcRelAssignsToControl_RelatingObject"},
            {"IfcRelAssignsToProduct", "IfcRelAssignsToControl_RelatingObject"},
            {"IfcRelAssignsToResource", "IfcRelAssignsToControl_RelatingObject"},
            {"IfcRelAssociates", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesAppliedValue", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesApproval", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesClassification", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesConstraint", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesDocument", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesLibrary", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesMaterial", "IfcRelAssociates_RelatingObject"},
            {"IfcRelAssociatesProfileDef", "IfcRelAssociates_RelatingObject"},
            {"IfcRelConnectsElements", "RelatedElement"},
            {"IfcRelConnectsPathElements", "RelatedElement"},
            {"IfcRelConnectsPorts", "RelatedPort"},
            {"IfcRelConnectsStructuralElement", "RelatedStructuralMember"},
            {"IfcRelConnectsStructuralMember", "RelatedStructuralMember"},
            {"IfcRelContainedInSpatialStructure", "IfcRelContainedInSpatialStructure_RelatingStructure"},
            {"IfcRelDeclares", "IfcRelDeclares_RelatingContext"},
            {"IfcRelDefinesByProperties", "IfcRelDefinesByProperties_RelatingPropertyDefinition"},
            {"IfcRelDefinesByTemplate", "IfcRelDefinesByTemplate_RelatingTemplate"},
            {"IfcRelDefinesByType", "IfcRelDefinesByType_RelatingType"},
            {"IfcRelFillsElement", "RelatingOpeningElement"},
            {"IfcRelFlowControlElements", "RelatingFlowElement"},
            {"IfcRelInterferesElements", "RelatingElement"},
            {"IfcRelNests", "IfcRelNests_RelatingObject"},
            {"IfcRelProjectsElement", "RelatingElement"},
            {"IfcRelReferencedInSpatialStructure", "IfcRelReferencedInSpatialStructure_RelatingStructure"},
            {"IfcRelSequence", "RelatingProcess"},
            {"IfcRelVoidsElement", "RelatingBuildingElement"},
            {"IfcRelSpaceBoundary", "RelatingSpace"}
        }
    End Function

End Class
End Namespace
