' Finds the largest face of a triangulated geometry and builds geometry-kernel instances:
' two-dimensional segment lists, reference instances and matrix placements. TryFindLargestFace
' walks the faces the kernel reports and sums triangle areas from a packed vertex buffer. When
' asked, it first screens each face by how far its normals point up or down. The three builders
' look up their classes and properties by name from the geometry handle before each CreateInstance
' call, so a handle valid for those names must be passed. TriangleArea and Distance are small
' numeric helpers.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Entities
Imports Belritro.Simplebim.Developer.Core.Decimator
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Returns True and fills normal, position and area for the face with the largest area above
    ''' minimumArea, or returns False and leaves them unchanged when no face qualifies. vertexData
    ''' holds six doubles per vertex: a point at offsets 0 to 2 and a normal at offsets 3 to 5.
    ''' indices maps face vertices to those vertices, and each face is read as a list of triangles.
    ''' </summary>
    Private Shared Function TryFindLargestFace(geometry As Long, vertexData As Object, indices As Object, faceCount As Long, minimumArea As Double, checkOrientation As Boolean, facingUp As Boolean, ByRef normal As Vector3, ByRef position As Vector3, ByRef area As Double) As Boolean
        ' Seeding with minimumArea means a face must beat it strictly, through the comparison
        ' further down, to be picked at all.
        Dim largestArea As Double = minimumArea
        Dim bestNormal As Vector3 = Nothing
        Dim bestPosition As Vector3 = Nothing
        Dim bestNormalZ As Double = 0.0
        Dim vertexStart As Long = 0L
        Dim baseIndex As Integer = 0
        Dim vertexCount As Long = 0L
        Dim pointStart As Long = 0L
        Dim pointCount As Long = 0L
        Dim edgeCount As Long = 0L
        Dim edgeStart As Long = 0L
        Dim lineStart As Long = 0L
        Dim lineCount As Long = 0L
        Dim lastFace As Long = faceCount - 1L

        For faceIndex As Long = 0L To lastFace
            ' Only vertexStart and vertexCount are read back from this call; they give the face's
            ' run in the indices array. The other values it receives are not used here.
            GeometryKernel.GetConceptualFaceEx(geometry, faceIndex, vertexStart, vertexCount, lineStart, lineCount, 0L, 0L, pointStart, pointCount, edgeStart, edgeCount)
            Dim vertexIndex As Integer = 0
            baseIndex = CInt(vertexStart)
            Dim faceArea As Double = 0.0
            Dim faceNormal As Vector3 = Nothing
            Dim facePosition As Vector3 = Nothing
            Dim firstVertex As Boolean = True
            Dim p1 As Vector3
            Dim p2 As Vector3
            Dim p3 As Vector3

            ' Vertices are taken three at a time as one triangle. A leftover one or two at the end
            ' of the run add no area.
            Do While vertexIndex < vertexCount
                ' Index i reads the point at vertexData(i*6) through vertexData(i*6+2). For
                ' example, vertex 5 reads elements 30, 31 and 32.
                p1 = New Vector3(CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 1), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 2))

                If firstVertex Then
                    ' Checking orientation scans the face's vertex normals once, before any area
                    ' is summed. A face that fails the check is rejected before any area is added.
                    If checkOrientation Then
                        Dim normalIndex As Integer = 0
                        Dim normalZ As Double = 0.0
                        Dim sumZ As Double = 0.0
                        Dim maxZ As Double = 0.0
                        Dim firstNormal As Boolean = True

                        ' Each vertex's normal Z is summed into sumZ for the average. faceNormal
                        ' begins as the first vertex's normal and is replaced by a later one whose
                        ' Z is above that first Z.
                        Do While normalIndex < vertexCount
                            normalZ = CType(vertexData, Double())(CType(indices, Integer())(baseIndex + normalIndex) * 6 + 5)
                            If firstNormal Then
                                maxZ = normalZ
                                faceNormal = New Vector3(CType(vertexData, Double())(CType(indices, Integer())(baseIndex + normalIndex) * 6 + 3), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + normalIndex) * 6 + 4), normalZ)
                                firstNormal = False
                            ElseIf normalZ > maxZ Then
                                faceNormal = New Vector3(CType(vertexData, Double())(CType(indices, Integer())(baseIndex + normalIndex) * 6 + 3), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + normalIndex) * 6 + 4), normalZ)
                            End If
                            sumZ += normalZ
                            normalIndex += 1
                        Loop

                        If sumZ <> 0.0 Then
                            sumZ /= vertexCount
                        End If

                        ' The averaged Z is rounded to two places before the test. For upward
                        ' faces, Zs of 0.79, 0.8 and 0.8 average to 0.7967 and round to 0.80, so
                        ' the face is accepted. Downward faces need an average of -0.8 or lower.
                        If facingUp Then
                            If RoundValue(sumZ, 2) < 0.8 Then
                                faceNormal = Nothing
                                ' Leaving here keeps faceArea at 0, so with a non-negative
                                ' minimumArea the rejected face cannot win below.
                                Exit Do
                            End If
                        ElseIf RoundValue(sumZ, 2) > -0.8 Then
                            faceNormal = Nothing
                            Exit Do
                        End If
                    Else
                        ' Without the orientation check, the face's normal is simply the first
                        ' vertex's normal.
                        faceNormal = New Vector3(CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 3), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 4), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 5))
                    End If

                    ' The reported position is the face's first vertex.
                    facePosition = New Vector3(GetX(p1), GetY(p1), GetZ(p1))
                    firstVertex = False
                End If

                vertexIndex += 1
                If vertexIndex >= vertexCount Then
                    Exit Do
                End If
                p2 = New Vector3(CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 1), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 2))

                vertexIndex += 1
                If vertexIndex >= vertexCount Then
                    Exit Do
                End If
                p3 = New Vector3(CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 1), CType(vertexData, Double())(CType(indices, Integer())(baseIndex + vertexIndex) * 6 + 2))

                vertexIndex += 1
                ' Each complete triangle adds the area computed from its three side lengths.
                faceArea += CalculateArea(MeasureDistance(p1, p2), MeasureDistance(p2, p3), MeasureDistance(p3, p1))
            Loop

            ' A strictly larger area always wins. With orientation checking, an equal area also
            ' wins when its normal Z is higher than the current best's, so among ties the more
            ' upward face is kept.
            If (checkOrientation AndAlso bestNormal IsNot Nothing AndAlso faceArea = largestArea AndAlso bestNormalZ < GetZ(faceNormal)) OrElse faceArea > largestArea Then
                bestNormal = faceNormal
                bestPosition = facePosition
                largestArea = faceArea
                bestNormalZ = GetZ(faceNormal)
            End If
        Next

        If bestNormal Is Nothing Then
            Return False
        End If

        ' The normal goes out as a copy made by CopyVector, while position is handed back as
        ' stored.
        normal = CType(CopyVector(bestNormal), Vector3)
        position = bestPosition
        area = largestArea
        Return True
    End Function

    ''' <summary>
    ''' Heron's formula: the half perimeter s times (s-a)(s-b)(s-c), then the square root. Sides 3,
    ''' 4 and 5 give s = 6, product 36 and area 6. A zero or negative product, which comes from flat
    ''' or impossible triangles, yields 0 so that no square root of a negative is taken.
    ''' </summary>
    Private Shared Function TriangleArea(sideA As Double, sideB As Double, sideC As Double) As Double
        Dim area As Double
        Dim halfPerimeter As Double = 0.0
        Dim product As Double = 0.0
        halfPerimeter = (sideA + sideB + sideC) / 2.0
        product = halfPerimeter * (halfPerimeter - sideA) * (halfPerimeter - sideB) * (halfPerimeter - sideC)
        If product > 0.0 Then
            area = ConvertValue(SquareRoot(product))
        Else
            area = 0.0
        End If
        Return area
    End Function

    ''' <summary>
    ''' Returns the length of the vector a minus b, which is the straight-line distance between the
    ''' two points.
    ''' </summary>
    Private Shared Function Distance(a As Object, b As Object) As Double
        Return GetLength(Subtract(a, b))
    End Function


    ''' <summary>
    ''' Turns a flat x,y,z coordinate array into one kernel segment list. Each segment is a
    ''' six-value pair of points with Z written as 0. The array needs at least one full point, and
    ''' its length is taken as a multiple of three.
    ''' </summary>
    Private Function CreateSegmentList(geometry As Long, coordinates As Double()) As Long
        Dim segmentListClass As Long = GeometryKernel.GetClassByName(geometry, ResolveName(LookupString(13048)))
        Dim segmentClass As Long = GeometryKernel.GetClassByName(geometry, ResolveName(LookupString(13070)))
        Dim segmentsProperty As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(13088)))
        Dim coordinatesProperty As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12248)))
        Dim segmentList As Long = GeometryKernel.CreateInstance(segmentListClass, String.Empty)
        Dim offset As Integer = 0
        Dim segmentIndex As Integer = 0
        ' Sized for one segment per point, the most the loop can create, and trimmed after the
        ' loop.
        Dim segments As Long() = New Long(CInt(RoundUp(coordinates.Length / 3.0)) - 1) {}
        Dim lastIndex As Integer = coordinates.Length - 1
        Dim closed As Boolean = False
        Dim segment As Long
        Dim closedValues As Double()
        Dim wrapValues As Double()
        Dim nextValues As Double()

        ' The polyline counts as closed when the last point matches the first in X and Y, whatever
        ' its Z is. A single point always matches itself, so it produces no segments.
        If coordinates(0) = coordinates(lastIndex - 2) AndAlso coordinates(1) = coordinates(lastIndex - 1) Then
            closed = True
        End If

        ' Each segment joins a point to the next one, with Z forced to 0. For example, 4 points
        ' (12 values) give 3 segments when the last point repeats the first, and 4 otherwise.
        Do While offset < lastIndex - 3 OrElse (Not closed AndAlso offset < lastIndex)
            segment = GeometryKernel.CreateInstance(segmentClass, String.Empty)
            If closed Then
                closedValues = New Double() {coordinates(offset), coordinates(offset + 1), 0.0, coordinates(offset + 3), coordinates(offset + 4), 0.0}
                GeometryKernel.SetDataTypeProperty(segment, coordinatesProperty, closedValues, 6L)
            ElseIf offset <> lastIndex - 2 Then
                nextValues = New Double() {coordinates(offset), coordinates(offset + 1), 0.0, coordinates(offset + 3), coordinates(offset + 4), 0.0}
                GeometryKernel.SetDataTypeProperty(segment, coordinatesProperty, nextValues, 6L)
            Else
                wrapValues = New Double() {coordinates(offset), coordinates(offset + 1), 0.0, coordinates(0), coordinates(1), 0.0}
                GeometryKernel.SetDataTypeProperty(segment, coordinatesProperty, wrapValues, 6L)
            End If
            segments(segmentIndex) = segment
            segmentIndex += 1
            offset += 3
        Loop

        ' Trims the array to the segments actually built. With no segments it becomes empty.
        ReDim Preserve segments(segmentIndex - 1)
        GeometryKernel.SetObjectTypeProperty(segmentList, segmentsProperty, segments, CLng(segments.Length))
        Return segmentList
    End Function

    ''' <summary>
    ''' Creates an instance whose target property holds the single target. The items property is set
    ''' only when items is a non-empty array, and that array must be a Long array.
    ''' </summary>
    Private Shared Function CreateReferenceInstance(geometry As Long, target As Long, items As Object) As Long
        Dim referenceClass As Long = GeometryKernel.GetClassByName(geometry, ResolveName(LookupString(13110)))
        Dim targetProperty As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(13126)))
        Dim itemsProperty As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(13154)))
        Dim instance As Long = GeometryKernel.CreateInstance(referenceClass, String.Empty)
        Dim targets As Long() = New Long() {target}
        GeometryKernel.SetObjectTypeProperty(instance, targetProperty, targets, 1L)
        If items IsNot Nothing AndAlso CType(items, Array).Length > 0 Then
            GeometryKernel.SetObjectTypeProperty(instance, itemsProperty, CType(items, Long()), CLng(CType(items, Array).Length))
        End If
        Return instance
    End Function

    ''' <summary>
    ''' Creates a placement that owns one new transform and the given item. matrix is read as 16
    ''' doubles in groups of four, and the values at 3, 7, 11 and 15 are skipped. The array
    ''' therefore needs at least 15 elements.
    ''' </summary>
    Private Shared Function CreatePlacement(geometry As Long, item As Long, matrix As Object) As Long
        Dim placementClass As Long = GeometryKernel.GetClassByName(geometry, ResolveName(LookupString(12378)))
        Dim transformClass As Long = GeometryKernel.GetClassByName(geometry, ResolveName(LookupString(12410)))
        Dim itemProperty As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12426)))
        Dim transformProperty As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12442)))
        Dim m11Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12458)))
        Dim m12Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12468)))
        Dim m13Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12478)))
        Dim m21Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12488)))
        Dim m22Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12498)))
        Dim m23Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12508)))
        Dim m31Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12518)))
        Dim m32Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12528)))
        Dim m33Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12538)))
        Dim m41Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12548)))
        Dim m42Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12558)))
        Dim m43Property As Long = GeometryKernel.GetPropertyByName(geometry, ResolveName(LookupString(12568)))
        Dim transform As Long
        Dim transforms As Long()
        Dim items As Long()
        Dim placement As Long = GeometryKernel.CreateInstance(placementClass, String.Empty)
        transform = GeometryKernel.CreateInstance(transformClass, String.Empty)
        ' Each group of four supplies one row of three values, so m11 to m13 come from elements 0
        ' to 2 and m41 to m43 from elements 12 to 14. Each value goes through ToDataValue and is
        ' set with a count of one.
        GeometryKernel.SetDataTypeProperty(transform, m11Property, ToDataValue(CType(matrix, Double())(0)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m12Property, ToDataValue(CType(matrix, Double())(1)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m13Property, ToDataValue(CType(matrix, Double())(2)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m21Property, ToDataValue(CType(matrix, Double())(4)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m22Property, ToDataValue(CType(matrix, Double())(5)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m23Property, ToDataValue(CType(matrix, Double())(6)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m31Property, ToDataValue(CType(matrix, Double())(8)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m32Property, ToDataValue(CType(matrix, Double())(9)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m33Property, ToDataValue(CType(matrix, Double())(10)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m41Property, ToDataValue(CType(matrix, Double())(12)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m42Property, ToDataValue(CType(matrix, Double())(13)), 1L)
        GeometryKernel.SetDataTypeProperty(transform, m43Property, ToDataValue(CType(matrix, Double())(14)), 1L)
        transforms = New Long(0) {}
        transforms(0) = transform
        items = New Long(0) {}
        items(0) = item
        ' The transform and the item are each attached as a one-element list.
        GeometryKernel.SetObjectTypeProperty(placement, transformProperty, transforms, 1L)
        GeometryKernel.SetObjectTypeProperty(placement, itemProperty, items, 1L)
        Return placement
    End Function

End Class
End Namespace
