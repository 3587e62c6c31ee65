Imports Belritro.simplebim.Developer.Core.DataCube.CategoryEnums
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper


    ''' <summary>
    ''' Walks numberOfFaces entries of MyFaces_FaceIndices and turns them into faces. Coordinates
    ''' are copied from MyFaces_TrianglePoints into the current loop, and each marker ends that
    ''' loop. numberOfFaces counts index entries read, not faces built.
    ''' </summary>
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

        ' A count of zero or less skips the walk, so the method returns False.
        If 0 < numberOfFaces Then
            currentList = New List(Of Double)
            ' True means the next ordinary index is the first point of a new loop.
            currentPointsListIsPreLoaded = True
            currentFaceStartPoint = 0

            For currentFaceIndex = 0 To numberOfFaces - 1
                ' Each entry is a point index into MyFaces_TrianglePoints, except -1, which closes
                ' the current face's outer boundary, and -2, which closes an opening of the most
                ' recent face. Points after the last marker never become a face or opening.
                currentPointIndex = MyFaces_FaceIndices(currentFaceIndex)

                If currentPointIndex = -1 Then
                    ' The loop's coordinates are copied into a flat array of 3 or 6 doubles per
                    ' point, in index order.
                    arrayOfPoints = New Double(currentList.Count - 1) {}

                    For currentPointIndexValue = 0 To currentList.Count - 1
                        arrayOfPoints(currentPointIndexValue) = currentList(currentPointIndexValue)
                    Next

                    ' The same includeNormalsToFaces flag that chose 3 or 6 doubles per point is
                    ' passed to the face, so the face is given the layout of its array.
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

                    ' After an opening closes, the next index starts another loop, which can be a
                    ' further opening or the next face.
                    currentPointsListIsPreLoaded = True
                    currentList = New List(Of Double)

                ElseIf currentPointsListIsPreLoaded Then
                    ' The first index of a loop is remembered so that a later repeat of it can be
                    ' skipped.
                    currentFaceStartPoint = currentPointIndex
                    currentPointsListIsPreLoaded = False

                    ' The source stride depends on hasNormals, and the number of doubles copied
                    ' depends on includeNormalsToFaces. When hasNormals is False,
                    ' includeNormalsToFaces has no effect here and 3 doubles are copied.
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

                    ' Copies the point with the same stride rules as the first point of the loop.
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

        ' The caller's list is replaced by the new one and is not appended to.
        faces = listOfFaces
        Return True
    End Function



End Class
End Namespace
