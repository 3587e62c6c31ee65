' Written for part 011: the key holders ContainmentHelper and FillingHelper read and the first commit
' lacks. Values are the keys the writers use: part 017's flat layer (IFCFlatLayer.Containment
' performMoveItemsWithKnownContainer) stores the merged contained-by list under DC identity
' "CoordinateIndex" and the contents under "ReferencedBy", then calls UpdateContainedByInformation;
' its BuildingStoreyNameTemplate writes "Building storey name"; tables carry the IFC4 entity identity
' keys of part 013 (Ifc4Keys, 017 IfcC); part 013's IfcLib tags the opening/filling columns of the
' voids and fills relation tables with "DC_OPENING_ELEMENT_XTR_ROWS". A key no file writes holds its
' own name.
Namespace Belritro.Simplebim.Developer.Core.Libraries.DC

Friend NotInheritable Class ContainmentIdentityKeys
    Public Const ContainedBy As String = "CoordinateIndex"
    Public Const Contains As String = "ReferencedBy"
    Public Const ContainedByType As String = Identities.KEY_CONTAINEDBYTYPE
    Public Const ContainedByName As String = Identities.KEY_CONTAINEDBYNAME
    Public Const BuildingStoreyName As String = "Building storey name"
    Public Const Site As String = "IFC4:IfcSite"
    Public Const Building As String = "IFC4:IfcBuilding"
    Public Const BuildingStorey As String = "IFC4:IfcBuildingStorey"
    Public Const Facility As String = "Facility"
    Public Const FacilityProperty1 As String = "FacilityProperty1"
    Public Const FacilityProperty2 As String = "FacilityProperty2"
    Public Const Name As String = "IFC4:IfcRoot.Name"
    Public Const TypeName As String = "IFC4:IfcObject.ObjectType"

    Private Sub New()
    End Sub
End Class

Friend NotInheritable Class TableKeys
    Public Const Site As String = ContainmentIdentityKeys.Site
    Public Const Building As String = ContainmentIdentityKeys.Building
    Public Const BuildingStorey As String = ContainmentIdentityKeys.BuildingStorey
    Public Const FacilityType As String = "IFC4:IfcFacilityType"

    Private Sub New()
    End Sub
End Class

''' <summary>The container class written to the contained-by type column when no single container names it.</summary>
Friend NotInheritable Class ContainerClass
    Public Const NotContained As String = "Not contained"
    Public Const MultipleContainers As String = "Multiple containers"

    Private Sub New()
    End Sub
End Class

Friend NotInheritable Class ClassificationKeys
    Public Const IfcSpatialStructureElement As String = "IFC4:IfcSpatialStructureElement"

    Private Sub New()
    End Sub
End Class

Friend NotInheritable Class GlobalBuffer
    ''' <summary>The host's column of openings (and the identity its openings are referenced by).</summary>
    Public Const ConcreteCoreLayerTableKey As String = Identities.KEY_OPENINGS
    Public Const ConcreteCoreLayerFillingColumnKey As String = "DC_OPENING_ELEMENT_XTR_ROWS"
    Public Const ConcreteOpeningTableKey As String = "IFC4_REL_VOIDS_ELEMENT"
    Public Const ConcreteExtentTableKey As String = "IFC4_REL_FILLS_ELEMENT"

    Private Sub New()
    End Sub
End Class

End Namespace
