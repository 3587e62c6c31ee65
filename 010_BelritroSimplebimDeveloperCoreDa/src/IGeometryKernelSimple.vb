' Declares the assembly-internal contract for a geometry kernel that takes mesh data either as
' triangle objects or as flat vertex arrays with index arrays. It reports counts, compression
' state, bounds and the assembled geometry. Callers feed data through the AddTriangles, Add or
' Append overloads, may switch triangulation generation on or off, and finish with Optimize.
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Friend Interface IGeometryKernelSimple

  ''' <summary>
  ''' Read-only counts the kernel reports for the data it holds. The interface offers no way to set
  ''' them directly.
  ''' </summary>
  ReadOnly Property TriangleCount() As Integer
  ReadOnly Property VertexCount() As Integer
  ReadOnly Property FaceVertexCount() As Integer
  ReadOnly Property NormalCount() As Integer
  ReadOnly Property FaceIndiciesCount() As Integer

  ''' <summary>
  ''' Each compression flag is paired with a ratio, one pair for vertices and one for normals.
  ''' </summary>
  ReadOnly Property IsVerticesCompressed() As Boolean
  ReadOnly Property VerticesCompressionRatio() As Double
  ReadOnly Property IsNormalsCompressed() As Boolean
  ReadOnly Property NormalsCompressionRatio() As Double

  ''' <summary>
  ''' These are paired switches for triangulation generation. The interface does not expose which
  ''' state is current.
  ''' </summary>
  Sub EnableTriangulationGeneration()
  Sub DisableTriangulationGeneration()

  ''' <summary>
  ''' Takes Triangle3D or Triangle3DWithNormals items, each time with an Integer level.
  ''' </summary>
  Sub AddTriangles(ByVal triangles As IEnumerable(Of Triangle3D), ByVal level As Integer)
  Sub AddTriangles(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal level As Integer)

  Sub Add(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal level As Integer, ByVal numVerticesPerFace As Integer)
  Sub Append(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal level As Integer, ByVal numVerticesPerFace As Integer)
  ''' <summary>
  ''' The longer overloads also carry segment indices, per-face vertex counts for triangles and
  ''' segments, an AxisAlignedBoundingBox and conceptualFaceIndices, which is a single Long rather
  ''' than an array.
  ''' </summary>
  Sub Add(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal segmentindices() As Integer, ByVal numVerticesPerFace As Integer, ByVal numTriangleVerticesPerFace As Integer, ByVal numSegmentVerticesPerFace As Integer, ByVal bounds As AxisAlignedBoundingBox, ByVal conceptualFaceIndices As Long)
  ''' <summary>
  ''' Adds flat face normals and a point vertex count per face to the parameters, and the matching
  ''' Append overload takes the same set.
  ''' </summary>
  Sub Add(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal segmentindices() As Integer, ByVal facenormals_flat() As Double, ByVal numVerticesPerFace As Integer, ByVal numTriangleVerticesPerFace As Integer, ByVal numSegmentVerticesPerFace As Integer, ByVal numPointVerticesPerFace As Integer, ByVal bounds As AxisAlignedBoundingBox, ByVal conceptualFaceIndices As Long)
  Sub Append(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal segmentindices() As Integer, ByVal numVerticesPerFace As Integer, ByVal numTriangleVerticesPerFace As Integer, ByVal numSegmentVerticesPerFace As Integer, ByVal bounds As AxisAlignedBoundingBox, ByVal conceptualFaceIndices As Long)
  Sub Append(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal segmentindices() As Integer, ByVal facenormals_flat() As Double, ByVal numVerticesPerFace As Integer, ByVal numTriangleVerticesPerFace As Integer, ByVal numSegmentVerticesPerFace As Integer, ByVal numPointVerticesPerFace As Integer, ByVal bounds As AxisAlignedBoundingBox, ByVal conceptualFaceIndices As Long)
  Sub Add(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal numVerticesPerFace As Integer, ByVal numTriangleVerticesPerFace As Integer, ByVal bounds As AxisAlignedBoundingBox, ByVal conceptualFaceIndices As Long)
  Sub Append(ByVal vertices_flat() As Double, ByVal triangleindices() As Integer, ByVal numVerticesPerFace As Integer, ByVal numTriangleVerticesPerFace As Integer, ByVal bounds As AxisAlignedBoundingBox, ByVal conceptualFaceIndices As Long)
  ''' <summary>
  ''' Bounds come back as an AxisAlignedBoundingBox and geometry as a flat Double array.
  ''' </summary>
  Function GetBounds() As AxisAlignedBoundingBox
  Function GetGeometry() As Double()

  ''' <summary>
  ''' Optimize must be called when an application concludes adding vertice data to a ReferenceGeometry instance
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks>Optimize can be called once the last vertice was added to a ReferenceGeometry instance</remarks>
  Function Optimize() As Long

End Interface
