Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace DataModel.Helpers
Partial Public NotInheritable Class ActorHelper

#Region "Methods - Public - Static"

    ''' <summary>
    ''' Arrays are preallocated and capacity is increased as necessary.
    ''' </summary>
    ''' <param name="owlInstance">Specify Geometry owlInstance.</param>
    ''' <param name="includeNormals">Specify whether the vertices should include normals.</param>
    ''' <param name="numberOfVerticesResult">Returns number of vertices.</param>
    ''' <param name="numberOfTriangleIndicesResult">Returns number of triangle indices.</param>
    ''' <param name="numberOfFaceIndicesResult">Returns number of face indices.</param>
    ''' <param name="numberOfConceptualFaceIndicesResult">Returns number of conceptual face indices.</param>
    ''' <param name="verticesResult">Returns vertices. If includeNormals is True then the return array is "x1, y1, z1, nx1, ny1, nz1, x2, y2, z2, nx2, ny2, nz2...".</param>
    ''' <param name="triangleIndicesResult">Returns triangle indices in format "i1, i2, i3, i1, i2, i3, ...".</param>
    ''' <param name="faceIndicesResult">Returns face indices.</param>
    ''' <param name="conceptualFaceIndicesResult">Returns conceptual face indices.</param>
    ''' <returns>True is all ok, otherwise false.</returns>
    Public Shared Overloads Function TryGetGeometryArraysForOwlInstance(owlInstance As Long, includeNormals As Boolean, ByRef numberOfVerticesResult As Integer, ByRef numberOfTriangleIndicesResult As Integer, ByRef numberOfFaceIndicesResult As Integer, ByRef numberOfConceptualFaceIndicesResult As Integer, ByRef verticesResult As Double(), ByRef triangleIndicesResult As Integer(), ByRef faceIndicesResult As Integer(), ByRef conceptualFaceIndicesResult As Integer()) As Boolean

        'Input temporary values
        Dim verticesLenght As Long
        Dim nrOfVertices As Long
        Dim nrOfTriangleIndices As Long
        Dim nrOfFaceIndices As Long
        Dim indiciesLenght As Long
        Dim itemsInVertex As Integer
        Dim vertices As Double()
        Dim triangleIndices As Integer()
        Dim indices As Integer()
        Dim faceIndices As Integer()
        Dim conceptualFaceIndices As Integer()
        Dim GCHandleVert As GCHandle
        Dim GCHandleTria As GCHandle

        'Result array lengths
        Dim faceIndicesResultArrayLenght As Integer
        Dim triangleIndicesResultArrayLenght As Integer

        'Information of each conceptual face
        Dim triaStart As Long
        Dim triaSize As Long
        Dim lineStart As Long
        Dim lineSize As Long
        Dim faceStart As Long
        Dim faceSize As Long
        Dim cfStart As Long
        Dim cfSize As Long

        'Offsets to the index array
        Dim triaOffset As Integer
        Dim faceOffset As Integer
        Dim cfOffset As Integer

        'Capacities of the arrays
        Dim faceIndicesCapacity As Integer
        Dim triangleIndicesCapacity As Integer
        Dim indicesCapacity As Integer

        'Offsets to the result arrays
        Dim offsetFace As Integer
        Dim offsetTria As Integer
        Dim offsetConceptualFace As Integer

        'Help variables for the loop
        Dim conceptualFaceNr As Long
        Dim i As Integer
        Dim previousIndex As Integer
        Dim isFirst As Boolean
        Dim index As Integer

        verticesLenght = 0
        nrOfVertices = 0
        nrOfTriangleIndices = 0
        nrOfFaceIndices = 0

        GeometryKernel.CalculateInstance(owlInstance, nrOfVertices, nrOfTriangleIndices, nrOfFaceIndices)

        ' The ByRef results are left untouched on this early False return.
        If nrOfVertices = 0 Then
            Return False
        End If

        If nrOfTriangleIndices = 0 Then
            Return False
        End If

        'Step 1 -> Create the instance geometry input arrays
        '-----------------------------------------------------

        itemsInVertex = 3
        ' Each vertex is x, y, z, optionally followed by nx, ny, nz.
        If includeNormals = True Then
            itemsInVertex = 6
        End If

        ' The size depends on the vertex layout: 100 vertices with normals need 100 * 6 = 600
        ' doubles. CInt throws on counts beyond Int32.
        vertices = New Double(CInt(nrOfVertices) * itemsInVertex - 1) {}
        triangleIndices = New Integer(CInt(nrOfTriangleIndices) - 1) {}
        indices = New Integer(CInt(nrOfTriangleIndices) - 1) {}
        faceIndices = New Integer(CInt(nrOfTriangleIndices) - 1) {}
        conceptualFaceIndices = New Integer(CInt(nrOfTriangleIndices) - 1) {}

        ' Pinning keeps both arrays from moving while their native addresses are handed to the
        ' kernel below.
        GCHandleVert = GCHandle.Alloc(vertices, GCHandleType.Pinned)
        ' The kernel's whole index buffer goes into indices; triangleIndices and faceIndices only
        ' receive per-face slices copied out of it later.
        GCHandleTria = GCHandle.Alloc(indices, GCHandleType.Pinned)

        'Push to Instance Geometry
        GeometryKernel.UpdateInstanceVertexBuffer(owlInstance, GCHandleVert.AddrOfPinnedObject())
        GeometryKernel.UpdateInstanceIndexBuffer(owlInstance, GCHandleTria.AddrOfPinnedObject())

        GCHandleVert.Free()
        GCHandleTria.Free()

        ' Convert.ToInt32 throws OverflowException if a kernel count exceeds Int32.MaxValue.
        indiciesLenght = Convert.ToInt32(nrOfTriangleIndices)
        verticesLenght = Convert.ToInt32(nrOfVertices)

        'Step 2 -> Initialize variables
        '------------------------------
        faceIndicesResultArrayLenght = 0
        triaStart = 0
        triaOffset = 0
        triaSize = 0
        faceStart = 0
        faceOffset = 0
        faceSize = 0
        faceIndicesCapacity = 0
        triangleIndicesCapacity = 0
        indicesCapacity = 0
        offsetFace = 0
        offsetTria = 0
        triangleIndicesResultArrayLenght = 0
        cfSize = 0
        cfStart = 0
        cfOffset = 0
        offsetConceptualFace = 0
        lineStart = 0
        lineSize = 0

        faceIndicesCapacity = faceIndices.Length
        triangleIndicesCapacity = triangleIndices.Length
        indicesCapacity = indices.Length

        'Step 3 -> Loop through the conceptual faces
        '-------------------------------------------
        For conceptualFaceNr = 0 To GeometryKernel.GetConceptualFaceCnt(owlInstance) - 1

            'Get the conceptual face information
            GeometryKernel.GetConceptualFaceEx(owlInstance, conceptualFaceNr, triaStart, triaSize, lineStart, lineSize, 0, 0, faceStart, faceSize, cfStart, cfSize)

            i = 0

            'Increase the capacity of the arrays as necessary
            faceIndicesResultArrayLenght = faceIndicesResultArrayLenght + CInt(faceSize)
            triangleIndicesResultArrayLenght = triangleIndicesResultArrayLenght + CInt(triaSize)

            If faceIndicesCapacity < faceIndicesResultArrayLenght Then
                ' ReDim takes an upper bound, so a required 1200 gives 2201 elements. The 1000 of
                ' headroom avoids resizing for every face, and Preserve keeps the indices already
                ' copied.
                ReDim Preserve faceIndices(faceIndicesResultArrayLenght + 1000)
                faceIndicesCapacity = faceIndices.Length
            End If

            If triangleIndicesCapacity < triangleIndicesResultArrayLenght Then
                ReDim Preserve triangleIndices(triangleIndicesResultArrayLenght + 1000)
                triangleIndicesCapacity = triangleIndices.Length
            End If

            ' The running offsetTria is compared here, while the read below uses triaStart, which
            ' is an absolute position in indices.
            If indicesCapacity < offsetTria + triaSize Then
                ReDim Preserve indices(CInt(offsetTria + triaSize + 1000))
                indicesCapacity = indices.Length
            End If

            'Create the triangles
            '--------------------
            triaOffset = CInt(triaStart)
            Do While i < triaSize
                ' triaStart points into the shared indices buffer; offsetTria keeps counting
                ' across all faces, so the triangles of every face end up contiguous in the
                ' result.
                triangleIndices(offsetTria) = indices(triaOffset + i)
                i = i + 1
                offsetTria = offsetTria + 1
            Loop

            'Create the faces
            '----------------
            faceOffset = CInt(faceStart)
            i = 0
            Do While i < faceSize
                faceIndices(offsetFace) = indices(faceOffset + i)
                offsetFace = offsetFace + 1
                i = i + 1
            Loop

            'Create the conceptual faces
            '---------------------------
            i = 0
            cfOffset = CInt(cfStart)
            previousIndex = 0
            isFirst = True
            previousIndex = indices(cfOffset)

            ' A conceptual face whose first index is negative contributes nothing.
            If previousIndex >= 0 Then
                Do While i < cfSize
                    index = indices(cfOffset + i)

                    ' The first index is always copied. A single negative value is kept as a
                    ' separator, and a second negative straight after one ends this face's copy.
                    If isFirst = True Then
                        isFirst = False
                    ElseIf previousIndex < 0 Then
                        If index < 0 Then
                            Exit Do
                        End If
                    End If

                    conceptualFaceIndices(offsetConceptualFace) = index
                    offsetConceptualFace = offsetConceptualFace + 1
                    previousIndex = index
                    i = i + 1
                Loop
            End If

        Next

        'Handle results
        '--------------
        numberOfVerticesResult = Convert.ToInt32(verticesLenght)
        ' The arrays can be longer than these counts because of the headroom, so callers must read
        ' only up to the returned counts.
        numberOfTriangleIndicesResult = offsetTria
        numberOfFaceIndicesResult = offsetFace
        numberOfConceptualFaceIndicesResult = offsetConceptualFace
        verticesResult = vertices
        triangleIndicesResult = triangleIndices
        faceIndicesResult = faceIndices
        conceptualFaceIndicesResult = conceptualFaceIndices

        Return True
    End Function

#End Region

End Class
End Namespace
