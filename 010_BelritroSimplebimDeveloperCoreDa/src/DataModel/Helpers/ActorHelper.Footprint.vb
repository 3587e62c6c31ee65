' Turns flat mesh buffers into geometry objects and traces a footprint outline. The two
' TryGetFaceObjects overloads walk an index list in which non-negative entries pick vertices from
' a flat coordinate array, -1 closes a face's outer ring, and -2 closes an inner ring that is
' attached to the face built most recently. TryGetEdges turns the same kind of index list into
' pairs of consecutive vertex indices. TryGetFootprintPolygon gets the bottom-most surfaces and
' passes them to GetOuterBoundaryOfSurface, which keeps the triangle edges that occur once and
' chains them into an ordered list of points.
Option Strict On

#Region " Imports namespaces "

Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

#End Region ' Imports namespaces

Namespace DataModel.Helpers

    Partial Public NotInheritable Class ActorHelper

#Region " Public methods "

#Region " TryGetFaceObjects "

        ''' <summary>
        ''' Builds one Face per -1 terminator. Example without normals, where vertices hold 3
        ''' doubles per point: indices {0,1,2,0,-1,3,4,5,-2} give one face. Its outer ring holds the
        ''' 9 coordinates of points 0, 1 and 2, with the repeated 0 dropped. Its one inner ring
        ''' holds points 3, 4 and 5. Returns True and sets faces only when at least one face was
        ''' built; otherwise faces keeps whatever the caller passed in.
        ''' </summary>
        Public Shared Function TryGetFaceObjects(
                faceVertices As Double(),
                faceIndices As Long(),
                includeNormalsToFaces As Boolean,
                ByRef faces As List(Of Face)) As Boolean

            Dim returnValue As Boolean
            Dim lastFace As Face
            Dim facesList As List(Of Face)
            Dim actualIndex As Integer
            Dim pointsList As List(Of Double)
            Dim newFace As Boolean

            ' Face indices
            Dim firstIndex, currentIndex As Integer

            Dim outerPoints As Double()
            Dim pointsCounter As Integer
            Dim innerPoints As Double()
            Dim innerPointsCounter As Integer

            ' lastFace stays Nothing until the first -1, so the points of a -2 ring that comes
            ' before any outer ring are discarded.
            lastFace = Nothing
            facesList = New List(Of Face)

            If faceIndices.Length > 0 Then

                actualIndex = 0

                ' Initialize list of current face points
                pointsList = New List(Of Double)
                ' newFace means the next vertex index opens a ring and must be remembered in
                ' firstIndex.
                newFace = True
                firstIndex = 0

                ' Every entry is read, including any after the last terminator. CInt throws
                ' OverflowException for values outside the Integer range.
                Do While actualIndex < faceIndices.Length

                    ' Polygons are defined with indices to the vertices of the polygon.
                    ' The index list is terminated with a negative number.
                    currentIndex = CInt(faceIndices(actualIndex))

                    ' Only -1 and -2 are treated as terminators; any other value goes down the
                    ' vertex branches below.
                    If currentIndex = -1 Then

                        ' End of the outer boundary, create the face
                        outerPoints = New Double(pointsList.Count - 1) {}

                        ' Copies the accumulated coordinates into a fixed array; a -1 right after
                        ' another terminator yields a face with an empty array.
                        pointsCounter = 0
                        Do While pointsCounter < pointsList.Count

                            outerPoints(pointsCounter) = pointsList(pointsCounter)
                            pointsCounter += 1

                        Loop

                        ' The flag tells Face whether outerPoints is packed as 6 doubles per
                        ' vertex (position, then normal) or as 3.
                        lastFace = New Face(outerPoints, includeNormalsToFaces)
                        facesList.Add(lastFace)

                        ' Resets so that the next vertex starts a new ring. Coordinates gathered
                        ' after the last terminator never become a face.
                        newFace = True

                        ' Initialize list of current face points
                        pointsList = New List(Of Double)

                    ElseIf currentIndex = -2 Then

                        ' End of an inner boundary on the face
                        innerPoints = New Double(pointsList.Count - 1) {}

                        innerPointsCounter = 0
                        Do While innerPointsCounter < pointsList.Count

                            innerPoints(innerPointsCounter) = pointsList(innerPointsCounter)
                            innerPointsCounter += 1

                        Loop

                        ' Inner rings always go to the face closed by the latest -1, so a face's
                        ' holes must follow its own -1 and come before the next face's -1.
                        If lastFace IsNot Nothing Then

                            lastFace.InnerBoundaries.Add(innerPoints)

                        End If

                        newFace = True

                        ' Initialize list of current face points
                        pointsList = New List(Of Double)

                    ElseIf newFace Then

                        ' At start times we don't even have a previous index to compare
                        firstIndex = currentIndex
                        ' Later indices are compared with firstIndex, so a ring that repeats its
                        ' first vertex to close itself is stored without the duplicate. Any other
                        ' reappearance of that index inside the ring is skipped as well.
                        newFace = False

                        ' Current vertex
                        If includeNormalsToFaces Then

                            ' With normals each vertex occupies 6 doubles, so vertex 2 reads
                            ' entries 12 to 17; without normals it reads entries 6 to 8.
                            pointsList.Add(faceVertices(currentIndex * 6))
                            pointsList.Add(faceVertices(currentIndex * 6 + 1))
                            pointsList.Add(faceVertices(currentIndex * 6 + 2))
                            ' Add the normals to the current vertex
                            pointsList.Add(faceVertices(currentIndex * 6 + 3))
                            pointsList.Add(faceVertices(currentIndex * 6 + 4))
                            pointsList.Add(faceVertices(currentIndex * 6 + 5))

                        Else

                            pointsList.Add(faceVertices(currentIndex * 3))
                            pointsList.Add(faceVertices(currentIndex * 3 + 1))
                            pointsList.Add(faceVertices(currentIndex * 3 + 2))

                        End If

                    ElseIf firstIndex <> currentIndex Then

                        ' Current vertex
                        If includeNormalsToFaces Then

                            pointsList.Add(faceVertices(currentIndex * 6))
                            pointsList.Add(faceVertices(currentIndex * 6 + 1))
                            pointsList.Add(faceVertices(currentIndex * 6 + 2))
                            ' Add the normals to the current vertex
                            pointsList.Add(faceVertices(currentIndex * 6 + 3))
                            pointsList.Add(faceVertices(currentIndex * 6 + 4))
                            pointsList.Add(faceVertices(currentIndex * 6 + 5))

                        Else

                            pointsList.Add(faceVertices(currentIndex * 3))
                            pointsList.Add(faceVertices(currentIndex * 3 + 1))
                            pointsList.Add(faceVertices(currentIndex * 3 + 2))

                        End If

                    End If

                    ' Continue with the next index
                    actualIndex += 1

                Loop

            End If

            If facesList.Count > 0 Then

                faces = facesList
                returnValue = True

            Else

                returnValue = False

            End If

            Return returnValue

        End Function

#End Region ' TryGetFaceObjects 

#Region " TryGetFaceObjects (Integer indices) "

        ''' <summary>
        ''' Parses exactly like the Long overload, but reads only the first numberOfFaces entries of
        ''' faceIndices. That argument is therefore the count of index entries to process,
        ''' terminators included, and must not exceed faceIndices.Length.
        ''' </summary>
        Public Shared Function TryGetFaceObjects(
                faceVertices As Double(),
                faceIndices As Integer(),
                numberOfFaces As Integer,
                includeNormalsToFaces As Boolean,
                ByRef faces As List(Of Face)) As Boolean

            Dim returnValue As Boolean
            Dim lastFace As Face
            Dim facesList As List(Of Face)
            Dim actualIndex As Integer
            Dim pointsList As List(Of Double)
            Dim newFace As Boolean

            ' Face index related
            Dim firstIndex, currentIndex As Integer

            Dim outerPoints As Double()
            Dim pointsCounter As Integer
            Dim innerPoints As Double()
            Dim innerPointsCounter As Integer

            lastFace = Nothing
            facesList = New List(Of Face)

            ' With numberOfFaces of zero or less, nothing is parsed, faces is left unchanged and
            ' the method returns False.
            If numberOfFaces > 0 Then

                actualIndex = 0

                ' Initialize list of current face points
                pointsList = New List(Of Double)
                newFace = True
                firstIndex = 0

                Do While actualIndex < numberOfFaces

                    ' Polygons are defined with indices to the vertices of the polygon.
                    ' The index list is terminated with a negative number.
                    currentIndex = faceIndices(actualIndex)

                    If currentIndex = -1 Then

                        ' End of the outer boundary, create the face
                        outerPoints = New Double(pointsList.Count - 1) {}

                        pointsCounter = 0
                        Do While pointsCounter < pointsList.Count

                            outerPoints(pointsCounter) = pointsList(pointsCounter)
                            pointsCounter += 1

                        Loop

                        lastFace = New Face(outerPoints, includeNormalsToFaces)
                        facesList.Add(lastFace)

                        newFace = True

                        ' Initialize list of current face points
                        pointsList = New List(Of Double)

                    ElseIf currentIndex = -2 Then

                        ' End of an inner boundary on the face
                        innerPoints = New Double(pointsList.Count - 1) {}

                        innerPointsCounter = 0
                        Do While innerPointsCounter < pointsList.Count

                            innerPoints(innerPointsCounter) = pointsList(innerPointsCounter)
                            innerPointsCounter += 1

                        Loop

                        ' As in the Long overload, a -2 ring met before any -1 loses its points.
                        If lastFace IsNot Nothing Then

                            lastFace.InnerBoundaries.Add(innerPoints)

                        End If

                        newFace = True

                        ' Initialize list of current face points
                        pointsList = New List(Of Double)

                    ElseIf newFace Then

                        ' At start times we don't even have a previous index to compare
                        firstIndex = currentIndex
                        newFace = False

                        ' Current vertex
                        If includeNormalsToFaces Then

                            pointsList.Add(faceVertices(currentIndex * 6))
                            pointsList.Add(faceVertices(currentIndex * 6 + 1))
                            pointsList.Add(faceVertices(currentIndex * 6 + 2))
                            ' Add the normals to the current vertex
                            pointsList.Add(faceVertices(currentIndex * 6 + 3))
                            pointsList.Add(faceVertices(currentIndex * 6 + 4))
                            pointsList.Add(faceVertices(currentIndex * 6 + 5))

                        Else
                            '3D
                            pointsList.Add(faceVertices(currentIndex * 3))
                            pointsList.Add(faceVertices(currentIndex * 3 + 1))
                            pointsList.Add(faceVertices(currentIndex * 3 + 2))

                        End If

                    ElseIf firstIndex <> currentIndex Then

                        ' Current vertex
                        If includeNormalsToFaces Then

                            pointsList.Add(faceVertices(currentIndex * 6))
                            pointsList.Add(faceVertices(currentIndex * 6 + 1))
                            pointsList.Add(faceVertices(currentIndex * 6 + 2))
                            ' Add the normals to the current vertex
                            pointsList.Add(faceVertices(currentIndex * 6 + 3))
                            pointsList.Add(faceVertices(currentIndex * 6 + 4))
                            pointsList.Add(faceVertices(currentIndex * 6 + 5))

                        Else
                            '3D
                            pointsList.Add(faceVertices(currentIndex * 3))
                            pointsList.Add(faceVertices(currentIndex * 3 + 1))
                            pointsList.Add(faceVertices(currentIndex * 3 + 2))

                        End If

                    End If

                    ' Continue with the next index
                    actualIndex += 1

                Loop

            End If

            If facesList.Count > 0 Then

                faces = facesList
                returnValue = True

            Else

                returnValue = False

            End If

            Return returnValue

        End Function

#End Region ' TryGetFaceObjects (Integer indices) 

#Region " TryGetEdges "

        ''' <summary>
        ''' Produces a flat array of vertex index pairs, two entries per edge, linking each index to
        ''' the one after it within a face. Example: faces {0,1,2,-1,3,4,5,-1} yields edges {0,1,
        ''' 1,2, 3,4, 4,5}. No edge joins the last vertex of a face back to its first. edges is
        ''' always assigned, and it is an empty array when no pair is found, in which case the
        ''' method returns False.
        ''' </summary>
        <CLSCompliant(False)>
        Public Shared Function TryGetEdges(
                    faces As Integer(),
                    vertices As Single(),
                    ByRef edges As UInt32()) As Boolean

            Dim returnValue As Boolean
            Dim faceIndex, edgeIndex As Integer

            ' Each edge corresponds to 2 points
            Dim edgePoints As List(Of Tuple(Of UInt32, UInt32))
            Dim index1, index2 As UInt32

            ' Initialize and fill the edge points list
            edgePoints = New List(Of Tuple(Of UInt32, UInt32))

            faceIndex = 0

            ' Stops one short of the end because each step also reads faces(faceIndex + 1).
            Do While faceIndex < faces.Length - 1

                ' A negative next entry ends the current face. Jumping by 2 skips that terminator,
                ' so the following face starts a fresh chain instead of being linked across the
                ' terminator.
                If faces(faceIndex + 1) >= 0 Then

                    index1 = CUInt(faces(faceIndex))
                    index2 = CUInt(faces(faceIndex + 1))

                    edgePoints.Add(New Tuple(Of UInt32, UInt32)(index1, index2))

                Else

                    ' Next face
                    faceIndex += 2

                    Continue Do

                End If

                faceIndex += 1

            Loop

            ' Fill the edges array
            edges = New UInt32(edgePoints.Count * 2 - 1) {}

            ' Pairs are written in list order, so edges(2k) and edges(2k+1) are the two ends of
            ' the k-th pair. For zero pairs the upper bound of -1 above gives an empty array.
            edgeIndex = 0

            For Each t As Tuple(Of UInt32, UInt32) In edgePoints

                edges(edgeIndex) = t.Item1
                edges(edgeIndex + 1) = t.Item2
                edgeIndex += 2

            Next t

            If edgePoints.Count > 0 Then

                returnValue = True

            Else

                returnValue = False

            End If

            Return returnValue

        End Function

#End Region ' TryGetEdges 

#Region " TryGetFootprintPolygon "

        ''' <summary>
        ''' Returns True whenever at least one bottom surface comes back, even if the traced outline
        ''' is empty because too few boundary edges were found. points is left untouched when no
        ''' surface is found.
        ''' </summary>
        Public Function TryGetFootprintPolygon(
            transformed As Boolean,
            geometryName As String,
            ByRef points As List(Of Vertex3D)) As Boolean

            Dim returnValue As Boolean
            Dim bottomSurfaces As List(Of Surface)

            bottomSurfaces = GetBottomMostSurfaces(transformed, geometryName, 10.0, True)

            If bottomSurfaces.Count > 0 Then

                points = GetOuterBoundaryOfSurface(bottomSurfaces)
                returnValue = True

            Else

                returnValue = False

            End If

            Return returnValue

        End Function

        ''' <summary>
        ''' Finds boundary edges by toggling. Each triangle side is added to dangles the first time
        ''' an equal Edge is seen and removed the second time, so sides shared by two triangles drop
        ''' out whenever Edge equality matches them. The remaining edges are then chained end to
        ''' end, starting from the first one, into an ordered list of vertices.
        ''' </summary>
        Public Function GetOuterBoundaryOfSurface(surfaces As List(Of Surface)) As List(Of Vertex3D)

            Dim result As New List(Of Vertex3D)
            ' Holds the edges seen an odd number of times so far. Contains and Remove use Edge's
            ' own equality and scan the whole list on each call.
            Dim dangles As New List(Of Edge)
            Dim commonVertex As Vertex3D
            Dim pointsCount As Integer
            Dim searching As Boolean

            For Each currentSurface As Surface In surfaces
                For Each triangle As Triangle3DWithNormals In currentSurface.Triangles

                    Dim newEdge As New Edge(triangle.Vertex1, triangle.Vertex2)
                    If Not dangles.Contains(newEdge) Then
                        dangles.Add(newEdge)
                    Else
                        dangles.Remove(newEdge)
                    End If
                    newEdge = New Edge(triangle.Vertex2, triangle.Vertex3)
                    If Not dangles.Contains(newEdge) Then
                        dangles.Add(newEdge)
                    Else
                        dangles.Remove(newEdge)
                    End If
                    newEdge = New Edge(triangle.Vertex3, triangle.Vertex1)
                    If Not dangles.Contains(newEdge) Then
                        dangles.Add(newEdge)
                    Else
                        dangles.Remove(newEdge)
                    End If

                Next
            Next

            ' Fewer than three boundary edges cannot close a polygon, so the caller gets an empty
            ' list after the warning.
            If dangles.Count < 3 Then

                Application.ReportWarning(My.Resources.Application_Warning_ArrayLengthShouldBeTriple)

                Return result

            Else

                ' commonVertex is the open end of the chain; each step looks for a remaining edge
                ' that touches it.
                commonVertex = dangles(0).Point2
                ' A closed outline of n edges has n vertices, so the number of boundary edges is
                ' the target point count. Example: triangles (A,B,C) and (A,C,D) leave AB, BC, CD
                ' and DA once the shared diagonal cancels, so pointsCount is 4.
                pointsCount = dangles.Count

                result.Add(dangles(0).Point1)
                result.Add(dangles(0).Point2)
                ' Removing the start edge is needed because its Point2 equals commonVertex, so it
                ' would otherwise match at once and append A again.
                dangles.Remove(dangles(0))

                ' Trace for the square: result starts as A,B with commonVertex B. One pass over BC
                ' and CD appends C, then D, the count reaches 4, and the loop ends with A,B,C,D.
                searching = True

                ' The count is checked between passes and before each append, because one pass
                ' can append several points.
                Do While searching AndAlso result.Count <> pointsCount

                    ' Matches are removed only after the pass, because a List cannot be changed
                    ' while For Each enumerates it. A matched edge lies behind the enumerator, so
                    ' it is not reused within the same pass.
                    Dim toRemove As New List(Of Edge)
                    ' searching stays False when a full pass matches nothing, and that ends the
                    ' loop. If the edges form separate loops sharing no vertex, such as around a
                    ' hole, only the loop holding the first edge is followed, and its start vertex
                    ' is appended again at the end.
                    searching = False

                    For Each danglingEdge As Edge In dangles

                        If result.Count = pointsCount Then Exit For

                        ' Direction does not matter here: a match on either end is accepted, and
                        ' the other end becomes the new open end.
                        If commonVertex = danglingEdge.Point1 Then

                            result.Add(danglingEdge.Point2)
                            commonVertex = danglingEdge.Point2
                            toRemove.Add(danglingEdge)
                            searching = True

                        ElseIf commonVertex = danglingEdge.Point2 Then

                            result.Add(danglingEdge.Point1)
                            commonVertex = danglingEdge.Point1
                            toRemove.Add(danglingEdge)
                            searching = True

                        End If

                    Next

                    For Each e As Edge In toRemove

                        dangles.Remove(e)

                    Next

                Loop

                ' Points come back in chain order. When the edges form a single loop, the start
                ' vertex is not repeated at the end.
                Return result

            End If

        End Function

#End Region ' TryGetFootprintPolygon 

#End Region ' Public methods

    End Class

End Namespace
