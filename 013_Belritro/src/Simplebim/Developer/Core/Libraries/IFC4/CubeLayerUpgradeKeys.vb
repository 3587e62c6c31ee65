Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Simplebim.Developer.Core.Libraries.IFC4

    ' Keys the two upgrade layers read unqualified (CubeLayerUpgradeIfc2x3ToIfc4.vb), written from
    ' their uses: the upgrade runs on IFC2x3 models, so the door and shape-aspect tables are looked up
    ' under their IFC2x3 entity keys; a shape-aspect table keeps its actors under either schema's key.

    Partial Public Class CubeLayerUpgradeIfc2x3ModelToIfc4
        Private Const IfcShapeAspect As String = IFC2x3.EntityKeys.IfcShapeAspect
        Private Const EntityIdentityKey As String = EntityKeys.IfcShapeAspect
    End Class

    Partial Public Class CubeLayerUpgradeIfc2x3ToIfc4
        Private Const IfcDoor As String = IFC2x3.EntityKeys.IfcDoor
    End Class

    Partial Public Class EntityIdentities

        ''' <summary>
        ''' The identity of an IFC4 entity by its name (the table builder, the upgrade layer, 017's
        ''' flat layer): the cube's identity under the entity's IFC4 key, added with the
        ''' buildingSMART source, as the flat IFC4 identities are, when the cube does not hold it yet.
        ''' </summary>
        Public Shared Function GetIdentity(entityName As String, cube As Cube) As SemanticIdentity
            Dim key As String = Identities.GetEntityIdentityKey(entityName)
            Dim identity As IdentityBase = Nothing
            If cube.Identities.TryGetValue(key, identity) Then Return TryCast(identity, SemanticIdentity)
            Return cube.Identities.Add(key, entityName, entityName, DC.Identities.GetBsiIdentificationSource(cube))
        End Function

    End Class

End Namespace
