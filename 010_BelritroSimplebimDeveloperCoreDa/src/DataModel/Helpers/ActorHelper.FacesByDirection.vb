' Turns the index and vertex arrays held in SharedGeometryArrays into Face objects with optional
' openings, picks an actor's surfaces whose normals match a set of directions, and wraps geometry
' kernel boolean operations. CreateFacesFromGeometryArrays is shared and reads only the shared
' arrays, so those must be filled before it is called. GetFacesByDirections reads surfaces from
' the mFaceSearchActor field, which has to be assigned first, and compares normals either by exact
' dictionary lookup or through areNormalsEquivalent. The two boolean helpers build the same kernel
' instance from two operands and an operation type; one measures it and then removes it, the other
' hands it to the caller.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

    ''' <summary>
    ''' Actor whose surfaces GetFacesByDirections searches; it is read there without a null check,
    ''' so it must be set before that method runs.
    ''' </summary>
    Private mFaceSearchActor As Actor3D

#Region "Public methods"

    ''' <summary>
    ''' Builds faces from the shared geometry arrays. Index -1 closes the outer boundary of a face,
    ''' index -2 closes an inner boundary (opening) of the last created face.
    ''' </summary>
    ''' <param name="numberOfFaces">Number of indices to read.</param>
    ''' <param name="hasNormals">Vertices in the shared array contain normals.</param>
    ''' <param name="includeNormals">Normals should be copied to the faces.</param>
    ''' <returns>List of faces.</returns>
    Public Shared Function CreateFacesFromGeometryArrays(numberOfFaces As Integer, hasNormals As Boolean, includeNormals As Boolean) As List(Of Face)
        Dim currentFace As Face = Nothing
        Dim faces As New List(Of Face)
        Dim coordinates As New List(Of Double)
        Dim firstIndex As Long = 0
        Dim isFirst As Boolean = True
        ' Number of doubles per vertex in InstanceVertices: six when normals follow the x, y, z
        ' position, otherwise three, so vertex n starts at n * stride.
        Dim stride As Integer = 6
        If hasNormals Then
            stride = 6
        Else
            stride = 3
        End If

        ' numberOfFaces counts index entries, markers included. Example with stride 3: indices 0,
        ' 1, 2, 0, -1 collect vertices 0, 1 and 2 into nine doubles, skip the repeated 0 and close
        ' one face at -1.
        For i As Integer = 0 To numberOfFaces - 1
            Dim index As Integer = SharedGeometryArrays.InstanceFacesInteger()(i)
            ' Outer-boundary marker: the collected coordinates are copied into an array that
            ' becomes a new face, and that face becomes the target for any inner boundaries that
            ' follow.
            If index = -1 Then
                Dim outerBoundary(coordinates.Count - 1) As Double
                For j As Integer = 0 To coordinates.Count - 1
                    outerBoundary(j) = coordinates(j)
                Next
                currentFace = New Face(outerBoundary, includeNormals)
                faces.Add(currentFace)
                ' A fresh list and a reset isFirst start the next loop, so its first vertex is
                ' recorded again as firstIndex.
                coordinates = New List(Of Double)
                isFirst = True
            ElseIf index = -2 Then
                Dim innerBoundary(coordinates.Count - 1) As Double
                For j As Integer = 0 To coordinates.Count - 1
                    innerBoundary(j) = coordinates(j)
                Next
                ' An inner boundary that arrives before any face has been closed has no face to
                ' attach to and is dropped.
                If currentFace IsNot Nothing Then
                    currentFace.InnerBoundaries.Add(innerBoundary)
                End If
                coordinates = New List(Of Double)
                isFirst = True
            ElseIf isFirst Then
                isFirst = False
                firstIndex = index
                coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride))
                coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 1))
                coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 2))
                If includeNormals Then
                    coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 3))
                    coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 4))
                    coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 5))
                End If
            ElseIf firstIndex <> index Then
                coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride))
                coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 1))
                coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 2))
                If includeNormals Then
                    coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 3))
                    coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 4))
                    coordinates.Add(SharedGeometryArrays.InstanceVertices()(index * stride + 5))
                End If
            End If
        Next

        Return faces
    End Function

#End Region

#Region "Private methods"

    ''' <summary>
    ''' Returns list of faces of the Actor whose normals match input directions. The comparison
    ''' of directions depends on tolerances and the includeUndercuts flag.
    ''' </summary>
    ''' <param name="directions">Set of directions.</param>
    ''' <param name="tolerances">Tolerances for comparing of directions</param>
    ''' <param name="includeUndercuts">Undercut faces should be included or excluded from parsing of directions.</param>
    ''' <param name="includeBottom">Passed to the surface query of the Actor.</param>
    ''' <param name="commaSeparatedProperties">Comma separated property names passed to the surface query of the Actor.</param>
    ''' <returns>List of faces.</returns>
    Private Function GetFacesByDirections(directions As Dictionary(Of VertexNormal3D, Boolean), tolerances() As Double, includeUndercuts As Boolean, includeBottom As Boolean, commaSeparatedProperties As String) As List(Of Surface)
        Dim faces As New List(Of Surface)
        ' includeBottom and commaSeparatedProperties only shape this query; the rest of the method
        ' works on the surfaces it returns.
        Dim partFacesMain As List(Of Surface) = mFaceSearchActor.GetSurfaces(includeBottom, commaSeparatedProperties)

        For Each partFaceMain As Surface In partFacesMain
            Dim partFaceMainNormals As Dictionary(Of VertexNormal3D, Surface.NormalCount) =
            partFaceMain.GetNormals ' the normal and the number of edges it is found on 

            ' Without undercuts, a face qualifies when any normal shared by at least three of its
            ' edges matches a direction. Normals found on fewer edges are ignored, so a face whose
            ' normals all lie on two or fewer edges is never returned.
            If includeUndercuts = False Then
                'Check, if at least one direction condition is satisfied
                Dim directionConditionIsSatisfied As Boolean = False
                If partFaceMainNormals.Count > 0 Then
                    For Each normal In partFaceMainNormals.Keys
                        'Checking normals that are found in at least 3 edges of the face.
                        If partFaceMainNormals.Item(normal).Count > 2 Then
                            ' With no tolerances the match is a key lookup in directions, which
                            ' relies on VertexNormal3D equality. Only the keys of directions are
                            ' used; its Boolean values are never read.
                            If tolerances Is Nothing Then
                                If directions.ContainsKey(normal) Then
                                    directionConditionIsSatisfied = True
                                End If
                            Else
                                For Each direction As VertexNormal3D In directions.Keys
                                    If areNormalsEquivalent(direction, normal, tolerances) = True Then
                                        directionConditionIsSatisfied = True
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Stops scanning this face's normals once one matches, so each face is
                            ' added at most once.
                            If directionConditionIsSatisfied = True Then Exit For
                        End If
                    Next
                End If
                If directionConditionIsSatisfied = True Then
                    faces.Add(partFaceMain)
                End If
            Else
                Dim dirChk As VertexNormal3D = New VertexNormal3D
                ' With undercuts allowed, only the first normal in the dictionary's order is
                ' tested, and its edge count is not checked.
                dirChk = partFaceMainNormals.First.Key
                If tolerances Is Nothing Then
                    If directions.ContainsKey(dirChk) Then
                        faces.Add(partFaceMain)
                    End If
                Else
                    For Each direction As VertexNormal3D In directions.Keys
                        If areNormalsEquivalent(direction, dirChk, tolerances) = True Then
                            faces.Add(partFaceMain)
                            Exit For
                        End If
                    Next
                End If
            End If

        Next

        Return faces
    End Function

    ''' <summary>
    ''' Compare if normals of two surfaces are equivalent within given tolerances.
    ''' </summary>
    ''' <param name="v1"></param>
    ''' <param name="v2"></param>
    ''' <param name="tolerances"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function areNormalsEquivalent(v1 As VertexNormal3D, v2 As VertexNormal3D, tolerances() As Double) As Boolean

        ' Each axis is compared separately against its own tolerance, so tolerances needs at least
        ' three entries. Example: (0, 0, 1) against (0.01, 0, 0.999) with tolerances of 0.02 each
        ' gives differences of 0.01, 0 and 0.001, all within range, so the result is True.
        If System.Math.Abs(v1.Xn - v2.Xn) <= tolerances(0) Then
            If System.Math.Abs(v1.Yn - v2.Yn) <= tolerances(1) Then
                If System.Math.Abs(v1.Zn - v2.Zn) <= tolerances(2) Then
                    Return True
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns True only when, on every axis, the absolute difference of the two normal components
    ''' is greater than that axis's tolerance and at most 1.
    ''' </summary>
    Private Function IsPerpendicular(v1 As VertexNormal3D, v2 As VertexNormal3D, tolerances() As Double) As Boolean

        If System.Math.Abs(v1.Xn - v2.Xn) <= 1 Then
            If System.Math.Abs(v1.Xn - v2.Xn) > tolerances(0) Then
                If System.Math.Abs(v1.Yn - v2.Yn) <= 1 Then
                    If System.Math.Abs(v1.Yn - v2.Yn) > tolerances(1) Then
                        If System.Math.Abs(v1.Zn - v2.Zn) <= 1 Then
                            If System.Math.Abs(v1.Zn - v2.Zn) > tolerances(2) Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    Private Shared Function EvaluateBooleanOperation(model As Long, firstOperand As Long, secondOperand As Long, operationType As BooleanOperationType, getFaces As Boolean, getVolume As Boolean, getArea As Boolean, ByRef volume As Double, ByRef area As Double, ByRef vertexCount As Integer, ByRef indexCount As Integer, ByRef faceCount As Integer, ByRef vertices As Double(), ByRef indices As Integer(), ByRef faceIndices As Integer()) As Boolean
        ' Builds a kernel instance of the boolean class, sets the two operands as one-element
        ' object properties and the operation type as a data property. The class and property
        ' handles are looked up by name in model.
        Dim classId As Long = GeometryKernel.GetClassByName(model, ToKernelName(""))
        Dim firstObjectProperty As Long = GeometryKernel.GetPropertyByName(model, ToKernelName(""))
        Dim secondObjectProperty As Long = GeometryKernel.GetPropertyByName(model, ToKernelName(""))
        Dim typeProperty As Long = GeometryKernel.GetPropertyByName(model, ToKernelName(""))
        Dim instance As Long = GeometryKernel.CreateInstance(classId, String.Empty)

        Dim firstOperands(0) As Long
        firstOperands(0) = firstOperand
        Dim secondOperands(0) As Long
        secondOperands(0) = secondOperand
        GeometryKernel.SetObjectTypeProperty(instance, firstObjectProperty, firstOperands, 1L)
        GeometryKernel.SetObjectTypeProperty(instance, secondObjectProperty, secondOperands, 1L)
        GeometryKernel.SetDataTypeProperty(instance, typeProperty, ToKernelValue(CLng(operationType)), 1L)

        ' The counts stay zero unless faces are requested. The ByRef outputs are written only for
        ' the flags that are set, so the other arguments keep the caller's values.
        Dim vertexTotal As Integer = 0
        Dim indexTotal As Integer = 0
        Dim faceTotal As Integer = 0
        If getFaces Then
            ' If the face triangulation fails, the temporary instance is removed and False is
            ' returned before area or volume are measured.
            If Not TryGetFaces(instance, model, True, vertexTotal, indexTotal, faceTotal) Then
                If instance <> 0 Then
                    RemoveInstance(instance)
                End If
                Return False
            End If
            indexCount = indexTotal
            vertexCount = vertexTotal
            faceCount = faceTotal
        End If
        If getArea Then
            area = GeometryKernel.GetArea(instance, IntPtr.Zero, IntPtr.Zero)
        End If
        If getVolume Then
            volume = GeometryKernel.GetVolume(instance, IntPtr.Zero, IntPtr.Zero)
        End If
        ' The instance exists only for this measurement, so it is removed on success as well.
        If instance <> 0 Then
            RemoveInstance(instance)
        End If
        Return True
    End Function

    Private Shared Function CreateBooleanOperation(model As Long, firstOperand As Long, secondOperand As Long, operationType As BooleanOperationType, getVolume As Boolean, getArea As Boolean, ByRef volume As Double, ByRef area As Double, ByRef operation As Long) As Boolean
        ' Same setup as EvaluateBooleanOperation, but here the instance is kept rather than
        ' removed.
        Dim classId As Long = GeometryKernel.GetClassByName(model, ToKernelName(""))
        Dim firstObjectProperty As Long = GeometryKernel.GetPropertyByName(model, ToKernelName(""))
        Dim secondObjectProperty As Long = GeometryKernel.GetPropertyByName(model, ToKernelName(""))
        Dim typeProperty As Long = GeometryKernel.GetPropertyByName(model, ToKernelName(""))
        Dim instance As Long = GeometryKernel.CreateInstance(classId, String.Empty)

        Dim firstOperands(0) As Long
        firstOperands(0) = firstOperand
        Dim secondOperands(0) As Long
        secondOperands(0) = secondOperand
        GeometryKernel.SetObjectTypeProperty(instance, firstObjectProperty, firstOperands, 1L)
        GeometryKernel.SetObjectTypeProperty(instance, secondObjectProperty, secondOperands, 1L)
        GeometryKernel.SetDataTypeProperty(instance, typeProperty, ToKernelValue(CLng(operationType)), 1L)

        ' A zero handle reports failure. Otherwise the instance goes back through operation, and
        ' the caller becomes responsible for removing it, for example through RemoveInstance.
        If instance = 0 Then
            Return False
        End If
        operation = instance
        Return True
    End Function



#End Region

End Class
End Namespace
