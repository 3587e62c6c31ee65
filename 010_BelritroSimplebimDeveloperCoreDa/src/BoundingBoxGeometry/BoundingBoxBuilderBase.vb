' Builds and stores triangle geometry that arrives in several forms: enumerables of triangles with
' or without normals, and flat indexed vertex arrays holding 3 or 6 doubles per vertex. Each Build
' method first settles the axis-aligned bounds and a geometry hash, either computed from the data
' or taken from the caller, and then passes the raw data to an abstract Write method that a
' subclass implements for storage. The computing paths also record the triangle count. The other
' counts, phase and reference count are plain fields that are exposed through getters and setters.
' ReadValue and WriteValue encode one integer in 1, 2 or 4 bytes, chosen by an ElementKind.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.BoundingBoxGeometry
    Partial Friend MustInherit Class BoundingBoxBuilderBase
        Implements BoundingBoxGeometry.IBoundingBoxBuilder

        ' The state the members below read and set, declared in no piece (written from their uses): phase, reference count,
        ' bounds, geometry hash and the counts the Set*/Get* pairs below give access to.
        Private mPhase As Integer
        ''' <summary>
        ''' Retain and Release change this count by one and nothing else. No code here acts when it
        ''' reaches zero or goes below it.
        ''' </summary>
        Private mRefCount As Integer
        ''' <summary>
        ''' Every Build method and ComputeFromCollections overwrite this box. Before the first of
        ''' them runs, GetBounds returns the field's initial value.
        ''' </summary>
        Private mBounds As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox
        ''' <summary>
        ''' Stays -1 until a Build method or ComputeFromCollections runs. The forms that take a
        ''' caller's hash store it unchanged, so the value is only as meaningful as the caller's.
        ''' </summary>
        Private mGeometryHash As Long
        ''' <summary>
        ''' The computing paths set this from their own triangle pass. The forms that take
        ''' caller-supplied bounds leave it untouched.
        ''' </summary>
        Private mTriangleCount As Integer
        Private mVertexCount As Integer
        Private mEdgeCount As Integer
        ''' <summary>
        ''' This count and the other vertex, edge and skipped counts change only through the
        ''' protected setters. Nothing in this class calls those setters, so the counts hold
        ''' whatever a subclass wrote, or zero.
        ''' </summary>
        Private mUniqueVertexCount As Integer
        Private mSkippedCount As Integer

        ' The obfuscator's per-instance constructor hook, defined nowhere; nothing in the part says what it does, so it does nothing.
        Private Shared Sub lW66cGHwcZF186E34xVP(ByVal instance As Object)
        End Sub

        ''' <summary>
        ''' Protected because the class is MustInherit, so only subclasses construct it.
        ''' </summary>
        Protected Sub New()
            lW66cGHwcZF186E34xVP(Me)
            ' The hash value of the triangle data; it is calculated when the data is passed in from a triangle collection or array.
            Me.mGeometryHash = -1
        End Sub

        Friend Function GetPhase() As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.GetPhase
            Return Me.mPhase
        End Function

        Friend Sub SetPhase(ByVal value As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.SetPhase
            Me.mPhase = value
        End Sub

        Friend Function GetRefCount() As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.GetRefCount
            Return Me.mRefCount
        End Function

        ''' <summary>
        ''' A plain increment with no interlocking. Concurrent Retain and Release calls on one
        ''' instance can lose updates.
        ''' </summary>
        Friend Sub Retain() Implements BoundingBoxGeometry.IBoundingBoxBuilder.Retain
            Me.mRefCount += 1
        End Sub

        Friend Sub Release() Implements BoundingBoxGeometry.IBoundingBoxBuilder.Release
            Me.mRefCount -= 1
        End Sub

        Friend Function GetBounds() As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox Implements BoundingBoxGeometry.IBoundingBoxBuilder.GetBounds
            Return Me.mBounds
        End Function

        ''' <summary>
        ''' Builds a new six-element array on each call, mins first and then maxes. For a box from
        ''' (0,-1,2) to (3,4,5), the array is {0,-1,2,3,4,5}.
        ''' </summary>
        Friend Function GetBoundsArray() As Double() Implements BoundingBoxGeometry.IBoundingBoxBuilder.GetBoundsArray
            Return {Me.mBounds.XMin, Me.mBounds.YMin, Me.mBounds.ZMin, Me.mBounds.XMax, Me.mBounds.YMax, Me.mBounds.ZMax}
        End Function

        ''' <summary>
        ''' Walks the triangles once and widens a min/max box over all three vertices of each
        ''' triangle. It then stores the box and sets the triangle count from the number of
        ''' triangles actually enumerated, not from any count the caller passed.
        ''' </summary>
        Protected Sub ComputeBounds(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D))
            Dim x1 As Double
            Dim y1 As Double
            Dim z1 As Double
            Dim x2 As Double
            Dim y2 As Double
            Dim z2 As Double
            Dim t1 As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D
            ' The first vertex seeds both corners, so the min corner never exceeds the max corner.
            ' With no triangles the loop never runs, and the box is all zeros with a count of 0.
            Dim isFirst As Boolean = True
            Dim i As Integer = 0
            For Each t1 In triangles
                i += 1
                If isFirst Then
                    x1 = t1.Vertex1.X
                    y1 = t1.Vertex1.Y
                    z1 = t1.Vertex1.Z

                    x2 = t1.Vertex1.X
                    y2 = t1.Vertex1.Y
                    z2 = t1.Vertex1.Z

                    isFirst = False
                Else
                    ' Vertex1 of the first triangle already seeded the box, so only later
                    ' triangles' Vertex1 goes through AdjustBounds.
                    AdjustBounds(x1, y1, z1, x2, y2, z2, t1.Vertex1.X, t1.Vertex1.Y, t1.Vertex1.Z)
                End If

                AdjustBounds(x1, y1, z1, x2, y2, z2, t1.Vertex2.X, t1.Vertex2.Y, t1.Vertex2.Z)
                AdjustBounds(x1, y1, z1, x2, y2, z2, t1.Vertex3.X, t1.Vertex3.Y, t1.Vertex3.Z)
            Next
            Me.mBounds = New Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox(x1, y1, z1, x2, y2, z2)
            ' i counts loop passes, one per triangle, so a sequence of 5 triangles stores 5
            ' whatever the caller's count argument says.
            SetTriangleCount(i)
        End Sub

        ''' <summary>
        ''' The same pass as ComputeBounds, over triangles that carry normals. Only the vertex
        ''' positions affect the box, and the normals are ignored.
        ''' </summary>
        Private Sub ComputeBoundsWithNormals(ByVal trianglesWithNormals As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals))
            Dim x1 As Double
            Dim y1 As Double
            Dim z1 As Double
            Dim x2 As Double
            Dim y2 As Double
            Dim z2 As Double
            Dim t1 As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals
            Dim isFirst As Boolean = True
            Dim i As Integer = 0
            For Each t1 In trianglesWithNormals
                i += 1
                If isFirst Then
                    x1 = t1.Vertex1.X
                    y1 = t1.Vertex1.Y
                    z1 = t1.Vertex1.Z

                    x2 = t1.Vertex1.X
                    y2 = t1.Vertex1.Y
                    z2 = t1.Vertex1.Z

                    isFirst = False
                Else
                    AdjustBounds(x1, y1, z1, x2, y2, z2, t1.Vertex1.X, t1.Vertex1.Y, t1.Vertex1.Z)
                End If

                AdjustBounds(x1, y1, z1, x2, y2, z2, t1.Vertex2.X, t1.Vertex2.Y, t1.Vertex2.Z)
                AdjustBounds(x1, y1, z1, x2, y2, z2, t1.Vertex3.X, t1.Vertex3.Y, t1.Vertex3.Z)
            Next
            Me.mBounds = New Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox(x1, y1, z1, x2, y2, z2)
            SetTriangleCount(i)
        End Sub

        ''' <summary>
        ''' Reads vertex positions through an index array: each triangle takes three consecutive
        ''' indices, and each index points to three consecutive doubles. indexArray must hold at
        ''' least numTriangles*3 entries, and every index times 3 plus 2 must be inside
        ''' vertConnectivityArray. Otherwise an IndexOutOfRangeException is thrown.
        ''' </summary>
        Private Sub ComputeBoundsFromIndexed(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numTriangles As Integer)
            Dim x1 As Double
            Dim y1 As Double
            Dim z1 As Double
            Dim x2 As Double
            Dim y2 As Double
            Dim z2 As Double
            Dim isFirst As Boolean = True
            Dim i As Integer
            Dim j As Integer
            Dim tStart As Integer
            ' With numTriangles of 0 or less, lastTriangle is negative and the loop body never
            ' runs. The box stays all zeros.
            Dim lastTriangle As Integer = numTriangles - 1
            For i = 0 To lastTriangle
                For j = 0 To 2
                    ' Example: the index value 4 reads x, y and z from positions 12, 13 and 14. A
                    ' vertex shared by several triangles is simply visited once per use.
                    tStart = (indexArray(i * 3 + j)) * 3
                    If isFirst Then
                        x1 = vertConnectivityArray(tStart + 0)
                        y1 = vertConnectivityArray(tStart + 1)
                        z1 = vertConnectivityArray(tStart + 2)
                        x2 = vertConnectivityArray(tStart + 0)
                        y2 = vertConnectivityArray(tStart + 1)
                        z2 = vertConnectivityArray(tStart + 2)
                        isFirst = False
                    Else
                        AdjustBounds(x1, y1, z1, x2, y2, z2, vertConnectivityArray(tStart + 0), vertConnectivityArray(tStart + 1), vertConnectivityArray(tStart + 2))
                    End If
                Next
            Next

            Me.mBounds = New Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox(x1, y1, z1, x2, y2, z2)
            ' Unlike the enumerable paths, the count stored here is the caller's numTriangles and
            ' is not counted by the loop.
            SetTriangleCount(numTriangles)
        End Sub

        ''' <summary>
        ''' The same as ComputeBoundsFromIndexed, except that each vertex spans six doubles. Only
        ''' the first three, the position, feed the box.
        ''' </summary>
        Private Sub ComputeBoundsFromIndexedStride6(ByVal vertConnectivityAndNormalsArray() As Double, ByVal indexArray() As Integer, ByVal numTriangles As Integer)
            ' each vertex in the convention has 6 entries: xyz, normals
            Dim x1 As Double
            Dim y1 As Double
            Dim z1 As Double
            Dim x2 As Double
            Dim y2 As Double
            Dim z2 As Double
            Dim isFirst As Boolean = True
            Dim i As Integer
            Dim j As Integer
            Dim vStart As Integer
            Dim lastTriangle As Integer = numTriangles - 1
            For i = 0 To lastTriangle
                For j = 0 To 2
                    ' Example: the index value 4 starts at position 24, so x, y and z come from 24
                    ' to 26. Positions 27 to 29 are skipped.
                    vStart = (indexArray(i * 3 + j)) * 6
                    If isFirst Then
                        x1 = vertConnectivityAndNormalsArray(vStart + 0)
                        y1 = vertConnectivityAndNormalsArray(vStart + 1)
                        z1 = vertConnectivityAndNormalsArray(vStart + 2)
                        x2 = vertConnectivityAndNormalsArray(vStart + 0)
                        y2 = vertConnectivityAndNormalsArray(vStart + 1)
                        z2 = vertConnectivityAndNormalsArray(vStart + 2)
                        isFirst = False
                    Else
                        AdjustBounds(x1, y1, z1, x2, y2, z2, vertConnectivityAndNormalsArray(vStart + 0), vertConnectivityAndNormalsArray(vStart + 1), vertConnectivityAndNormalsArray(vStart + 2))
                    End If
                Next
            Next

            Me.mBounds = New Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox(x1, y1, z1, x2, y2, z2)
            SetTriangleCount(numTriangles)
        End Sub

        ''' <summary>
        ''' Widens the running box in place to contain the point (hx,hy,hz). Each axis is handled
        ''' independently, and a point can only lower a min or raise a max. Example: box
        ''' (0,0,0)-(1,1,1) and point (2,-1,0.5) give (0,-1,0)-(2,1,1). A NaN coordinate fails both
        ''' comparisons and never enters the box.
        ''' </summary>
        Private Sub AdjustBounds(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByVal hx As Double, ByVal hy As Double, ByVal hz As Double)
            If x1 > hx Then x1 = hx
            If y1 > hy Then y1 = hy
            If z1 > hz Then z1 = hz
            If x2 < hx Then x2 = hx
            If y2 < hy Then y2 = hy
            If z2 < hz Then z2 = hz
        End Sub

        ''' <summary>
        ''' The enumerable is walked three times: bounds, hash, then WriteTriangles. It must yield the
        ''' same sequence on every pass. A one-shot sequence would leave the later passes empty.
        ''' </summary>
        Friend Sub BuildFromTriangles(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), ByVal triangleCount As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromTriangles
            ' The triangleCount argument goes only to WriteTriangles. The stored triangle count
            ' comes from ComputeBounds' own enumeration, so the two can differ.
            ComputeBounds(triangles)
            Me.mGeometryHash = ComputeTriangleHash(triangles)
            WriteTriangles(triangles, triangleCount)
        End Sub

        ''' <summary>
        ''' The same three passes as BuildFromTriangles, with the normals-carrying types. The
        ''' enumerable is walked three times as well.
        ''' </summary>
        Friend Sub BuildFromTrianglesWithNormals(ByVal trianglesWithNormals As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), ByVal deduplicatedTriangleCount As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromTrianglesWithNormals
            ComputeBoundsWithNormals(trianglesWithNormals)
            Me.mGeometryHash = ComputeTriangleHashWithNormals(trianglesWithNormals)
            WriteTrianglesWithNormals(trianglesWithNormals, deduplicatedTriangleCount)
        End Sub

        ''' <summary>
        ''' Recomputes bounds, count and hash from the stored collection. HasNormals chooses which
        ''' accessor is read. The CType throws InvalidCastException if the object returned is not
        ''' that collection type.
        ''' </summary>
        Friend Sub ComputeFromCollections()
            Dim triangles As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DCollection
            Dim trianglesWithNormals As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormalsCollection

            ' Recomputes the bounds, triangle count and hash from the subclass's stored data, and
            ' writes nothing back. HasNormals decides which Read method is called. The Read result
            ' is passed straight into the enumerable-based compute methods.
            If Me.HasNormals() Then
                trianglesWithNormals = Me.ReadTrianglesWithNormals()
                ComputeBoundsWithNormals(trianglesWithNormals)
                Me.mGeometryHash = ComputeTriangleHashWithNormals(trianglesWithNormals)
            Else
                triangles = Me.ReadTriangles()
                ComputeBounds(triangles)
                Me.mGeometryHash = ComputeTriangleHash(triangles)
            End If
        End Sub

        ''' <summary>
        ''' The bounds pass, the hash pass and the write all read the same arrays. The caller must
        ''' not change them between these calls.
        ''' </summary>
        Friend Sub BuildFromIndexed(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed
            ComputeBoundsFromIndexed(vertConnectivityArray, indexArray, numTriangles)
            ' Computed after the bounds, but independent of them: it reads the same positions
            ' again with the same stride of 3.
            Me.mGeometryHash = ComputeIndexedHash(vertConnectivityArray, indexArray, numTriangles)
            WriteIndexedTriangles(vertConnectivityArray, indexArray, numVertsPerFcn, numTriangles)
        End Sub

        Friend Sub BuildFromIndexedStride6(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6
            ComputeBoundsFromIndexedStride6(vertConnectivityArray, indexArray, numTriangles)
            Me.mGeometryHash = ComputeIndexedHashStride6(vertConnectivityArray, indexArray, numTriangles)
            WriteIndexedTrianglesWithNormals(vertConnectivityArray, indexArray, numVertsPerFcn, numTriangles)
        End Sub

        ''' <summary>
        ''' Takes the bounds and hash from the caller and does no vertex pass. The triangle count is
        ''' therefore not updated here, and mismatched bounds or hash are stored as given.
        ''' </summary>
        Friend Sub BuildFromIndexedWithBounds(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBoxIn As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed
            Me.mBounds = boundingBoxIn
            Me.mGeometryHash = referenceHashValue

            ' Bounds and hash are set before the write. If the write throws, the instance keeps
            ' the new bounds and hash.
            WriteIndexedTriangles(vertConnectivityArray, indexArray, numVertsPerFcn, numTriangles)
        End Sub

        Friend Sub BuildFromIndexedWithBoundsStride6(ByVal vertConnectivityArray() As Double, ByVal indexArray() As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBoxIn As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6
            Me.mBounds = boundingBoxIn
            Me.mGeometryHash = referenceHashValue

            WriteIndexedTrianglesWithNormals(vertConnectivityArray, indexArray, numVertsPerFcn, numTriangles)
        End Sub

        ''' <summary>
        ''' Like BuildFromIndexedWithBounds, but hands the vertex, index and normal-index arrays
        ''' with their offset and counts to WriteIndexedSubmesh, in parameter order.
        ''' </summary>
        Friend Sub BuildFromIndexedPairs(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed
            Me.mBounds = boundingBox
            Me.mGeometryHash = referenceHashValue

            WriteIndexedSubmesh(vertices, indices, normalIndices, meshOffset, numVertsPerFcn, numTriangles)
        End Sub

        Friend Sub BuildFromIndexedPairsStride6(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6
            Me.mBounds = boundingBox
            Me.mGeometryHash = referenceHashValue

            WriteIndexedSubmeshWithNormals(vertices, indices, normalIndices, meshOffset, numVertsPerFcn, numTriangles)
        End Sub

        ''' <summary>
        ''' Sets the caller's bounds and hash, then passes texture coordinates and the per-face
        ''' counts through to WriteIndexedMixed unchanged. No pass over the data happens here.
        ''' </summary>
        Public Sub BuildFromIndexedWithNormals(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal textureCoordinates As Double(), ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTexCoordsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
            Me.mBounds = boundingBox
            Me.mGeometryHash = referenceHashValue

            WriteIndexedMixed(vertices, indices, normalIndices, textureCoordinates, meshOffset, numVertsPerFcn, numTexCoordsPerFcn, numTriangles)
        End Sub

        Public Sub BuildFromIndexedWithNormalsStride6(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal textureCoordinates As Double(), ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numTexCoordsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
            Me.mBounds = boundingBox
            Me.mGeometryHash = referenceHashValue

            WriteIndexedMixedWithNormals(vertices, indices, normalIndices, textureCoordinates, meshOffset, numVertsPerFcn, numTexCoordsPerFcn, numTriangles)
        End Sub

        ''' <summary>
        ''' The base WriteMeshData throws NotSupportedException. On a subclass that does not
        ''' override it, this call fails after the bounds and hash have already been replaced.
        ''' </summary>
        Public Sub BuildFromIndexedWithSeparateNormals(ByVal vertices() As Double, ByVal indices() As Integer, ByVal normalIndices() As Integer, ByVal textureCoordinateIndices() As Integer, ByVal normals() As Double, ByVal meshOffset As Integer, ByVal numVertsPerFcn As Integer, ByVal numNormalsPerFcn As Integer, ByVal numTexCoordsPerFcn As Integer, ByVal numTriangles As Integer, ByVal boundingBox As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.AxisAlignedBoundingBox, ByVal referenceHashValue As Long)
            Me.mBounds = boundingBox
            Me.mGeometryHash = referenceHashValue

            WriteMeshData(vertices, indices, normalIndices, textureCoordinateIndices, normals, meshOffset, numVertsPerFcn, numNormalsPerFcn, numTexCoordsPerFcn, numTriangles)
        End Sub

        ''' <summary>
        ''' Forwards to BuildFromTriangles, so the same requirement applies: the enumerable must be
        ''' re-readable.
        ''' </summary>
        Friend Sub BuildFromTriangleList(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), ByVal triangleCount As Integer)
            BuildFromTriangles(triangles, triangleCount)
        End Sub

        Friend Sub BuildFromTriangleListWithNormals(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), ByVal deduplicatedTriangleCount As Integer)
            BuildFromTrianglesWithNormals(triangles, deduplicatedTriangleCount)
        End Sub

        Public Function GetTriangleCount() As Integer
            Return Me.mTriangleCount
        End Function

        Public Function GetVertexCount() As Integer
            Return Me.mVertexCount
        End Function

        Public Function GetEdgeCount() As Integer
            Return Me.mEdgeCount
        End Function

        Public Function GetUniqueVertexCount() As Integer
            Return Me.mUniqueVertexCount
        End Function

        Public Function GetSkippedCount() As Integer
            Return Me.mSkippedCount
        End Function

        Protected Sub SetTriangleCount(ByVal value As Integer)
            Me.mTriangleCount = value
        End Sub

        Protected Sub IncrementTriangleCount()
            Me.mTriangleCount += 1
        End Sub

        Protected Sub SetVertexCount(ByVal value As Integer)
            Me.mVertexCount = value
        End Sub

        Protected Sub SetEdgeCount(ByVal value As Integer)
            Me.mEdgeCount = value
        End Sub

        Protected Sub SetUniqueVertexCount(ByVal value As Integer)
            Me.mUniqueVertexCount = value
        End Sub

        Protected Sub SetSkippedCount(ByVal value As Integer)
            Me.mSkippedCount = value
        End Sub

        ''' <summary>
        ''' True when fewer vertices are stored than three per triangle. Example: 4 triangles and 6
        ''' vertices give 12 &gt; 6, so True. The result is only meaningful after a subclass has set
        ''' the vertex count.
        ''' </summary>
        Public Function HasSharedVertices() As Boolean
            Return GetTriangleCount() * 3 > GetVertexCount()
        End Function

        ''' <summary>
        ''' The fraction of the three-per-triangle vertices that were saved. Example: 12 triangles
        ''' and 20 vertices give 1 - 20/36, about 0.444. With zero triangles the division is by 0.0,
        ''' which yields NaN or negative Infinity rather than an exception.
        ''' </summary>
        Public Function GetVertexReductionRatio() As Double
            Return 1 - GetVertexCount() / (GetTriangleCount() * 3)
        End Function

        ''' <summary>
        ''' Returns False whenever HasNormals is False, whatever the counts are.
        ''' </summary>
        Public Function HasValidTriangles() As Boolean
            ' Example: 10 triangles with 18 unique vertices give 30 > 18, so True.
            If Me.HasNormals() Then
                Return GetTriangleCount() * 3 > GetUniqueVertexCount()
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns 0 whenever HasNormals is False. Otherwise it is the same ratio as
        ''' GetVertexReductionRatio, using the unique vertex count, with the same NaN or Infinity
        ''' result at zero triangles.
        ''' </summary>
        Public Function GetUniqueVertexReductionRatio() As Double
            If Me.HasNormals() Then
                Return 1 - GetUniqueVertexCount() / (GetTriangleCount() * 3)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Sums the triangles' hash codes into a Long. Addition is order-independent, so the same
        ''' triangles in any order give the same hash. An empty sequence gives 0.
        ''' </summary>
        Private Function ComputeTriangleHash(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D)) As Long
            Dim t As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D
            Dim hash As Long = 0
            Dim isFirstTriangle As Boolean = True
            For Each t In triangles
                If isFirstTriangle Then
                    hash = t.GetHashCode()
                    isFirstTriangle = False
                Else
                    hash += t.GetHashCode()
                End If
            Next
            Return hash
        End Function

        Private Function ComputeTriangleHashWithNormals(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals)) As Long
            Dim t As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals
            Dim hash As Long = 0
            Dim isFirstTriangle As Boolean = True
            For Each t In triangles
                If isFirstTriangle Then
                    hash = t.GetHashCode()
                    isFirstTriangle = False
                Else
                    hash += t.GetHashCode()
                End If
            Next
            Return hash
        End Function

        ''' <summary>
        ''' Mixes each visited vertex position into the hash. Because + binds tighter than Xor in
        ''' Visual Basic, each later step is ((hash + hx) Xor hy) Xor hz, with hx, hy and hz the
        ''' hash codes of the vertex's x, y and z. The result therefore depends on the order of the
        ''' indices. With zero triangles the result is 0.
        ''' </summary>
        Private Function ComputeIndexedHash(ByVal vertices() As Double, ByVal indices() As Integer, ByVal numTriangles As Integer) As Long
            Dim isFirst As Boolean = True
            Dim i As Integer
            Dim j As Integer
            Dim tPtr As Integer
            Dim hash As Long = 0
            Dim lastTriangle As Integer = numTriangles - 1

            For i = 0 To lastTriangle
                For j = 0 To 2
                    ' The same stride-3 addressing as ComputeBoundsFromIndexed, so both passes see
                    ' the same vertices.
                    tPtr = (indices(i * 3 + j)) * 3

                    If isFirst Then
                        hash = vertices(tPtr + 0).GetHashCode() Xor vertices(tPtr + 1).GetHashCode() Xor vertices(tPtr + 2).GetHashCode()
                        isFirst = False
                    Else
                        hash = hash + vertices(tPtr + 0).GetHashCode() Xor vertices(tPtr + 1).GetHashCode() Xor vertices(tPtr + 2).GetHashCode()
                    End If
                Next
            Next
            Return hash
        End Function

        Private Function ComputeIndexedHashStride6(ByVal vertices() As Double, ByVal indices() As Integer, ByVal numTriangles As Integer) As Long
            Dim isFirst As Boolean = True
            Dim i As Integer
            Dim j As Integer
            Dim tPtr As Integer
            Dim hash As Long = 0
            Dim lastTriangle As Integer = numTriangles - 1

            For i = 0 To lastTriangle
                For j = 0 To 2
                    ' A stride of 6 to match the position-plus-normal layout. Only the three
                    ' position doubles enter the hash, so changing only the normals leaves it
                    ' unchanged.
                    tPtr = (indices(i * 3 + j)) * 6

                    If isFirst Then
                        hash = vertices(tPtr + 0).GetHashCode() Xor vertices(tPtr + 1).GetHashCode() Xor vertices(tPtr + 2).GetHashCode()
                        isFirst = False
                    Else
                        hash = hash + vertices(tPtr + 0).GetHashCode() Xor vertices(tPtr + 1).GetHashCode() Xor vertices(tPtr + 2).GetHashCode()
                    End If
                Next
            Next
            Return hash
        End Function

        ''' <summary>
        ''' -1 until a build or ComputeFromCollections runs. A computed hash can also happen to be
        ''' -1, so the value alone does not prove that nothing was built.
        ''' </summary>
        Public Function GetGeometryHash() As Long
            Return Me.mGeometryHash
        End Function

        ' The storage-specific members the builders above hand on to: declared from the subclasses' Overrides
        ' (GeometryExport.IndexedMeshSerializer, MeshExport.MeshWriter).
        Friend MustOverride Function HasNormals() As Boolean
        ''' <summary>
        ''' Called last by BuildFromTriangles, after the bounds and hash have been taken from the
        ''' same enumerable.
        ''' </summary>
        Friend MustOverride Sub WriteTriangles(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3D), ByVal count As Integer)
        Friend MustOverride Sub WriteTrianglesWithNormals(ByVal triangles As System.Collections.Generic.IEnumerable(Of Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormals), ByVal count As Integer)
        Friend MustOverride Sub WriteIndexedTriangles(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)
        Friend MustOverride Sub WriteIndexedTrianglesWithNormals(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer)
        Friend MustOverride Sub WriteIndexedSubmesh(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer)
        Friend MustOverride Sub WriteIndexedSubmeshWithNormals(ByVal vertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer)
        Friend MustOverride Sub WriteIndexedMixed(ByVal triangleVertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal lineVertices() As Double, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer, ByVal lineVertexCount As Integer)
        Friend MustOverride Sub WriteIndexedMixedWithNormals(ByVal triangleVertices() As Double, ByVal vertexIndices() As Integer, ByVal submeshIndices() As Integer, ByVal lineVertices() As Double, ByVal vertexCount As Integer, ByVal triangleCount As Integer, ByVal submeshIndexCount As Integer, ByVal lineVertexCount As Integer)
        ' Only MeshWriter stores separate normal indices; IndexedMeshSerializer has no such form.
        Friend Overridable Sub WriteMeshData(ByVal vertexData As Double(), ByVal triangleIndices As Integer(), ByVal faceIndices As Integer(), ByVal edgeIndices As Integer(), ByVal extraVertexData As Double(), ByVal sourceVertexCount As Integer, ByVal triangleCount As Integer, ByVal skippedCount As Integer, ByVal edges As Integer, ByVal extraVertexCount As Integer)
            ' Subclasses that store separate normal data override this method. Any other subclass
            ' reaches this line, and the caller gets NotSupportedException.
            Throw New System.NotSupportedException()
        End Sub
        ''' <summary>
        ''' Read back by ComputeFromCollections when HasNormals is False. The returned collection is
        ''' enumerated twice, once for the bounds and once for the hash.
        ''' </summary>
        Friend MustOverride Function ReadTriangles() As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DCollection
        Friend MustOverride Function ReadTrianglesWithNormals() As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.Triangle3DWithNormalsCollection
        Friend MustOverride Sub Close()

        ''' <summary>
        ''' Subclasses that compact their stored data override this method. The base returns 0.
        ''' </summary>
        Friend Overridable Function Optimize() As Long Implements BoundingBoxGeometry.IBoundingBoxBuilder.Optimize
            ' By default we do NOT optimize, so this is left virtual.
            Return 0
        End Function

        Protected Function ParseEnumValue(ByVal value As Integer, ByVal kind As MeshEncoding.ElementKind) As MeshEncoding.ElementKind
            Return MeshEncoding.ElementKind.Fourbytes
        End Function

        Protected Function ParseEnumValueFallback(ByVal value As Integer, ByVal kind As MeshEncoding.ElementKind) As MeshEncoding.ElementKind
            Return MeshEncoding.ElementKind.Fourbytes
        End Function

        ''' <summary>
        ''' Writes item in the width selected by kind. Convert.ToByte throws OverflowException
        ''' outside 0 to 255, and Convert.ToInt16 throws outside -32768 to 32767, so the kind must
        ''' fit the largest value written. A kind outside the three cases writes nothing.
        ''' </summary>
        Protected Sub WriteValue(ByVal stream As Belritro.Simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream, ByVal kind As MeshEncoding.ElementKind, ByVal item As Integer)
            Select Case kind
                Case MeshEncoding.ElementKind.Onebyte
                    stream.WriteByte(System.Convert.ToByte(item))
                Case MeshEncoding.ElementKind.Twobytes
                    stream.WriteInt16(System.Convert.ToInt16(item))
                Case MeshEncoding.ElementKind.Fourbytes
                    stream.WriteInt32(item)
            End Select
        End Sub

        ''' <summary>
        ''' Must be called with the same kind as the matching WriteValue, or the stream position
        ''' drifts. A kind outside the three cases reads nothing and returns 0, the Function's
        ''' default value.
        ''' </summary>
        Protected Function ReadValue(ByVal stream As Belritro.Simplebim.Developer.Core.DataCube.Serialization.ContiguousMemoryStream, ByVal kind As MeshEncoding.ElementKind) As Integer
            Select Case kind
                Case MeshEncoding.ElementKind.Onebyte
                    ' A one-byte read widens to Integer, so a value of 200 comes back as 200 and
                    ' not as a negative number.
                    ReadValue = stream.ReadByte()
                Case MeshEncoding.ElementKind.Twobytes
                    ReadValue = stream.ReadInt16()
                Case MeshEncoding.ElementKind.Fourbytes
                    ReadValue = stream.ReadInt32()
            End Select
        End Function

    End Class

End Namespace
