' Missing from the first commit: the names IFCFlatLayer.QuantityValues.vb reads from Key. Table holds bare IFC4
' entity names (the callers hand them to Identities.GetAttributeIdentityKey and
' Classifications.GetInheritanceHierarchyKey), Attribute bare attribute names, Identity entity
' identity keys ("IFC4:<Entity>"), Column column keys ("IFC4:<DeclaringEntity>.<Attribute>", as part
' 013's AttributeKeys write them; Id and ParentReferences are no IFC attributes and hold their own
' name), Value plain wording made from its name.
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Sorts the keys into nested classes by the form they take, so one IFC4 entity can appear both
    ''' bare and prefixed. Table and Attribute hold unprefixed names, Identity and most Column keys
    ''' carry the IFC4: prefix, and Value holds plain phrases with spaces.
    ''' </summary>
    Friend NotInheritable Class Key

        Private Sub New()
        End Sub

        Friend NotInheritable Class Table
            Public Const IfcBuildingElement As String = "IfcBuildingElement"
            Public Const IfcElement As String = "IfcElement"
            Public Const IfcElementType As String = "IfcElementType"
            Public Const IfcObject As String = "IfcObject"
            Public Const IfcQuantityArea As String = "IfcQuantityArea"
            Public Const IfcQuantityCount As String = "IfcQuantityCount"
            Public Const IfcQuantityLength As String = "IfcQuantityLength"
            Public Const IfcQuantityTime As String = "IfcQuantityTime"
            Public Const IfcQuantityVolume As String = "IfcQuantityVolume"
            Public Const IfcQuantityWeight As String = "IfcQuantityWeight"
            Public Const IfcRoot As String = "IfcRoot"
            Public Const IfcSpatialElement As String = "IfcSpatialElement"
        End Class

        Friend NotInheritable Class Attribute
            Public Const Description As String = "Description"
            Public Const ElementType As String = "ElementType"
            Public Const GlobalId As String = "GlobalId"
            Public Const IsExternal As String = "IsExternal"
            Public Const IsLoadBearing As String = "IsLoadBearing"
            Public Const Name As String = "Name"
            Public Const ObjectType As String = "ObjectType"
            Public Const PredefinedType As String = "PredefinedType"
            Public Const Tag As String = "Tag"
        End Class

        Friend NotInheritable Class Identity
            ''' <summary>
            ''' Each Identity value is IFC4: followed by the matching Table constant, as
            ''' IFC4:IfcBuildingElement is to IfcBuildingElement. The two must be changed together
            ''' to keep naming the same entity.
            ''' </summary>
            Public Const BuildingElement As String = "IFC4:IfcBuildingElement"
            Public Const SpatialElement As String = "IFC4:IfcSpatialElement"
        End Class

        Friend NotInheritable Class Column
            ''' <summary>
            ''' The six value keys follow one pattern,
            ''' IFC4:IfcQuantity&lt;Kind&gt;.&lt;Kind&gt;Value, matching the six IfcQuantity names
            ''' in Table for Area, Count, Length, Time, Volume and Weight.
            ''' </summary>
            Public Const AreaValue As String = "IFC4:IfcQuantityArea.AreaValue"
            Public Const CountValue As String = "IFC4:IfcQuantityCount.CountValue"
            Public Const Id As String = "Id"
            Public Const LengthValue As String = "IFC4:IfcQuantityLength.LengthValue"
            ''' <summary>
            ''' Unlike Attribute.Name, which is bare, this column key places Name under
            ''' IfcPhysicalQuantity, so the two Name constants are not interchangeable.
            ''' </summary>
            Public Const Name As String = "IFC4:IfcPhysicalQuantity.Name"
            Public Const ParentReferences As String = "ParentReferences"
            Public Const Quantities As String = "IFC4:IfcElementQuantity.Quantities"
            Public Const RelatedObjects As String = "IFC4:IfcRelAggregates.RelatedObjects"
            Public Const TimeValue As String = "IFC4:IfcQuantityTime.TimeValue"
            Public Const VolumeValue As String = "IFC4:IfcQuantityVolume.VolumeValue"
            Public Const WeightValue As String = "IFC4:IfcQuantityWeight.WeightValue"
        End Class

        ''' <summary>
        ''' These strings contain spaces and no prefix, so they cannot collide with any table,
        ''' identity or column key above.
        ''' </summary>
        Friend NotInheritable Class Value
            Public Const ReplacementSource As String = "Replacement source"
            Public Const SourceToReplace As String = "Source to replace"
            Public Const UnnamedQuantity As String = "Unnamed quantity"
        End Class

    End Class

End Namespace
