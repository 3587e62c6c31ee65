' Extends ActorHelper with geometry helpers: an extent sanity check, checks on a 16-element
' transformation array for identity and axis scaling, and conversion between faces and Clipper
' integer polygons. TryGetFacesForInstance tessellates a solid instance into raw arrays, then
' builds Face objects from them. The private converters form a round trip:
' ConvertFaceToClipperPolygons multiplies X and Y by 10,000,000 into integer points.
' ConvertClipperPolygonsToFaces and ConvertPolyTreeToFaces divide by the same factor and put the
' results back at Z = 0. The multiplier and divider must stay reciprocal, or converted faces come
' back rescaled.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.GeometryKernel
Imports Belritro.Simplebim.Developer.Core.Simplebim
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.ObjectClasses.BoundaryRepresentations

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region "methods"

#Region "public"

        ''' <summary>
        ''' Checks that the passed extents stay within the accepted measuring bounds.
        ''' </summary>
        Public Shared Function CheckDimensions(ByVal model As Model,
                                               ByVal xMin As Double,
                                               ByVal xMax As Double,
                                               ByVal yMin As Double,
                                               ByVal yMax As Double,
                                               ByVal zMin As Double,
                                               ByVal zMax As Double) As Boolean

            ' Returns False only when at least one axis, converted to metres, spans more than
            ' 10,000,000 between its min and max value. Any axis whose unit cannot be converted to
            ' metres is skipped.
            Dim returnValue As Boolean
            Dim modelLengthUnit As LengthUnit
            Dim isInBounds As Boolean
            Dim xMinBound As Double
            Dim yMinBound As Double
            Dim zMinBound As Double
            Dim maxBound As Double

            'initialize
            modelLengthUnit = Nothing
            ' maxBound is reused for each axis in turn, so it only holds the current axis's
            ' converted maximum.
            maxBound = 0.0
            isInBounds = True

            'do not proceed further if the model has no units
            If model.Units Is Nothing Then

                ' Without units the extents cannot be converted to metres, so they are accepted
                ' unchecked.
                Return True

            End If

            'units of the model
            modelLengthUnit = model.Units.LengthUnit

            'current units - X
            If Application.UnitUtility.CanConvertMeasureValue(modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre)) Then

                ' Example: in millimetres, xMin = 0 and xMax = 2e10 become 0 m and 2e7 m. The span
                ' of 2e7 exceeds the limit, so the result is False.
                xMinBound = Application.UnitUtility.ConvertMeasureValue(xMin, modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre))
                maxBound = Application.UnitUtility.ConvertMeasureValue(xMax, modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre))

                'check if it is out of the measuring units bounds
                If (System.Math.Abs(xMinBound - maxBound) > 10000000) Then

                    'XMin 
                    isInBounds = False

                End If

            End If

            'current units - Y
            If Application.UnitUtility.CanConvertMeasureValue(modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre)) Then

                ' Uses the same metre conversion and span limit as the X axis. A failure on any
                ' axis keeps isInBounds False, because no later axis sets it back to True.
                yMinBound = Application.UnitUtility.ConvertMeasureValue(yMin, modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre))
                maxBound = Application.UnitUtility.ConvertMeasureValue(yMax, modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre))

                'check if it is out of the measuring units bounds
                If (System.Math.Abs(yMinBound - maxBound) > 10000000) Then

                    'YMin
                    isInBounds = False

                End If

            End If

            'current units - Z
            If Application.UnitUtility.CanConvertMeasureValue(modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre)) Then

                ' The Z check is the last of the three; the sign of the difference does not matter
                ' because Abs is taken.
                zMinBound = Application.UnitUtility.ConvertMeasureValue(zMin, modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre))
                maxBound = Application.UnitUtility.ConvertMeasureValue(zMax, modelLengthUnit, New LengthUnit(DimensionalUnitName.Metre))

                'check if it is out of the measuring units bounds
                If (System.Math.Abs(zMinBound - maxBound) > 10000000) Then

                    'ZMin 
                    isInBounds = False

                End If

            End If

            'return flag
            returnValue = isInBounds
            ' True also results when none of the three axes could be converted to metres.
            Return returnValue

        End Function

        ''' <summary>
        ''' Checks if passed matrix is identity matrix.
        ''' </summary>
        ''' <param name="tranformationMatrix">Traansformation matrix to check.</param>
        ''' <returns></returns>
        Public Shared Function IsIdentityMatrix(ByVal tranformationMatrix() As Double) As Boolean

            ' Works on a flat 16-element array and compares with exact equality, so a diagonal
            ' entry of 0.9999999 already counts as not identity. Only entries 0–2, 4–6, 8–10 and
            ' 12–14 are examined. The array needs at least 15 elements, or indexing throws.
            Dim isIdentity As Boolean

            ' Entries 12–14 are checked first; in the layout TryGetScaleTransformation reads, they
            ' sit after the three axis rows.
            If (tranformationMatrix(12) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(13) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(14) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(0) <> 1.0) Then

                ' Entries 0, 5 and 10 form the diagonal of the 3x3 axis block and must be exactly
                ' 1.
                isIdentity = False

            ElseIf (tranformationMatrix(5) <> 1.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(10) <> 1.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(1) <> 0.0) Then

                ' The remaining off-diagonal entries of the axis block must be exactly 0.
                isIdentity = False

            ElseIf (tranformationMatrix(2) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(4) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(6) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(8) <> 0.0) Then

                isIdentity = False

            ElseIf (tranformationMatrix(9) <> 0.0) Then

                isIdentity = False

            Else

                'matrix is identity
                isIdentity = True

            End If

            ' Reached with True only when every examined entry matched the identity pattern.
            Return isIdentity

        End Function

        ''' <summary>
        ''' Gets the scale transformation of the passed matrix if its axes are scaled.
        ''' </summary>
        ''' <param name="transformation"></param>
        ''' <param name="scaleTransformation"></param>
        Public Shared Function TryGetScaleTransformation(ByVal transformation() As Double,
                                                         ByRef scaleTransformation As Math.[Double].Matrix4) As Boolean


            ' Reads the three axis vectors from entries 0–2, 4–6 and 8–10 and measures their
            ' lengths. When any length lies outside 0.999–1.001, it reports that length on the
            ' diagonal of a new matrix. When it returns False, scaleTransformation is left as the
            ' caller passed it.
            Dim returnValue As Boolean
            Dim traMatrix() As Double

            Dim xAxisLength As Double
            Dim yAxisLength As Double
            Dim zAxisLength As Double

            Dim xAxis As Math.[Double].Vector3
            Dim yAxis As Math.[Double].Vector3
            Dim zAxis As Math.[Double].Vector3

            'validate transformation
            If transformation Is Nothing Then

                Return False

            End If

            'matrix to work with
            traMatrix = transformation

            If traMatrix Is Nothing Then

                Return False

            End If

            'xAxis
            xAxis = New Math.[Double].Vector3(traMatrix(0), traMatrix(1), traMatrix(2))
            ' Example: an X axis of (2, 0, 0) has length 2. That is outside the tolerance, so
            ' Values(0) becomes 2, and unscaled Y and Z axes give Values(5) = Values(10) = 1.
            xAxisLength = xAxis.GetLength()

            'yAxis
            yAxis = New Math.[Double].Vector3(traMatrix(4), traMatrix(5), traMatrix(6))
            yAxisLength = yAxis.GetLength()

            'zAxis
            zAxis = New Math.[Double].Vector3(traMatrix(8), traMatrix(9), traMatrix(10))
            zAxisLength = zAxis.GetLength()

            'check if any of the axes is scaled
            If xAxisLength < 0.999 OrElse xAxisLength > 1.001 OrElse
               yAxisLength < 0.999 OrElse yAxisLength > 1.001 OrElse
               zAxisLength < 0.999 OrElse zAxisLength > 1.001 Then

                ' All entries other than 0, 5 and 10 keep whatever a new Matrix4 holds.
                scaleTransformation = New Math.[Double].Matrix4

                'vars
                scaleTransformation.Values(0) = xAxisLength
                scaleTransformation.Values(5) = yAxisLength
                scaleTransformation.Values(10) = zAxisLength

                returnValue = True

            Else

                ' Lengths within 0.001 of 1 are treated as unscaled, so tiny floating drift does
                ' not produce a scale matrix.
                returnValue = False

            End If

            Return returnValue

        End Function


        ''' <summary>
        ''' Creates faces list based on solid defined by passed instance.
        ''' </summary>
        ''' <param name="instance">Instance regarding tessted solid.</param>
        ''' <param name="owlModel">Model handle.</param>
        ''' <param name="faces">List to store resulting geometry.</param>
        ''' <param name="includeNormalsToFaces">Defines whether to create faces with normasl in vertices..</param>
        ''' <returns>Returns true if successful.</returns>
        Public Shared Function TryGetFacesForInstance(ByVal instance As Long,
                                                      ByVal owlModel As Long,
                                                      ByVal includeNormalsToFaces As Boolean,
                                                      ByRef faces As List(Of Face)) As Boolean

            ' Runs two stages: the owl instance is tessellated into vertex, triangle, boundary and
            ' face-count arrays, and then the vertex and boundary arrays are turned into Face
            ' objects. Only tmpFaceVertices, tmpBoundaries and faceCount feed the second stage.
            ' faces is assigned only when both stages succeed; otherwise the caller's list is left
            ' untouched and False is returned.
            Dim returnValue As Boolean

            'tmp
            Dim tmpFaceVertices() As Double
            Dim tmpTrianglesVertices() As Integer
            Dim tmpBoundaries() As Integer
            Dim tmpFaceVertexCounts() As Integer

            'vars
            Dim vertexCount As Integer
            Dim triangleCount As Integer
            Dim faceCount As Integer
            Dim boundaryCount As Integer
            Dim tmpFaces As List(Of Face)

            'initialize
            tmpFaceVertices = Nothing
            tmpTrianglesVertices = Nothing
            tmpBoundaries = Nothing
            tmpFaceVertexCounts = Nothing

            vertexCount = 0
            triangleCount = 0
            faceCount = 0
            boundaryCount = 0

            'tessellate the solid by instance
            If Not TryGetGeometryArraysForOwlInstance(owlModel, instance, includeNormalsToFaces, vertexCount, triangleCount, faceCount, boundaryCount,
                                                      tmpFaceVertices, tmpTrianglesVertices, tmpBoundaries, tmpFaceVertexCounts) Then

                ' Returning False here skips face generation entirely when tessellation fails.
                Return False

            End If


            '----------------- GENERATE CAD FACES -----------------

            tmpFaces = Nothing

            'populate faces list
            If Not TryGetFaceObjects(tmpFaceVertices, tmpBoundaries, faceCount, includeNormalsToFaces, tmpFaces) Then

                ' The normals flag is passed to both stages, so vertex strides match between
                ' tessellation and face building.
                Return False

            End If

            'create faces
            faces = tmpFaces

            returnValue = True
            Return returnValue

        End Function




#End Region

#Region "private"

        ''' <summary>
        ''' Converts the boundaries of the passed face into clipper polygons.
        ''' </summary>
        ''' <param name="sourceFace">Face to convert.</param>
        ''' <param name="includeInnerBoundaries">Defines whether to convert inner boundaries too.</param>
        ''' <param name="polygons">List to store resulting polygons.</param>
        ''' <returns>Returns the polygon of the outer boundary.</returns>
        Private Shared Function ConvertFaceToClipperPolygons(ByVal sourceFace As Face,
                                                             ByVal includeInnerBoundaries As Boolean,
                                                             ByRef polygons As List(Of List(Of IntPoint))) As List(Of IntPoint)

            ' Adds the outer polygon, and optionally each inner boundary, to the caller's polygons
            ' list; that list must already exist. It also returns the same outer list instance
            ' that was added. Only X and Y are kept, so the face is projected onto the XY plane
            ' and Z is dropped.
            Dim iter As Integer
            Dim multiplier As Integer
            Dim outerPolygon As List(Of IntPoint)
            Dim stepSize As Integer
            Dim innerPolygon As List(Of IntPoint)

            'initialize
            iter = 0

            'prepare multiplier to avoid rounding errors
            multiplier = 10000000

            outerPolygon = New List(Of IntPoint)
            stepSize = 0

            'skip normals stored with vertices
            If sourceFace.HasNormals Then

                ' With normals, each vertex occupies six doubles, three for the position followed
                ' by three more. Stepping by 6 lands on each position's X.
                stepSize = 6

            Else

                stepSize = 3

            End If

            'outer boundary
            While iter < sourceFace.OuterBoundaries.Length

                ' Reads iter and iter + 1, so each boundary array must hold whole vertices of the
                ' chosen stride.
                outerPolygon.Add(New IntPoint(sourceFace.OuterBoundaries(iter) * multiplier, sourceFace.OuterBoundaries(iter + 1) * multiplier))
                iter += stepSize

            End While

            polygons.Add(outerPolygon)

            'inner boundaries
            If includeInnerBoundaries Then

                ' Inner boundaries use the same stride as the outer one, because HasNormals covers
                ' the whole face.
                For Each innerBoundary As Double() In sourceFace.InnerBoundaries

                    innerPolygon = New List(Of IntPoint)
                    iter = 0

                    While iter < innerBoundary.Length

                        innerPolygon.Add(New IntPoint(innerBoundary(iter) * multiplier, innerBoundary(iter + 1) * multiplier))
                        iter += stepSize

                    End While

                    polygons.Add(innerPolygon)

                Next

            End If

            ' The returned list is the same instance stored first in polygons.
            Return outerPolygon

        End Function

        ''' <summary>
        ''' Converts clipper polygons with positive orientation into faces.
        ''' </summary>
        ''' <param name="polygons">Polygons to convert.</param>
        ''' <param name="hasNormals">Defines whether faces have normals.</param>
        ''' <returns>Returns resulting faces.</returns>
        Private Shared Function ConvertClipperPolygonsToFaces(ByVal polygons As List(Of List(Of IntPoint)),
                                                              ByVal hasNormals As Boolean) As List(Of Face)

            ' Turns each Clipper polygon back into a flat X, Y, Z array by dividing by 10,000,000.
            ' Polygons for which Clipper.Orientation returns False are treated as holes and
            ' dropped, so the resulting faces carry no inner boundaries.
            Dim iter As Integer
            Dim divider As Double
            Dim resultFaces As List(Of Face)
            Dim vertices() As Double
            Dim newFace As Face

            'initialize
            iter = 0
            divider = 0.0000001
            resultFaces = New List(Of Face)

            For Each polygon As List(Of IntPoint) In polygons

                ' The array is sized before the orientation test; for a skipped polygon it is
                ' simply discarded.
                vertices = New Double(polygon.Count * 3 - 1) {}
                iter = 0

                'only outer polygons
                If Clipper.Orientation(polygon) Then

                    For Each point As IntPoint In polygon

                        ' Rounding to 7 decimals removes floating noise from the division. For
                        ' example, 1234567 * 0.0000001 may give 0.12345670000000001, which rounds
                        ' back to 0.1234567.
                        vertices(iter) = System.Math.Round(point.X * divider, 7)
                        vertices(iter + 1) = System.Math.Round(point.Y * divider, 7)
                        ' Every produced vertex lies in the Z = 0 plane.
                        vertices(iter + 2) = 0.0
                        iter += 3

                    Next

                    newFace = New Face(vertices, hasNormals)
                    resultFaces.Add(newFace)

                End If

            Next

            Return resultFaces

        End Function

        ''' <summary>
        ''' Converts clipper poly tree into faces with inner boundaries.
        ''' </summary>
        ''' <param name="rootNode">Root node of the poly tree.</param>
        ''' <returns>Returns resulting faces.</returns>
        Private Shared Function ConvertPolyTreeToFaces(ByVal rootNode As PolyNode) As List(Of Face)

            ' Each direct child of the root becomes a face, and that child's own children become
            ' its holes. Nodes deeper than the holes are not visited. All faces are created
            ' without normals.
            Dim iter As Integer
            Dim divider As Double
            Dim resultFaces As List(Of Face)
            Dim outerVertices() As Double
            Dim innerBoundaries As List(Of Double())
            Dim innerVertices() As Double
            Dim innerIter As Integer

            'initialize
            iter = 0
            divider = 0.0000001
            resultFaces = New List(Of Face)

            For Each node As PolyNode In rootNode.Childs

                'outer boundary
                outerVertices = New Double(node.Contour.Count * 3 - 1) {}
                iter = 0

                For Each point As IntPoint In node.Contour

                    outerVertices(iter) = System.Math.Round(point.X * divider, 7)
                    outerVertices(iter + 1) = System.Math.Round(point.Y * divider, 7)
                    outerVertices(iter + 2) = 0.0
                    iter += 3

                Next

                'inner boundaries
                innerBoundaries = New List(Of Double())

                If node.Childs.Count > 0 Then

                    For Each hole As PolyNode In node.Childs

                        ' Each hole gets its own array, so the faces do not share buffers.
                        innerVertices = New Double(hole.Contour.Count * 3 - 1) {}
                        innerIter = 0

                        For Each holePoint As IntPoint In hole.Contour

                            innerVertices(innerIter) = System.Math.Round(holePoint.X * divider, 7)
                            innerVertices(innerIter + 1) = System.Math.Round(holePoint.Y * divider, 7)
                            innerVertices(innerIter + 2) = 0.0
                            innerIter += 3

                        Next

                        innerBoundaries.Add(innerVertices)

                    Next

                End If

                'create face
                If innerBoundaries.Count > 0 Then

                    ' Uses the constructor with inner boundaries only when holes exist; a face
                    ' with no holes uses the simpler constructor.
                    Dim faceWithHoles As New Face(outerVertices, innerBoundaries, False)
                    resultFaces.Add(faceWithHoles)

                Else

                    Dim faceWithoutHoles As New Face(outerVertices, False)
                    resultFaces.Add(faceWithoutHoles)

                End If

            Next

            ' Holds one face per top-level outer contour, in the order the tree lists them.
            Return resultFaces

        End Function

#End Region


#End Region

    End Class

End Namespace
