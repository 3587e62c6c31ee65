' Declares the internal contract for a geometry buffer. It takes in triangle meshes, either as
' Triangle3D sequences or as raw Double vertex and Integer index arrays, optionally with offsets,
' normals, a group index, a bounding box and a Long id. It gives them back as triangle
' collections, a flat vertex array or one overall bounding box. Read-only properties report
' counts, tolerance, scale, optimization state and size in bytes.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Global.MeshBuffers
Friend Interface IMeshBuffer
    Property Capacity As Integer
    ReadOnly Property IsEmpty As Boolean
    ReadOnly Property VertexCount As Integer
    ReadOnly Property TriangleCount As Integer
    ReadOnly Property NormalCount As Integer
    ReadOnly Property IndexCount As Integer
    ReadOnly Property GroupCount As Integer
    ReadOnly Property HasNormals As Boolean
    ReadOnly Property Tolerance As Double
    ReadOnly Property IsOptimized As Boolean
    ReadOnly Property Scale As Double
    ReadOnly Property SizeInBytes As Integer
    Sub Clear()
    Sub Initialize()
    Sub AddTriangles(triangles As IEnumerable(Of Triangle3D), groupIndex As Integer)
    Sub AddTrianglesWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), groupIndex As Integer)
    ''' <summary>
    ''' The vertex and index counts are passed as separate arguments rather than being read from the
    ''' array lengths.
    ''' </summary>
    Sub AddMesh(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer)
    ''' <summary>
    ''' Each AddMesh overload has an AddIndexedMesh twin with the same parameter list, so only the
    ''' method name decides which behaviour an implementation applies.
    ''' </summary>
    Sub AddIndexedMesh(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer)
    Sub AddMesh(vertices As Double(), indices As Integer(), offsets As Integer(), vertexCount As Integer, indexCount As Integer, groupIndex As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    Sub AddMesh(vertices As Double(), indices As Integer(), offsets As Integer(), normals As Double(), vertexCount As Integer, indexCount As Integer, normalCount As Integer, groupIndex As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    Sub AddIndexedMesh(vertices As Double(), indices As Integer(), offsets As Integer(), vertexCount As Integer, indexCount As Integer, groupIndex As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    Sub AddIndexedMesh(vertices As Double(), indices As Integer(), offsets As Integer(), normals As Double(), vertexCount As Integer, indexCount As Integer, normalCount As Integer, groupIndex As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    ''' <summary>
    ''' This is the only overload that takes separate normalIndices and an explicit offsetCount, and
    ''' it has no AddMesh counterpart.
    ''' </summary>
    Sub AddIndexedMesh(vertices As Double(), indices As Integer(), offsets As Integer(), normalIndices As Integer(), normals As Double(), vertexCount As Integer, indexCount As Integer, offsetCount As Integer, normalCount As Integer, groupIndex As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    Sub AddMesh(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    Sub AddIndexedMesh(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer, boundingBox As AxisAlignedBoundingBox, id As Long)
    ''' <summary>
    ''' GetTriangles and GetTrianglesWithNormals return the collection types that match the two
    ''' AddTriangles inputs.
    ''' </summary>
    Function GetTriangles() As Triangle3DCollection
    Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
    Function GetBoundingBox() As AxisAlignedBoundingBox
    Function GetVertices() As Double()
    Function Optimize() As Long
    Sub Close()
End Interface
End Namespace
