' Written for part 010 from its callers (Geometry3DNodeCollection's GeometryCreator/GeometryItemCreator,
' ReferenceGeometryCollection's item conversion): a store that takes a mesh's triangles. Nothing in the
' first commit declares it. indexCount counts triangles (three indices each); polyface vertices carry
' their normals (x, y, z, nx, ny, nz).
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Geometry
    ''' <summary>
    ''' Callers hand a mesh to any store through this interface, in one of two shapes: flat arrays
    ''' with explicit counts, or sequences of triangle objects with a count passed next to them.
    ''' Vertices and indices are raw arrays, so their counts say how much of each array holds data.
    ''' </summary>
    Friend Interface ITriangleStorage
        Sub AddTriangles(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer)
        ''' <summary>
        ''' This overload takes the arrays of the basic one plus a bounding box and the Long hash
        ''' that travels with it.
        ''' </summary>
        Sub AddTriangles(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer,
                         aabb As AxisAlignedBoundingBox, aabbHash As Long)
        ''' <summary>
        ''' A second index array, indicesAlt, comes with its own count, indexCountAlt, next to the
        ''' primary indices.
        ''' </summary>
        Sub AddTriangles(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexCount As Integer, indexCount As Integer,
                         indexCountAlt As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long)
        ''' <summary>
        ''' This overload adds a separate vertexNormals array with its own normalCount to the
        ''' second-index overload.
        ''' </summary>
        Sub AddTriangles(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexNormals As Double(),
                         vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer, normalCount As Integer,
                         aabb As AxisAlignedBoundingBox, aabbHash As Long)
        ''' <summary>
        ''' Each AddPolyFaces overload takes the same parameters as the AddTriangles overload with
        ''' the same parameter list.
        ''' </summary>
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer)
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), vertexCount As Integer, indexCount As Integer,
                         aabb As AxisAlignedBoundingBox, aabbHash As Long)
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexCount As Integer, indexCount As Integer,
                         indexCountAlt As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long)
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), vertexNormals As Double(),
                         vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer, normalCount As Integer,
                         aabb As AxisAlignedBoundingBox, aabbHash As Long)
        ''' <summary>
        ''' Only polyfaces take polyFaceIndices and polyFaceCount; no AddTriangles overload has
        ''' these.
        ''' </summary>
        Sub AddPolyFaces(vertices As Double(), indices As Integer(), indicesAlt As Integer(), polyFaceIndices As Integer(),
                         vertexNormals As Double(), vertexCount As Integer, indexCount As Integer, indexCountAlt As Integer,
                         polyFaceCount As Integer, normalCount As Integer, aabb As AxisAlignedBoundingBox, aabbHash As Long)
        ''' <summary>
        ''' The count is passed separately from the sequence.
        ''' </summary>
        Sub AddTriangleEnumerable(triangles As IEnumerable(Of Triangle3D), count As Integer)
        Sub AddTrianglesWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), count As Integer)
        ''' <summary>
        ''' SetTriangles has two overloads, told apart only by element type: Triangle3D here,
        ''' Triangle3DWithNormals below.
        ''' </summary>
        Sub SetTriangles(triangles As IEnumerable(Of Triangle3D), count As Integer)
        Sub SetTriangles(triangles As IEnumerable(Of Triangle3DWithNormals), count As Integer)
        Sub Complete()
        Function GetKeyValue() As Integer
    End Interface

    ' The storage kinds Geometry3DNodeCollection creates, one per GeometryStorageType; they hold the
    ' plain arrays of Geometry3DItemBase.
    Friend Class TriangleCollectionBigBundleStorage
        Inherits ReferencePnTNGeometry
    End Class

    ''' <summary>
    ''' None of the three storage classes adds members beyond ReferencePnTNGeometry; the array
    ''' storage declares only a constructor.
    ''' </summary>
    Friend Class TriangleCollectionNativeStorage
        Inherits ReferencePnTNGeometry
    End Class

    Friend Class TriangleCollectionArrayStorage
        Inherits ReferencePnTNGeometry

        Friend Sub New(items As ReferenceGeometryItemCollection)
        End Sub
    End Class
End Namespace
