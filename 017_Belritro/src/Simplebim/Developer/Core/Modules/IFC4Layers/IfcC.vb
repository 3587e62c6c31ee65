' Missing from the first commit: the IFC4 table and column keys IFCHelpers reads from IfcC. A table
' key is "IFC4:<Entity>", a column key "IFC4:<DeclaringEntity>.<Attribute>", as part 013's EntityKeys
' and AttributeKeys write them (an attribute stands under the entity that declares it, e.g. Location
' under IfcPlacement, Name under IfcRoot; IfcOrganisation is IFC4's IfcOrganization).
Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ''' <summary>
    ''' Gathers fixed string keys for IFC4 tables and columns in one place, so code that reads a
    ''' model spells each key only once. A constant with no dot in its value names a table, and one
    ''' with a dot names a column. The entity in a column value may differ from the entity in the
    ''' constant's name before the underscore. The private constructor and NotInheritable leave the
    ''' class as a holder of constants only, never instantiated or extended.
    ''' </summary>
    Friend NotInheritable Class IfcC

        ''' <summary>
        ''' Being private, it stops code outside the class from creating an instance, and every
        ''' member is a Const reached through the class name.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The constant's name carries a BU_ prefix and the word ProductRepresentation, yet its
        ''' value is the plain Representation column of IfcProduct, so a search by value finds it
        ''' where a search by name does not.
        ''' </summary>
        Public Const BU_IfcProduct_ProductRepresentation As String = "IFC4:IfcProduct.Representation"
        Public Const IfcApplication As String = "IFC4:IfcApplication"
        Public Const IfcApplication_ApplicationDeveloper As String = "IFC4:IfcApplication.ApplicationDeveloper"
        Public Const IfcApplication_ApplicationFullName As String = "IFC4:IfcApplication.ApplicationFullName"
        Public Const IfcApplication_ApplicationIdentifier As String = "IFC4:IfcApplication.ApplicationIdentifier"
        Public Const IfcApplication_Version As String = "IFC4:IfcApplication.Version"
        Public Const IfcAxis2Placement3D As String = "IFC4:IfcAxis2Placement3D"
        Public Const IfcAxis2Placement3D_Axis As String = "IFC4:IfcAxis2Placement3D.Axis"
        Public Const IfcAxis2Placement3D_Location As String = "IFC4:IfcPlacement.Location"
        Public Const IfcAxis2Placement3D_RefDirection As String = "IFC4:IfcAxis2Placement3D.RefDirection"
        Public Const IfcBuildingStorey As String = "IFC4:IfcBuildingStorey"
        Public Const IfcCartesianPoint As String = "IFC4:IfcCartesianPoint"
        Public Const IfcCartesianPoint_Coordinates As String = "IFC4:IfcCartesianPoint.Coordinates"
        Public Const IfcClosedShell As String = "IFC4:IfcClosedShell"
        ''' <summary>
        ''' No IfcClosedShell column key exists here, so the faces of an IfcClosedShell table are
        ''' keyed only under IfcConnectedFaceSet.
        ''' </summary>
        Public Const IfcConnectedFaceSet_CfsFaces As String = "IFC4:IfcConnectedFaceSet.CfsFaces"
        Public Const IfcDirection As String = "IFC4:IfcDirection"
        Public Const IfcDirection_DirectionRatios As String = "IFC4:IfcDirection.DirectionRatios"
        Public Const IfcFace As String = "IFC4:IfcFace"
        Public Const IfcFaceBound As String = "IFC4:IfcFaceBound"
        Public Const IfcFaceBound_Bound As String = "IFC4:IfcFaceBound.Bound"
        Public Const IfcFaceBound_Orientation As String = "IFC4:IfcFaceBound.Orientation"
        Public Const IfcFaceOuterBound As String = "IFC4:IfcFaceOuterBound"
        Public Const IfcFace_Bounds As String = "IFC4:IfcFace.Bounds"
        Public Const IfcFacetedBrep As String = "IFC4:IfcFacetedBrep"
        Public Const IfcLocalPlacement As String = "IFC4:IfcLocalPlacement"
        Public Const IfcLocalPlacement_PlacementRelTo As String = "IFC4:IfcLocalPlacement.PlacementRelTo"
        Public Const IfcLocalPlacement_RelativePlacement As String = "IFC4:IfcLocalPlacement.RelativePlacement"
        ''' <summary>
        ''' No IfcFacetedBrep column key exists here, and the Outer column is keyed only under
        ''' IfcManifoldSolidBrep.
        ''' </summary>
        Public Const IfcManifoldSolidBrep_Outer As String = "IFC4:IfcManifoldSolidBrep.Outer"
        Public Const IfcOrganisation As String = "IFC4:IfcOrganization"
        Public Const IfcOrganisation_Name As String = "IFC4:IfcOrganization.Name"
        Public Const IfcOwnerHistory As String = "IFC4:IfcOwnerHistory"
        Public Const IfcOwnerHistory_ChangeAction As String = "IFC4:IfcOwnerHistory.ChangeAction"
        Public Const IfcOwnerHistory_CreationDate As String = "IFC4:IfcOwnerHistory.CreationDate"
        Public Const IfcOwnerHistory_OwningApplication As String = "IFC4:IfcOwnerHistory.OwningApplication"
        Public Const IfcOwnerHistory_OwningUser As String = "IFC4:IfcOwnerHistory.OwningUser"
        Public Const IfcPerson As String = "IFC4:IfcPerson"
        Public Const IfcPersonAndOrganization As String = "IFC4:IfcPersonAndOrganization"
        Public Const IfcPersonAndOrganization_TheOrganization As String = "IFC4:IfcPersonAndOrganization.TheOrganization"
        Public Const IfcPersonAndOrganization_ThePerson As String = "IFC4:IfcPersonAndOrganization.ThePerson"
        Public Const IfcPolyLoop As String = "IFC4:IfcPolyLoop"
        Public Const IfcPolyLoop_Polygon As String = "IFC4:IfcPolyLoop.Polygon"
        Public Const IfcProductDefinitionShape As String = "IFC4:IfcProductDefinitionShape"
        ''' <summary>
        ''' The constant is named after IfcProductDefinitionShape, but its value puts
        ''' Representations under IfcProductRepresentation. Changing the value changes which column
        ''' is matched, while the name can change freely.
        ''' </summary>
        Public Const IfcProductDefinitionShape_Representations As String = "IFC4:IfcProductRepresentation.Representations"
        ''' <summary>
        ''' The name says IfcProduct but the value says IfcElement, so this key only matches a
        ''' column under IfcElement.
        ''' </summary>
        Public Const IfcProduct_ContainedInStructure As String = "IFC4:IfcElement.ContainedInStructure"
        Public Const IfcProduct_ObjectPlacement As String = "IFC4:IfcProduct.ObjectPlacement"
        ''' <summary>
        ''' These four IfcRepresentation column keys have no IfcShapeRepresentation counterparts, so
        ''' the shape representation columns are reached only through them.
        ''' </summary>
        Public Const IfcRepresentation_ContextOfItems As String = "IFC4:IfcRepresentation.ContextOfItems"
        Public Const IfcRepresentation_Items As String = "IFC4:IfcRepresentation.Items"
        Public Const IfcRepresentation_RepresentationIdentifier As String = "IFC4:IfcRepresentation.RepresentationIdentifier"
        Public Const IfcRepresentation_RepresentationType As String = "IFC4:IfcRepresentation.RepresentationType"
        Public Const IfcShapeRepresentation As String = "IFC4:IfcShapeRepresentation"
        Public Const IfcShellBasedSurfaceModel As String = "IFC4:IfcShellBasedSurfaceModel"
        Public Const IfcShellBasedSurfaceModel_SbsmBoundary As String = "IFC4:IfcShellBasedSurfaceModel.SbsmBoundary"
        Public Const Storey_Name As String = "IFC4:IfcRoot.Name"

    End Class

End Namespace
