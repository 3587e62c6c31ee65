Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double

' Members of ActorHelper.ZDirectionSurfaces.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function IsLocalZPositiveAngle(ByVal localdirection As Axis, ByVal angle As Double, ByVal normal As VertexNormal3D) As Boolean
        Dim deltaCos As Double = System.Math.Cos(angle)
        Return IsLocalZPositive(localdirection, deltaCos, normal)
    End Function

End Class
End Namespace
