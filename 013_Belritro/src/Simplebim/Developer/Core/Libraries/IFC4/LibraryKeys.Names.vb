' Keys, metadata items and identity names that this namespace's callers use, written from the callers.
' Table and column keys follow EntityKeys/AttributeKeys; a name whose text the callers do not
' show holds its own name.

Namespace Simplebim.Developer.Core.Libraries.IFC4

    Partial Public Class ColumnName
        ''' <summary>
        ''' Each value is the schema prefix, a colon, then the declaring entity and the attribute
        ''' joined by a dot, so ContextOfItems names IfcRepresentation rather than a subtype;
        ''' ContextOfItems, ContextType and Representations carry the same strings in Name, so
        ''' either class's constant gives the same key.
        ''' </summary>
        Public Const ContextOfItems As String = "IFC4:IfcRepresentation.ContextOfItems"
        Public Const ContextType As String = "IFC4:IfcRepresentationContext.ContextType"
        Public Const CoordinateSpaceDimension As String = "IFC4:IfcGeometricRepresentationContext.CoordinateSpaceDimension"
        ''' <summary>
        ''' Is3D is the only value in this class without the "IFC4:" prefix and a dot, so it cannot
        ''' be split into entity and attribute the way its neighbours can.
        ''' </summary>
        Public Const Is3D As String = "Is3D"
        ''' <summary>
        ''' The key names IfcRoot, the entity that declares the attribute, not the entity a row
        ''' belongs to, so one key serves rows of any table that has this attribute.
        ''' </summary>
        Public Const Name As String = "IFC4:IfcRoot.Name"
        Public Const Precision As String = "IFC4:IfcGeometricRepresentationContext.Precision"
        Public Const Representations As String = "IFC4:IfcProductRepresentation.Representations"
        Public Const TargetScale As String = "IFC4:IfcGeometricRepresentationSubContext.TargetScale"
        Public Const TargetView As String = "IFC4:IfcGeometricRepresentationSubContext.TargetView"
        Public Const TrueNorth As String = "IFC4:IfcGeometricRepresentationContext.TrueNorth"
        Public Const WorldCoordinateSystem As String = "IFC4:IfcGeometricRepresentationContext.WorldCoordinateSystem"
    End Class

    Partial Public Class ifcSchema
        ''' <summary>
        ''' These lower-case values differ in case from the "IFC4:" and "IFC2X3:" prefixes of the
        ''' table and column keys, so an ordinal comparison, the default for String.Equals, will not
        ''' match "ifc4" against "IFC4".
        ''' </summary>
        Public Const ifc2x3 As String = "ifc2x3"
        Public Const ifc4 As String = "ifc4"
    End Class

    Partial Public Class Name
        ''' <summary>
        ''' Within this Partial class a constant name may be declared in only one part, because a
        ''' second declaration of the same name in another part does not compile; the same names in
        ''' ColumnName or TableName are separate members and cause no clash.
        ''' </summary>
        Public Const ApplicationDeveloper As String = "IFC4:IfcApplication.ApplicationDeveloper"
        Public Const ApplicationFullName As String = "IFC4:IfcApplication.ApplicationFullName"
        Public Const ApplicationIdentifier As String = "IFC4:IfcApplication.ApplicationIdentifier"
        Public Const Axis As String = "IFC4:IfcAxis2Placement3D.Axis"
        ''' <summary>
        ''' This value and IfcGeometricRepresentationSubContexts have no schema prefix or dot, so
        ''' unlike the other keys here they give no entity or attribute part.
        ''' </summary>
        Public Const ContainedInStructureToRelatingObject As String = "ContainedInStructureToRelatingObject"
        Public Const ContextIdentifier As String = "IFC4:IfcRepresentationContext.ContextIdentifier"
        Public Const ContextOfItems As String = "IFC4:IfcRepresentation.ContextOfItems"
        Public Const ContextType As String = "IFC4:IfcRepresentationContext.ContextType"
        Public Const Coordinates As String = "IFC4:IfcCartesianPoint.Coordinates"
        Public Const CreationDate As String = "IFC4:IfcOwnerHistory.CreationDate"
        Public Const DirectionRatios As String = "IFC4:IfcDirection.DirectionRatios"
        Public Const Identification As String = "IFC4:IfcOrganization.Identification"
        Public Const IfcGeometricRepresentationSubContexts As String = "IfcGeometricRepresentationSubContexts"
        Public Const Items As String = "IFC4:IfcRepresentation.Items"
        ''' <summary>
        ''' Location is keyed on IfcPlacement, the supertype that declares it, while TableName uses
        ''' the concrete IfcAxis2Placement3D, so the entity part of a column key need not equal the
        ''' table key of the rows it is read from.
        ''' </summary>
        Public Const Location As String = "IFC4:IfcPlacement.Location"
        Public Const ObjectPlacement As String = "IFC4:IfcProduct.ObjectPlacement"
        Public Const OwningApplication As String = "IFC4:IfcOwnerHistory.OwningApplication"
        Public Const OwningUser As String = "IFC4:IfcOwnerHistory.OwningUser"
        Public Const ParentContext As String = "IFC4:IfcGeometricRepresentationSubContext.ParentContext"
        Public Const PlacementRelTo As String = "IFC4:IfcLocalPlacement.PlacementRelTo"
        Public Const RefDirection As String = "IFC4:IfcAxis2Placement3D.RefDirection"
        Public Const RelativePlacement As String = "IFC4:IfcLocalPlacement.RelativePlacement"
        Public Const Representation As String = "IFC4:IfcProduct.Representation"
        Public Const RepresentationContexts As String = "IFC4:IfcContext.RepresentationContexts"
        Public Const RepresentationIdentifier As String = "IFC4:IfcRepresentation.RepresentationIdentifier"
        Public Const Representations As String = "IFC4:IfcProductRepresentation.Representations"
        Public Const State As String = "IFC4:IfcOwnerHistory.State"
        Public Const TheOrganization As String = "IFC4:IfcPersonAndOrganization.TheOrganization"
        Public Const ThePerson As String = "IFC4:IfcPersonAndOrganization.ThePerson"
        Public Const Version As String = "IFC4:IfcApplication.Version"
    End Class

    Partial Public Class TableName
        ''' <summary>
        ''' Several constants share one value: GeometricRepresentationContext and
        ''' IfcGeometricRepresentationContext; GeometricRepresentationSubContext,
        ''' IfcGeometricRepresentationSubContext and RepresentationSubContext;
        ''' IfcProductDefinitionShape and ProductDefinitionShape. Changing one alias without the
        ''' others would split keys that now compare equal.
        ''' </summary>
        Public Const Axis2Placement3D As String = "IFC4:IfcAxis2Placement3D"
        Public Const BuildingStorey As String = "IFC4:IfcBuildingStorey"
        Public Const CartesianPoint As String = "IFC4:IfcCartesianPoint"
        Public Const Direction As String = "IFC4:IfcDirection"
        Public Const GeometricRepresentationContext As String = "IFC4:IfcGeometricRepresentationContext"
        Public Const GeometricRepresentationSubContext As String = "IFC4:IfcGeometricRepresentationSubContext"
        Public Const IfcApplication As String = "IFC4:IfcApplication"
        Public Const IfcGeometricRepresentationContext As String = "IFC4:IfcGeometricRepresentationContext"
        Public Const IfcGeometricRepresentationSubContext As String = "IFC4:IfcGeometricRepresentationSubContext"
        Public Const IfcLocalPlacement As String = "IFC4:IfcLocalPlacement"
        Public Const IfcOrganization As String = "IFC4:IfcOrganization"
        Public Const IfcOwnerHistory As String = "IFC4:IfcOwnerHistory"
        Public Const IfcPerson As String = "IFC4:IfcPerson"
        Public Const IfcPersonAndOrganization As String = "IFC4:IfcPersonAndOrganization"
        Public Const IfcProductDefinitionShape As String = "IFC4:IfcProductDefinitionShape"
        Public Const ProductDefinitionShape As String = "IFC4:IfcProductDefinitionShape"
        Public Const RepresentationSubContext As String = "IFC4:IfcGeometricRepresentationSubContext"
        Public Const ShapeRepresentation As String = "IFC4:IfcShapeRepresentation"
    End Class

    Partial Public Class Tables
        ''' <summary>
        ''' These values carry the IFC2X3 prefix, not IFC4, so they differ from every TableName key
        ''' even where the entity part is the same.
        ''' </summary>
        Public Const IfcFailureConnectionCondition As String = "IFC2X3:IfcFailureConnectionCondition"
        Public Const IfcFanType As String = "IFC2X3:IfcFanType"
        Public Const IfcFastener As String = "IFC2X3:IfcFastener"
        Public Const IfcFastenerType As String = "IFC2X3:IfcFastenerType"
        Public Const IfcFillAreaStyle As String = "IFC2X3:IfcFillAreaStyle"
        Public Const IfcFillAreaStyleHatching As String = "IFC2X3:IfcFillAreaStyleHatching"
        Public Const IfcFillAreaStyleTiles As String = "IFC2X3:IfcFillAreaStyleTiles"
        Public Const IfcFillAreaStyleTileSymbolWithStyle As String = "IFC2X3:IfcFillAreaStyleTileSymbolWithStyle"
        Public Const IfcFilterType As String = "IFC2X3:IfcFilterType"
        Public Const IfcFireSuppressionTerminalType As String = "IFC2X3:IfcFireSuppressionTerminalType"
        Public Const IfcFlowController As String = "IFC2X3:IfcFlowController"
    End Class

End Namespace
