' Written for part 010 from the calls of ActorHelper's pieces: small measures the pieces call under
' names the repository does not declare.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' The actor's own bounding box (without its transformation).
        ''' </summary>
        Private Shared Function GetActorAABB(actor As ActorBase) As AxisAlignedBoundingBox
            Return actor.AABB
        End Function

        Private Shared Function VectorLength(v As Vector3) As Double
            Return v.Length()
        End Function

        Private Shared Function DotProduct(a As Vector3, b As Vector3) As Double
            Return a.Dot(b)
        End Function

        ''' <summary>
        ''' True when a and b differ by no more than tolerance.
        ''' </summary>
        Private Shared Function AreEqual(a As Double, b As Double, tolerance As Double) As Boolean
            Return System.Math.Abs(a - b) <= tolerance
        End Function

        Private Shared Function DoublesEquivalent(a As Double, b As Double, tolerance As Double) As Boolean
            Return AreEqual(a, b, tolerance)
        End Function

        Private Shared Function ComputeFaceAABB(face As Face) As AxisAlignedBoundingBox
            Return face.AABB
        End Function
    End Class
End Namespace
