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

        ' The shared geometry buffers under the names ActorHelper.BoxAndFaces.vb calls them by.
        Private Shared Sub ResizeVertexBuffer(size As Integer)
            SharedGeometryArrays.SetInstanceVerticesSize(size)
        End Sub

        Private Shared Sub ResizeIndexBuffer(size As Integer)
            SharedGeometryArrays.SetInstanceIndicesIntegerSize(size)
        End Sub

        Private Shared Sub ResizeFaceBuffer(size As Integer)
            SharedGeometryArrays.SetInstanceFacesIntegerSize(size)
        End Sub

        Private Shared Sub ResizeFaceIndexBuffer(size As Integer)
            SharedGeometryArrays.SetInstanceIndicesIntegerHelperSize(size)
        End Sub

        Private Shared Function GetVertexBuffer() As Double()
            Return SharedGeometryArrays.InstanceVertices()
        End Function

        Private Shared Function GetIndexBuffer() As Integer()
            Return SharedGeometryArrays.InstanceIndicesInteger()
        End Function

        Private Shared Function GetFaceBuffer() As Integer()
            Return SharedGeometryArrays.InstanceFacesInteger()
        End Function

        Private Shared Function GetFaceIndexBuffer() As Long()
            Return SharedGeometryArrays.InstanceIndicesIntegerHelper()
        End Function

        ''' <summary>
        ''' The kernel instance of a boolean operation of the two objects, 0 when none was made
        ''' (through TryCreateBooleanOperation).
        ''' </summary>
        Private Shared Function BooleanOperation(model As Long, firstObject As Long, secondObject As Long, operationType As BooleanOperationType) As Long
            Dim instance As Long = 0
            TryCreateBooleanOperation(model, firstObject, secondObject, operationType, instance)
            Return instance
        End Function

        ' A face passed as Object (ActorHelper.FaceBuilders.OtherVersion.vb's face builders).
        Private Shared Function GetOuterBoundary(face As Object) As Double()
            Return CType(face, Face).OuterBoundaries
        End Function

        Private Shared Function GetHasNormals(face As Object) As Boolean
            Return CType(face, Face).HasNormals
        End Function
    End Class
End Namespace
