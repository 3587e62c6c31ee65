Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
    Partial Public NotInheritable Class ActorHelper

        ''' <summary>
        ''' Inverts only the 3x3 rotation/scale part (elements 0-2, 4-6, 8-10) and the translation
        ''' in elements 12-14. The result always has 0 in elements 3, 7 and 11 and 1 in element 15,
        ''' so any projective terms in the input are dropped.
        ''' </summary>
        Public Shared Function Inverse(ByVal matrix As Matrix4) As Matrix4
            Dim m0m5 As Double
            Dim m1m6 As Double
            Dim m2m4 As Double
            Dim m5m8 As Double
            Dim m4m10 As Double
            Dim m6m9 As Double
            Dim det As Double

            Dim v As New Matrix4, cM As New Matrix4
            Dim cV As New Vector3, cV1 As New Vector3

            m0m5 = matrix.Elements(0) * matrix.Elements(5)
            m1m6 = matrix.Elements(1) * matrix.Elements(6)
            m2m4 = matrix.Elements(2) * matrix.Elements(4)
            m5m8 = matrix.Elements(5) * matrix.Elements(8)
            m4m10 = matrix.Elements(4) * matrix.Elements(10)
            m6m9 = matrix.Elements(6) * matrix.Elements(9)

            ' Determinant of the 3x3 part by cofactor expansion. For a uniform scale of 2 on the
            ' diagonal, det = 8 and element 0 becomes (2*2 - 0)/8 = 0.5.
            det = m0m5 * matrix.Elements(10) + m1m6 * matrix.Elements(8) + m2m4 * matrix.Elements(9) - matrix.Elements(2) * m5m8 - matrix.Elements(1) * m4m10 - matrix.Elements(0) * m6m9

            If det <> 0 Then
                v.Elements(0) = (matrix.Elements(5) * matrix.Elements(10) - m6m9) / det
                v.Elements(1) = (matrix.Elements(2) * matrix.Elements(9) - matrix.Elements(1) * matrix.Elements(10)) / det
                v.Elements(2) = (m1m6 - matrix.Elements(2) * matrix.Elements(5)) / det
                v.Elements(3) = 0
                v.Elements(4) = (matrix.Elements(6) * matrix.Elements(8) - m4m10) / det
                v.Elements(5) = (matrix.Elements(0) * matrix.Elements(10) - matrix.Elements(2) * matrix.Elements(8)) / det
                v.Elements(6) = (m2m4 - matrix.Elements(0) * matrix.Elements(6)) / det
                v.Elements(7) = 0
                v.Elements(8) = (matrix.Elements(4) * matrix.Elements(9) - m5m8) / det
                v.Elements(9) = (matrix.Elements(1) * matrix.Elements(8) - matrix.Elements(0) * matrix.Elements(9)) / det
                v.Elements(10) = (m0m5 - matrix.Elements(1) * matrix.Elements(4)) / det
                v.Elements(11) = 0
                v.Elements(12) = 0
                v.Elements(13) = 0
                v.Elements(14) = 0
                v.Elements(15) = 1
            End If

            ' The inverse translation is the negated translation run through the inverted 3x3.
            ' With an identity rotation and translation (2,3,4), the result is (-2,-3,-4).
            cV.X = -matrix.Elements(12)
            cV.Y = -matrix.Elements(13)
            cV.Z = -matrix.Elements(14)

            ' Elements 12-14 of v are set to zero above, so these additions contribute nothing
            ' when det is nonzero.
            cV1.X = cV.X * v.Elements(0) + cV.Y * v.Elements(4) + cV.Z * v.Elements(8) + v.Elements(12)
            cV1.Y = cV.X * v.Elements(1) + cV.Y * v.Elements(5) + cV.Z * v.Elements(9) + v.Elements(13)
            cV1.Z = cV.X * v.Elements(2) + cV.Y * v.Elements(6) + cV.Z * v.Elements(10) + v.Elements(14)

            cM.Elements(0) = v.Elements(0)
            cM.Elements(1) = v.Elements(1)
            cM.Elements(2) = v.Elements(2)
            cM.Elements(3) = 0
            cM.Elements(4) = v.Elements(4)
            cM.Elements(5) = v.Elements(5)
            cM.Elements(6) = v.Elements(6)
            cM.Elements(7) = 0
            cM.Elements(8) = v.Elements(8)
            cM.Elements(9) = v.Elements(9)
            cM.Elements(10) = v.Elements(10)
            cM.Elements(11) = 0
            cM.Elements(12) = cV1.X
            cM.Elements(13) = cV1.Y
            cM.Elements(14) = cV1.Z
            cM.Elements(15) = 1
            Return cM
        End Function

        ''' <summary>
        ''' Returns True only if at least one key resolves to an actor. Otherwise the ByRef actors
        ''' argument is left as the caller passed it. Keys with no matching actor are skipped.
        ''' </summary>
        Public Shared Function TryGetActors(ByVal row As Row, ByVal model As DataModel.Model, ByRef actors As List(Of Actor3D)) As Boolean
            Dim actorsList As New List(Of Actor3D)
            Dim keys As IEnumerable(Of ActorKey) = Nothing
            If row.HasReferenceGeometry Then
                ' DirectCast throws InvalidCastException if the reference geometry is not a
                ' RowReferenceGeometry.
                keys = DirectCast(row.ReferenceGeometry, RowReferenceGeometry).ActorKeys
                For Each key As ActorKey In keys
                    Dim tempActor As Actor3D = Nothing
                    If model.ReferenceGeometry.Actors.TryGetActor(key, tempActor) Then
                        actorsList.Add(tempActor)
                    End If
                Next
            End If
            If actorsList.Count > 0 Then
                actors = actorsList
                Return True
            Else
                Return False
            End If
        End Function

        Public Shared Sub GetTransformedFace(face As Face, transformationMatrix As Matrix4, checkClockwise As Boolean, ByRef transformedFace As Face, ByRef zCoordinate As Double)
            Dim stepSize As Integer
            Dim arr2 As List(Of Double())
            Dim arr() As Double
            Dim i As Integer
            Dim vec As Vector3
            Dim dV1 As Vector3
            Dim innerVec As Vector3
            Dim innerNormal As Vector3

            ' Points is a flat array with a stride of 6 (x,y,z,nx,ny,nz) when the face has
            ' normals, otherwise 3 (x,y,z). Its length must be a multiple of the stride, or the
            ' indexing below goes out of range.
            arr = New Double(face.Points.Length - 1) {}
            i = 0
            stepSize = 6
            If face.HasNormals Then
                stepSize = 6
            Else
                stepSize = 3
            End If

            Do While i < face.Points.Length
                vec = New Vector3(face.Points(i), face.Points(i + 1), face.Points(i + 2))
                vec = vec.Transform(transformationMatrix)
                ' This is overwritten for every point, so the caller receives the Z of the last
                ' point processed. If the face has holes, that point comes from the last hole.
                zCoordinate = vec.Z
                arr(i) = vec.X
                arr(i + 1) = vec.Y
                arr(i + 2) = vec.Z

                If face.HasNormals Then
                    dV1 = New Vector3(face.Points(i + 3), face.Points(i + 4), face.Points(i + 5))
                    ' Normals go through the inverse matrix and are then rescaled to unit length.
                    dV1 = dV1.Transform(Inverse(transformationMatrix))
                    dV1 = dV1.Normalize()
                    arr(i + 3) = dV1.X
                    arr(i + 4) = dV1.Y
                    arr(i + 5) = dV1.Z
                End If

                i += stepSize
            Loop

            ' The winding is checked after the transform, so the order is judged in transformed
            ' coordinates.
            If checkClockwise Then arr = CheckWindingOrder(arr, True, True, face.HasNormals)

            arr2 = New List(Of Double())

            If face.InnerBoundaries.Count > 0 Then
                For Each innerBoundary() As Double In face.InnerBoundaries
                    Dim newInnerBound(innerBoundary.Length - 1) As Double
                    i = 0
                    ' Holes are read with the same stride as the outer boundary.
                    Do While i < innerBoundary.Length
                        innerVec = New Vector3(innerBoundary(i), innerBoundary(i + 1), innerBoundary(i + 2))
                        innerVec = innerVec.Transform(transformationMatrix)
                        zCoordinate = innerVec.Z

                        newInnerBound(i) = innerVec.X
                        newInnerBound(i + 1) = innerVec.Y
                        newInnerBound(i + 2) = innerVec.Z

                        If face.HasNormals Then
                            innerNormal = New Vector3(innerBoundary(i + 3), innerBoundary(i + 4), innerBoundary(i + 5))
                            innerNormal = innerNormal.Transform(Inverse(transformationMatrix))
                            innerNormal = innerNormal.Normalize()
                            newInnerBound(i + 3) = innerNormal.X
                            newInnerBound(i + 4) = innerNormal.Y
                            newInnerBound(i + 5) = innerNormal.Z
                        End If

                        i += stepSize
                    Loop

                    If checkClockwise Then newInnerBound = CheckWindingOrder(newInnerBound, True, True, face.HasNormals)
                    arr2.Add(newInnerBound)
                Next
            End If

            If arr2.Count > 0 Then
                transformedFace = New Face(arr, arr2, face.HasNormals)
            Else
                transformedFace = New Face(arr, face.HasNormals)
            End If
        End Sub

    End Class
End Namespace
