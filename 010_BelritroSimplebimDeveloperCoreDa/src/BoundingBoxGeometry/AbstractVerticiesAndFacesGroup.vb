' Holds the shared state of a triangle-mesh builder that subclasses fill in: an axis-aligned
' bounding box, a geometry hash, a reference count and several element counts, all exposed through
' IBoundingBoxBuilder. Geometry arrives in one of several shapes: triangle sequences, or flat
' vertex arrays indexed three or six doubles per vertex, with or without normals. Each entry point
' first runs a per-shape preparation call and stores the hash, then hands the same data to the
' matching abstract OnSetChild or OnSetChildWithNormals overload. Overloads that receive a ready
' box and hash copy them instead of computing anything. Subclasses report sizes through the
' protected count setters, which feed the compression flags and ratios, and use the count helpers
' to write and read lengths in 1, 2 or 4 bytes.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization


Namespace Global.BoundingBoxGeometry

    ''' <summary>
    ''' A vertices and faces group but this time without the reference to a data cube
    ''' </summary>
    Partial Friend MustInherit Class AbstractVerticiesAndFacesGroup
        Implements BoundingBoxGeometry.IBoundingBoxBuilder

        ''' <summary>
        ''' Retain/Release counter that starts at 0 and is changed only by AddReference and
        ''' ReleaseReference; nothing in this class reacts to its value.
        ''' </summary>
        Private m_ActorReferenceCount As Integer
        ''' <summary>
        ''' Bounds returned by GetAxisAlignedBoundingBox and GetBoundingBoxAsDoubleArray; in the
        ''' code here it is assigned only by the overloads that take a precomputed box.
        ''' </summary>
        Private m_BoundingBox As AxisAlignedBoundingBox
        ''' <summary>
        ''' Holds -1 until a SetChild variant or RefreshBoundsInformationFromTriangles stores a
        ''' hash; empty input yields 0 rather than -1.
        ''' </summary>
        Private m_OptimizedHash As Long = -1
        ''' <summary>
        ''' Element counts are written only by subclasses through the protected setters below; the
        ''' compression properties compare TriangleCount * 3 against the vertex and normal counts.
        ''' </summary>
        Private m_TriangleCount As Integer
        Private m_VertexCount As Integer
        Private m_FaceVertexCount As Integer
        Private m_NormalCount As Integer
        Private m_FaceIndicesCount As Integer
        Private m_StateFlag As Boolean

        ''' <summary>
        ''' Storage hooks for the subclass, one per input shape. Each SetChild variant calls exactly
        ''' one of them as its last step, after the hash (and, for the precomputed variants, the
        ''' box) has been stored, so an override can already read GetOptimizedHash.
        ''' </summary>
        Friend MustOverride Sub OnSetChild(triangles As IEnumerable(Of Triangle3D), parentId As Integer)

        Friend MustOverride Sub OnSetChildWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), parentId As Integer)

        ''' <summary>
        ''' The array-based hooks receive references to the caller's arrays, together with the start
        ''' index and index count exactly as the caller passed them.
        ''' </summary>
        Friend MustOverride Sub OnSetChild(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer)

        Friend MustOverride Sub OnSetChildWithNormals(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer)

        Friend MustOverride Sub OnSetChild(vertices As Double(), ignoredVertexArray As Integer(), indices As Integer(),
                                           numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer)

        Friend MustOverride Sub OnSetChildWithNormals(vertices As Double(), ignoredVertexArray As Integer(), indices As Integer(),
                                                      numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer)

        ''' <summary>
        ''' The widest shape, with a separate normals array and a UV element count; the SetChild
        ''' overloads forward both without looking at them.
        ''' </summary>
        Friend MustOverride Sub OnSetChild(vertices As Double(), normalizedVertices As Integer(), indices As Integer(), normals As Double(),
                                           numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer,
                                           numberOfUVElements As Integer)

        Friend MustOverride Sub OnSetChildWithNormals(vertices As Double(), normalizedVertices As Integer(), indices As Integer(), normals As Double(),
                                                      numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer,
                                                      numberOfUVElements As Integer)

        Friend Property KeyValue As Integer

        Friend ReadOnly Property ActorReferenceCount As Integer
            Get
                Return Me.m_ActorReferenceCount
            End Get
        End Property

        ''' <summary>
        ''' Implements Retain as a plain increment with no upper check.
        ''' </summary>
        Friend Sub AddReference() Implements BoundingBoxGeometry.IBoundingBoxBuilder.Retain
            Me.m_ActorReferenceCount += 1
        End Sub

        ''' <summary>
        ''' Implements Release as a plain decrement without a check, so an unpaired call drives the
        ''' count below zero.
        ''' </summary>
        Friend Sub ReleaseReference() Implements BoundingBoxGeometry.IBoundingBoxBuilder.Release
            Me.m_ActorReferenceCount -= 1
        End Sub

        ''' <summary>
        ''' Returns the stored box as is; before any box is assigned, this is the field's default
        ''' value.
        ''' </summary>
        Friend Function GetAxisAlignedBoundingBox() As AxisAlignedBoundingBox Implements BoundingBoxGeometry.IBoundingBoxBuilder.GetBounds
            Return m_BoundingBox
        End Function

        ''' <summary>
        ''' Flattens the box into a new six-element array, minima first and then maxima: indices
        ''' 0..2 hold the X, Y, Z minima and 3..5 the maxima. For example, a unit cube at the origin
        ''' gives {0,0,0,1,1,1}. A fresh array is built on each call, so changing it leaves
        ''' m_BoundingBox untouched.
        ''' </summary>
        Friend Function GetBoundingBoxAsDoubleArray() As Double() Implements BoundingBoxGeometry.IBoundingBoxBuilder.GetBoundsArray
            Dim boundingBoxValues(5) As Double
            boundingBoxValues(0) = m_BoundingBox.XMin
            boundingBoxValues(1) = m_BoundingBox.YMin
            boundingBoxValues(2) = m_BoundingBox.ZMin
            boundingBoxValues(3) = m_BoundingBox.XMax
            boundingBoxValues(4) = m_BoundingBox.YMax
            boundingBoxValues(5) = m_BoundingBox.ZMax
            Return boundingBoxValues
        End Function

        ''' <summary>
        ''' Widens the six extents passed by reference so that they include point (x, y, z). For
        ''' example, with min (0,0,0), max (1,1,1) and point (2,-1,0.5), maxX becomes 2 and minY
        ''' becomes -1, and the other extents stay as they are.
        ''' </summary>
        Private Sub UpdateBoundingBox(ByRef minX As Double, ByRef minY As Double, ByRef minZ As Double, ByRef maxX As Double, ByRef maxY As Double, ByRef maxZ As Double, x As Double, y As Double, z As Double)
            ' The min and max tests are separate Ifs, not ElseIf. When the extents start inverted,
            ' for example at positive and negative infinity, the first point therefore sets both
            ' sides of every axis.
            If minX > x Then
                minX = x
            End If
            If minY > y Then
                minY = y
            End If
            If minZ > z Then
                minZ = z
            End If

            If maxX < x Then
                maxX = x
            End If
            If maxY < y Then
                maxY = y
            End If
            If maxZ < z Then
                maxZ = z
            End If
        End Sub

        ''' <summary>
        ''' Order matters: R15jTH0H4 runs first, then the hash is stored, and only then does the
        ''' subclass see the triangles through OnSetChild. The same sequence object is handed to all
        ''' three calls, so it needs to be re-enumerable if more than one of them reads it.
        ''' </summary>
        Friend Sub SetChild(triangles As IEnumerable(Of Triangle3D), parentId As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromTriangles
            Me.R15jTH0H4(triangles)
            Me.m_OptimizedHash = Me.CalculateTrianglesHash(triangles)
            Me.OnSetChild(triangles, parentId)
        End Sub

        ''' <summary>
        ''' Same three-step order as SetChild, using TQZ8TEcGv and the with-normals hash.
        ''' </summary>
        Friend Sub SetChildWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), parentId As Integer) Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromTrianglesWithNormals
            Me.TQZ8TEcGv(triangles)
            Me.m_OptimizedHash = Me.CalculateTrianglesWithNormalsHash(triangles)
            Me.OnSetChildWithNormals(triangles, parentId)
        End Sub

        ''' <summary>
        ''' Recomputes the derived state from triangles already held, choosing the path by
        ''' VerticiesHaveNormals. Unlike SetChild it never calls an OnSetChild hook, so stored
        ''' geometry is left alone and only the prepared state and m_OptimizedHash are refreshed.
        ''' </summary>
        Friend Sub RefreshBoundsInformationFromTriangles()
            Dim concreteTriangleCollection As Triangle3DCollection
            Dim concreteTrianglesWithNormalsCollection As Triangle3DWithNormalsCollection


            If Me.VerticiesHaveNormals Then
                ' CType to the concrete collection throws InvalidCastException if
                ' ReadTrianglesWithNormals returns any other IEnumerable implementation.
                concreteTrianglesWithNormalsCollection = CType(Me.ReadTrianglesWithNormals(), Triangle3DWithNormalsCollection)
                Me.TQZ8TEcGv(concreteTrianglesWithNormalsCollection)
                Me.m_OptimizedHash = Me.CalculateTrianglesWithNormalsHash(concreteTrianglesWithNormalsCollection)
            Else
                ' Same cast requirement on the plain triangle path.
                concreteTriangleCollection = CType(Me.ReadTriangles(), Triangle3DCollection)
                Me.R15jTH0H4(concreteTriangleCollection)
                Me.m_OptimizedHash = Me.CalculateTrianglesHash(concreteTriangleCollection)
            End If


        End Sub

        ''' <summary>
        ''' ,,,
        ''' <para>
        ''' hier wird natürlich der optimized hash neu berechnet
        ''' </para>
        ''' </summary>
        ''' <param name="vertices"></param>
        ''' <param name="indices"></param>
        Friend Sub SetChildFromArrays(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer) _
        Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed

            ' startIndex is only forwarded to OnSetChild; the preparation call and the hash both
            ' start at index 0 and read numberOfIndices groups of three indices.
            Me.RqTF9GWlD(vertices, indices, numberOfIndices)
            Me.m_OptimizedHash = Me.CalculateVerticesHash(vertices, indices, numberOfIndices)
            Me.OnSetChild(vertices, indices, startIndex, numberOfIndices)
        End Sub
        Friend Sub SetChildWithNormalsFromArrays(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer) _
        Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6

            ' In the stride-6 layout each vertex holds six doubles; the hash still reads only the
            ' first three of each vertex.
            Me.mPKP9gSqm(vertices, indices, numberOfIndices)
            Me.m_OptimizedHash = Me.CalculateVerticesWithNormalsHash(vertices, indices, numberOfIndices)
            Me.OnSetChildWithNormals(vertices, indices, startIndex, numberOfIndices)
        End Sub
        Friend Sub SetChildFromArrays(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long) _
        Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed

            ' Precomputed variant: the box and hash are copied from the caller without any
            ' recomputation, so keeping them consistent with the arrays is the caller's job.
            Me.m_BoundingBox = boundingBox
            m_OptimizedHash = optimizedHash
            Me.OnSetChild(vertices, indices, startIndex, numberOfIndices)
        End Sub
        Friend Sub SetChildWithNormalsFromArrays(vertices As Double(), indices As Integer(), startIndex As Integer, numberOfIndices As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long) _
        Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6

            Me.m_BoundingBox = boundingBox
            m_OptimizedHash = optimizedHash
            Me.OnSetChildWithNormals(vertices, indices, startIndex, numberOfIndices)
        End Sub


        'CHANGED:
        'changed version of the method above to add the more important
        'v1.8 information   -27.02.2012
        Friend Sub SetChildFromArrays(vertices As Double(), ignoredVertexArray As Integer(), indices As Integer(),
                              numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer,
                              boundingBox As AxisAlignedBoundingBox, optimizedHash As Long) _
                              Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed

            ' Like the precomputed overload above, but element counts replace the start index, and
            ' the integer array is passed through unchanged.
            Me.m_BoundingBox = boundingBox
            m_OptimizedHash = optimizedHash
            Me.OnSetChild(vertices, ignoredVertexArray, indices, numberOfVertexElements, numberOfIndexElements, numberOfNormalsElements)
        End Sub

        Friend Sub SetChildWithNormalsFromArrays(vertices As Double(), ignoredVertexArray As Integer(), indices As Integer(),
                              numberOfVertexElements As Integer, numberOfIndexElements As Integer, numberOfNormalsElements As Integer,
                              boundingBox As AxisAlignedBoundingBox, optimizedHash As Long) _
                              Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6

            Me.m_BoundingBox = boundingBox
            m_OptimizedHash = optimizedHash
            Me.OnSetChildWithNormals(vertices, ignoredVertexArray, indices, numberOfVertexElements, numberOfIndexElements, numberOfNormalsElements)
        End Sub

        Public Sub SetChildFromArrays(vertices As Double(), normalizedVertices As Integer(), indices As Integer(), normals As Double(), numberOfVertexElements As Integer,
                                          numberOfIndexElements As Integer, numberOfNormalsElements As Integer,
                              numberOfUVElements As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long) _
                              Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexed

            ' Copies the supplied bounds and hash, then forwards the normals and UV count; none of
            ' the counts are validated here.
            Me.m_BoundingBox = boundingBox
            m_OptimizedHash = optimizedHash
            Me.OnSetChild(vertices, normalizedVertices, indices, normals, numberOfVertexElements, numberOfIndexElements, numberOfNormalsElements, numberOfUVElements)
        End Sub
        Public Sub SetChildWithNormalsFromArrays(vertices As Double(), normalizedVertices As Integer(), indices As Integer(), normals As Double(), numberOfVertexElements As Integer,
                                          numberOfIndexElements As Integer, numberOfNormalsElements As Integer,
                              numberOfUVElements As Integer, boundingBox As AxisAlignedBoundingBox, optimizedHash As Long) _
                              Implements BoundingBoxGeometry.IBoundingBoxBuilder.BuildFromIndexedStride6

            Me.m_BoundingBox = boundingBox
            m_OptimizedHash = optimizedHash
            Me.OnSetChildWithNormals(vertices, normalizedVertices, indices, normals, numberOfVertexElements, numberOfIndexElements, numberOfNormalsElements, numberOfUVElements)
        End Sub

        ''' <summary>
        ''' Alias for SetChild with the same ordering and hash behaviour.
        ''' </summary>
        Friend Sub SetAsChild(triangles As IEnumerable(Of Triangle3D), parentId As Integer)
            Me.SetChild(triangles, parentId)


        End Sub
        Friend Sub SetAsChildWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), parentId As Integer)
            Me.SetChildWithNormals(triangles, parentId)

        End Sub

        ''' <summary>
        ''' Gets the triangle count
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TriangleCount As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.TriangleCount
            Get
                Return Me.m_TriangleCount
            End Get
        End Property

        ''' <summary>
        ''' Gets the count of vertices
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property VertexCount As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.VertexCount
            Get
                Return Me.m_VertexCount
            End Get
        End Property

        'the f in the obj file points to the index of a v in the obj file..so if our indicies are correct
        'this should be the same as the index count
        Public ReadOnly Property FaceVertexCount As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.FaceVertexCount
            Get
                Return Me.m_FaceVertexCount
            End Get
        End Property

        Public ReadOnly Property NormalCount As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.NormalCount
            Get
                Return Me.m_NormalCount
            End Get
        End Property

        Public ReadOnly Property FaceIndiciesCount As Integer Implements BoundingBoxGeometry.IBoundingBoxBuilder.FaceIndiciesCount
            Get
                Return Me.m_FaceIndicesCount
            End Get
        End Property

        ''' <summary>
        ''' Together with IncreaseTriangleCount, these setters are the only writers of the counts.
        ''' The base class never fills the counts itself, so each subclass must keep them in step
        ''' with the data it stores.
        ''' </summary>
        Protected Sub SetTriangleCount(value As Integer)

            Me.m_TriangleCount = value

        End Sub

        ''' <summary>
        ''' Adds to the current value, so a subclass counting triangles one by one should reset with
        ''' SetTriangleCount(0) before counting a new set.
        ''' </summary>
        Protected Sub IncreaseTriangleCount()
            Me.m_TriangleCount += 1

        End Sub

        Protected Sub SetVertexCount(value As Integer)

            Me.m_VertexCount = value

        End Sub


        Protected Sub SetFaceVertexCount(value As Integer)
            Me.m_FaceVertexCount = value
        End Sub

        Protected Sub SetNormalCount(value As Integer)
            Me.m_NormalCount = value
        End Sub

        Protected Sub SetFaceIndicesCount(value As Integer)
            Me.m_FaceIndicesCount = value
        End Sub


        ''' <summary>
        ''' ,,,
        ''' <para>
        ''' ....CHANGED:
        ''' changed version (v1.7 beta) number 5 ...without the sophiscated optimizing!
        ''' this version will just write all compressed 3d coordinates (no optimizing of
        ''' the values will be done)
        ''' </para>
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsVerticesCompressed As Boolean Implements BoundingBoxGeometry.IBoundingBoxBuilder.IsVerticesCompressed
            Get

                ' True when fewer vertices are stored than three per triangle, that is, when
                ' vertices are shared. For example, 10 triangles and 20 vertices give 30 > 20 and
                ' so True, while 10 triangles with 30 vertices give False.
                Return ((Me.TriangleCount * 3) > Me.VertexCount)
            End Get
        End Property

        ''' <summary>
        ''' ...THIS IS DEPRECATED .. changed version (v1.7 beta) number 5 ...without the sophiscated optimizing!
        ''' 
        ''' <para>
        ''' calculates the value in the defeniton section of the pem (compression value)
        ''' </para>
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property VerticesCompressionRatio As Double Implements BoundingBoxGeometry.IBoundingBoxBuilder.VerticesCompressionRatio
            Get
                'this version will not have parallel lookup tables like in the old version!
                Return 1 - (Me.VertexCount / (Me.TriangleCount * 3))

            End Get
        End Property

        ''' <summary>
        ''' ...THIS IS DEPRECATED. changed version (v1.7 beta) number 5 ...without the sophiscated optimizing!
        ''' 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsNormalsCompressed As Boolean Implements BoundingBoxGeometry.IBoundingBoxBuilder.IsNormalsCompressed
            Get

                ' AndAlso short-circuits, so without normals the result is False whatever
                ' NormalCount holds.
                Return ((Me.VerticiesHaveNormals) AndAlso ((Me.TriangleCount * 3) > Me.NormalCount))
            End Get
        End Property

        ''' <summary>
        ''' ...THIS IS DEPRECATED . changed version (v1.7 beta) number 5 ...without the sophiscated optimizing!
        ''' 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property NormalsCompressionRatio As Double Implements BoundingBoxGeometry.IBoundingBoxBuilder.NormalsCompressionRatio
            Get
                'this version will not have parallel lookup tables like in the old version!
                If (Me.VerticiesHaveNormals) Then

                    ' This works like the vertex ratio above, where 10 triangles and 20 vertices
                    ' give 1 - 20/30 ≈ 0.33. Here, 10 triangles and 15 normals give 1 - 15/30 =
                    ' 0.5. Because / is floating-point division, zero triangles give a non-finite
                    ' Double rather than an exception.
                    Return 1 - (Me.NormalCount / (Me.TriangleCount * 3))
                Else
                    ' Without normals the ratio is reported as 0 rather than computed.
                    Return 0
                End If

            End Get
        End Property

        ''' <summary>
        ''' calculates the hash code for the given triangles
        ''' </summary>
        ''' <param name="triangles"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalculateTrianglesHash(triangles As IEnumerable(Of Triangle3D)) As Long
            ' Sums the Integer hash codes of all triangles into a Long. Since addition is
            ' commutative, the result ignores triangle order; for example, codes 5, -3 and 10 give
            ' 12 in any order. An empty sequence returns 0, and assigning the first code gives the
            ' same value as adding it to 0.
            Dim hashCode As Long = 0
            Dim firstFaceHashCodeNotYetSet As Boolean = True

            For Each triangle In triangles
                If firstFaceHashCodeNotYetSet Then
                    hashCode = triangle.GetHashCode
                    firstFaceHashCodeNotYetSet = False
                Else
                    hashCode += triangle.GetHashCode
                End If
            Next
            Return hashCode

        End Function

        Private Function CalculateTrianglesWithNormalsHash(triangles As IEnumerable(Of Triangle3DWithNormals)) As Long
            ' Same additive, order-independent scheme; what enters the hash is decided by
            ' Triangle3DWithNormals.GetHashCode.
            Dim hashCode As Long = 0
            Dim firstFaceHashCodeNotYetSet As Boolean = True

            For Each triangle In triangles
                If firstFaceHashCodeNotYetSet Then
                    hashCode = triangle.GetHashCode
                    firstFaceHashCodeNotYetSet = False
                Else
                    hashCode += triangle.GetHashCode
                End If
            Next
            Return hashCode

        End Function

        ''' <summary>
        ''' WICHTIGE METHODE
        ''' ...changed version (v1.7 beta) number 5 ...without the sophiscated optimizing!
        ''' 
        ''' </summary>
        ''' <param name="vertices"></param>
        ''' <param name="indices"></param>
        ''' <param name="numOfIndicies"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalculateVerticesHash(ByVal vertices() As Double, _
        ByVal indices() As Integer, ByVal numOfIndicies As Integer) As Long
            Dim firstFaceHashCodeNotYetSet As Boolean = True
            Dim hashCode As Long = 0

            Dim faceIndex As Integer = 0

            'go through the face indicies matrix and calculate the index for each single
            'triangle

            Dim startIndex As Integer = 0
            ' numOfIndicies is treated as a triangle count: the outer loop runs that many times
            ' and reads three indices each time. indices must therefore hold at least 3 *
            ' numOfIndicies entries, and vertices at least 3 * (largest index + 1) doubles.
            Dim endIndex As Integer = numOfIndicies - 1
            For faceIndex = startIndex To endIndex

                ' Corner triangleIndex of face faceIndex is read from indices(faceIndex * 3 +
                ' triangleIndex). For example, face 1, corner 2 reads indices(5); if that holds 4,
                ' the position starts at vertices(12), and vertices(12..14) are hashed.
                For triangleIndex As Integer = 0 To 2


                    '...i just have to multiply one time with 3  i have already the
                    'number of triangle indicies...changed at  23.02.2012
                    Dim currentVertexIndex As Integer = indices(faceIndex * 3 + triangleIndex) * 3

                    'each triangle consists of three vertices  ...these are the three vertices
                    'for the current face

                    If firstFaceHashCodeNotYetSet Then

                        'just set the hash code value for the first possible vertex in the vertexArray
                        hashCode = vertices(currentVertexIndex + 0).GetHashCode _
                             Xor vertices(currentVertexIndex + 1).GetHashCode _
                             Xor vertices(currentVertexIndex + 2).GetHashCode
                        firstFaceHashCodeNotYetSet = False

                    Else
                        ' VB ranks + above Xor, so this evaluates as ((hashCode + hx) Xor hy) Xor
                        ' hz, where hx, hy and hz are the coordinate hash codes. Unlike the
                        ' triangle hash, the result therefore depends on vertex order. A vertex
                        ' shared by several triangles contributes once per use.
                        hashCode = hashCode + vertices(currentVertexIndex + 0).GetHashCode _
                            Xor vertices(currentVertexIndex + 1).GetHashCode _
                            Xor vertices(currentVertexIndex + 2).GetHashCode
                    End If
                Next
            Next

            Return hashCode
        End Function

        Private Function CalculateVerticesWithNormalsHash(vertices() As Double, indices() As Integer, numOfIndicies As Integer) As Long


            'ich glaube hier soll der hash für die triangle3DWithnormals berechnet werden

            Dim firstFaceHashCodeNotYetSet As Boolean = True
            Dim hashCode As Long = 0

            Dim faceIndex As Integer = 0

            'go through the face indicies matrix and calculate the index for each single
            'triangle
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = numOfIndicies - 1
            For faceIndex = startIndex To endIndex

                ' Indices are multiplied by 6 because each vertex occupies six doubles. Offsets
                ' 0..2 are hashed and offsets 3..5 never are, so index 2 hashes vertices(12..14).
                For triangleIndex As Integer = 0 To 2

                    'for the pos and normal array indicies are twice as high
                    Dim currentVertexIndex As Integer = indices(faceIndex * 3 + triangleIndex) * 6


                    If firstFaceHashCodeNotYetSet Then

                        'just set the hash code value for the first possible vertex in the vertexArray
                        hashCode = vertices(currentVertexIndex + 0).GetHashCode _
                             Xor vertices(currentVertexIndex + 1).GetHashCode _
                             Xor vertices(currentVertexIndex + 2).GetHashCode
                        firstFaceHashCodeNotYetSet = False

                    Else
                        ' Same precedence and accumulation as CalculateVerticesHash. With the same
                        ' indices and positions, the hash is unchanged whatever values sit at
                        ' offsets 3..5.
                        hashCode = hashCode + vertices(currentVertexIndex + 0).GetHashCode _
                            Xor vertices(currentVertexIndex + 1).GetHashCode _
                            Xor vertices(currentVertexIndex + 2).GetHashCode
                    End If
                Next
            Next
            Return hashCode

        End Function


        ''' <summary>
        ''' Gets the optimized hash of the triangles
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetOptimizedHash() As Long
            ' Returns whatever the last SetChild variant or refresh stored, or -1 if none has run.
            Return Me.m_OptimizedHash
        End Function

        Friend Overridable Function Optimize() As Long Implements BoundingBoxGeometry.IBoundingBoxBuilder.Optimize
            ' The base implementation returns 0 and does nothing else; subclasses may override it.
            Return 0
        End Function

        ''' <summary>
        ''' Returns (or assumes) the business number type we will have
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function DetermineNumberType(ByVal vertexArraySize As Integer) As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch
            ' Returns SwitchToInt32 whatever vertexArraySize is; DetermineNumberTypeBySize is the
            ' variant that looks at the size.
            Return Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32
        End Function

        ''' <summary>
        ''' IMPORTANT FUNCTION!
        ''' Determines (or assumes) the business number type we will have
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function DetermineNumberTypeBySize(ByVal vertexArraySize As Integer) As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch

            ' The Integer is compared with a Double, so the cutoff falls between 16383 and 16384:
            ' 16383 selects Int16 and 16384 selects Int32. SwitchToInt8 is never chosen here.
            If vertexArraySize < 16383.5 Then

                Return Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt16

            Else

                Return Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32

            End If
        End Function

        ''' <summary>
        ''' Writes the count
        ''' </summary>
        ''' <param name="numberType"></param>
        ''' <param name="arrayMember"></param>
        ''' <remarks></remarks>
        Protected Sub WriteCount(ByVal memoryStream As ContiguousMemoryStream, ByVal numberType As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch, ByVal arrayMember As Integer)

            ' The width written must match the one later passed to ReadCount, since nothing
            ' written here records it. A numberType outside the three cases writes nothing.
            Select Case numberType

                Case Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt8

                    ' Convert.ToByte throws OverflowException for values outside 0..255.
                    memoryStream.WriteByte(Convert.ToByte(arrayMember))

                Case Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt16

                    ' Convert.ToInt16 throws OverflowException outside -32768..32767.
                    memoryStream.WriteInt16(Convert.ToInt16(arrayMember))

                Case Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32

                    memoryStream.WriteInt32(arrayMember)
            End Select

        End Sub

        ''' <summary>
        ''' Reads the count
        ''' <para>
        ''' depending on the number type the count is stored in 1, 2 or 4 bytes
        ''' </para>
        ''' </summary>
        ''' <param name="numberType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function ReadCount(ByVal memoryStream As ContiguousMemoryStream, ByVal numberType As Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch) As Integer

            ' Reads back a count written by WriteCount with the same numberType. An unmatched
            ' numberType falls out of the Select, and the function returns 0, the default Integer.
            Select Case numberType

                Case Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt8

                    Return memoryStream.ReadByte()

                Case Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt16

                    ' ReadInt16 yields a signed value, so a count read as Int16 comes back in
                    ' -32768..32767, and CInt widens it without change.
                    Return CInt(memoryStream.ReadInt16())
                Case Global.Belritro.Simplebim.Developer.Core.DataCube.DataCubeSerializationHelper.Int32OrInt16Switch.SwitchToInt32

                    Return memoryStream.ReadInt32()

            End Select

        End Function

    End Class

End Namespace
