Imports Belritro.simplebim.Developer.Core.DataCube.CategoryEnums
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary> Gets the faces of an actor.
    ''' </summary>
    ''' <param name="actor">The actor where the faces are taken from.</param>
    ''' <param name="includeNormalsToFaces">
    ''' <b>True</b> if the normals should be included in the faces.
    ''' </param>
    ''' <param name="faces">
    ''' <b>This list will be replaced with the faces of the actor.</b>
    ''' </param>
    ''' <returns>
    ''' <b>True</b> if faces were created.
    ''' </returns>
    Public Shared Function TryGetFaceObjectsFromActor(
        actor As Actor3D,
        includeNormalsToFaces As Boolean,
        ByRef faces As List(Of Face)) As Boolean

        Dim numberOfFaces As Integer
        Dim listOfFaces As List(Of Face)
        Dim numberOfPoints As Integer

        ' Fills the shared arrays that the next call reads. A stride of 6 per point is then
        ' assumed by passing hasNormals as True.
        actor.FillFaceArraysWithNormals(numberOfPoints, numberOfFaces, MyFaces_TrianglePoints, MyFaces_FaceIndices)

        listOfFaces = New List(Of Face)

        If Not TryGetFaceObjectsFromSharedGeometryArrays(numberOfFaces, True, includeNormalsToFaces, listOfFaces) Then
            Return False
        End If

        faces = listOfFaces
        Return True
    End Function

    Public Shared Function TryGetFaceObjectsFromSharedGeometryArrays(
        numberOfFaces As Integer,
        hasNormals As Boolean,
        includeNormalsToFaces As Boolean,
        ByRef faces As List(Of Face)) As Boolean

        Dim listOfFaces As List(Of Face)
        Dim currentPoints As Face
        Dim currentFaceStartPoint As Integer
        Dim currentPointsListIsPreLoaded As Boolean

        Dim currentFaceIndex As Integer
        Dim currentList As List(Of Double)

        Dim currentPointIndex As Integer
        Dim currentPointIndexValue As Integer

        Dim arrayOfPoints() As Double

        Dim currentOpeningIndexValue As Integer

        Dim arrayOfOpening() As Double

        currentPoints = Nothing
        listOfFaces = New List(Of Face)

        If 0 < numberOfFaces Then
            currentList = New List(Of Double)
            currentPointsListIsPreLoaded = True
            currentFaceStartPoint = 0

            For currentFaceIndex = 0 To numberOfFaces - 1
                ' Each entry is a point index into MyFaces_TrianglePoints, except -1, which closes
                ' the current face's outer boundary, and -2, which closes an opening of the most
                ' recent face. Points after the last marker never become a face or opening.
                currentPointIndex = MyFaces_FaceIndices(currentFaceIndex)

                If currentPointIndex = -1 Then
                    arrayOfPoints = New Double(currentList.Count - 1) {}

                    For currentPointIndexValue = 0 To currentList.Count - 1
                        arrayOfPoints(currentPointIndexValue) = currentList(currentPointIndexValue)
                    Next

                    currentPoints = New Face(arrayOfPoints, includeNormalsToFaces)
                    listOfFaces.Add(currentPoints)

                    ' The next index starts a new loop and becomes its start point.
                    currentPointsListIsPreLoaded = True
                    currentList = New List(Of Double)

                ElseIf currentPointIndex = -2 Then
                    arrayOfOpening = New Double(currentList.Count - 1) {}

                    For currentOpeningIndexValue = 0 To currentList.Count - 1
                        arrayOfOpening(currentOpeningIndexValue) = currentList(currentOpeningIndexValue)
                    Next

                    ' An opening that comes before any -1 marker has no face to belong to and is
                    ' dropped.
                    If currentPoints IsNot Nothing Then
                        currentPoints.InnerBoundaries.Add(arrayOfOpening)
                    End If

                    currentPointsListIsPreLoaded = True
                    currentList = New List(Of Double)

                ElseIf currentPointsListIsPreLoaded Then
                    currentFaceStartPoint = currentPointIndex
                    currentPointsListIsPreLoaded = False

                    If hasNormals Then
                        If includeNormalsToFaces Then
                            ' With normals each point takes 6 doubles and the first three are kept
                            ' as coordinates. For example, index 4 reads elements 24 to 29 here,
                            ' and elements 12 to 14 when there are no normals.
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 0))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 1))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 2))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 3))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 4))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 5))
                        Else
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 0))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 1))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 2))
                        End If
                    Else
                        currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 3 + 0))
                        currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 3 + 1))
                        currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 3 + 2))
                    End If

                ElseIf currentFaceStartPoint <> currentPointIndex Then

                    If hasNormals Then
                        If includeNormalsToFaces Then
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 0))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 1))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 2))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 3))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 4))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 5))
                        Else
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 0))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 1))
                            currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 6 + 2))
                        End If
                    Else
                        currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 3 + 0))
                        currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 3 + 1))
                        currentList.Add(MyFaces_TrianglePoints(currentPointIndex * 3 + 2))
                    End If

                End If
            Next
        End If

        ' Returns False when no -1 marker was seen, and faces is then left unchanged.
        If 0 >= listOfFaces.Count Then
            Return False
        End If

        faces = listOfFaces
        Return True
    End Function

    Public Function TryGetFootprintPolygon(transformed As Boolean, geometryName As String, ByRef points As List(Of Vertex3D)) As Boolean

        Dim surfaces As List(Of Surface)

        surfaces = GetBottomMostSurfaces(transformed, geometryName, 10.0, True)

        If 0 >= surfaces.Count Then
            Return False
        End If

        points = GetOuterBoundaryOfSurface(surfaces)

        Return True
    End Function

    Public Function GetOuterBoundaryOfSurface(surfaces As List(Of Surface)) As List(Of Vertex3D)

        Dim points As New List(Of Vertex3D)
        Dim edges As New List(Of Edge)
        Dim tempVertex As Edge
        Dim numberOfEdges As Integer

        ' Each edge toggles in the list. An edge seen twice is removed, so edges shared by
        ' neighbouring triangles cancel and the boundary edges remain.
        For Each currentSurface As Surface In surfaces
            For Each triangle As Triangle3DWithNormals In currentSurface.Triangles
                tempVertex = New Edge(triangle.Vertex1, triangle.Vertex2)
                If Not edges.Contains(tempVertex) Then
                    edges.Add(tempVertex)
                Else
                    edges.Remove(tempVertex)
                End If
                tempVertex = New Edge(triangle.Vertex2, triangle.Vertex3)
                If Not edges.Contains(tempVertex) Then
                    edges.Add(tempVertex)
                Else
                    edges.Remove(tempVertex)
                End If
                tempVertex = New Edge(triangle.Vertex3, triangle.Vertex1)
                If Not edges.Contains(tempVertex) Then
                    edges.Add(tempVertex)
                Else
                    edges.Remove(tempVertex)
                End If
            Next
        Next


        ' With fewer than 3 edges an empty list is returned, and TryGetFootprintPolygon still
        ' reports True.
        If 3 > edges.Count Then
            Application.ReportWarning("Der Polygonzug aus Surfaces muss mindestens 3 Punkte haben.")
            Return points
        End If

        ' The chain starts with both ends of the first edge and then follows the edges that touch
        ' the last vertex.
        Dim currentVertex As Vertex3D = edges(0).Point2
        numberOfEdges = edges.Count
        points.Add(edges(0).Point1)
        points.Add(edges(0).Point2)
        edges.Remove(edges(0))
        Dim foundMatch As Boolean = True
        Dim workedOnEdge As Edge
        Dim workedOnEdges As List(Of Edge)

        ' Stops when the point count equals the edge count. For a square, 2 points plus 2 more
        ' gives 4, so the closing edge is not used. It also stops when no edge touches the current
        ' vertex, so only the loop through the first edge is followed.
        While foundMatch AndAlso points.Count <> numberOfEdges

            workedOnEdges = New List(Of Edge)
            foundMatch = False
            ' currentVertex moves during this pass, so several edges can be chained in one
            ' iteration.
            For Each currentEdge As Edge In edges
                If currentVertex = currentEdge.Point1 Then
                    points.Add(currentEdge.Point2)
                    currentVertex = currentEdge.Point2
                    workedOnEdges.Add(currentEdge)
                    foundMatch = True
                ElseIf currentVertex = currentEdge.Point2 Then
                    points.Add(currentEdge.Point1)
                    currentVertex = currentEdge.Point1
                    workedOnEdges.Add(currentEdge)
                    foundMatch = True
                End If
            Next

            ' Used edges are removed after the For Each because the list cannot change while it is
            ' being enumerated.
            For Each workedOnEdge In workedOnEdges
                edges.Remove(workedOnEdge)
            Next
        End While

        Return points

    End Function

End Class
End Namespace
