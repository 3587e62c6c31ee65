' The base that GeometryFormat_v3.vb inherit(s): written from the members they override.
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Serialization

    ''' <summary>
    ''' Declares only abstract members: geometry input overloads in plain and WithNormals pairs, two
    ''' readers that return triangle collections, and Close.
    ''' </summary>
    Friend MustInherit Class GeometryFormat_v2

        ''' <summary>
        ''' Abstract here; each derived format supplies the value.
        ''' </summary>
        Friend MustOverride ReadOnly Property VerticiesHaveNormals As Boolean
        ''' <summary>
        ''' Takes triangle objects with an integer key, while the WithNormals variant below takes
        ''' the normal-carrying triangle type with an id.
        ''' </summary>
        Friend MustOverride Sub PushGeometry(ByVal triangles As IEnumerable(Of Triangle3D), ByVal key As Integer)
        Friend MustOverride Sub PushGeometryWithNormals(ByVal triangles As IEnumerable(Of Triangle3DWithNormals), ByVal id As Integer)
        ''' <summary>
        ''' The flat-array overloads take the vertex and triangle counts as separate arguments
        ''' beside the arrays.
        ''' </summary>
        Friend MustOverride Sub PushGeometry(ByVal VertexArray() As Double, ByVal TriangleArray() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer)
        Friend MustOverride Sub PushGeometryWithNormals(ByVal VertexArray() As Double, ByVal TriangleArray() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer)
        ''' <summary>
        ''' Adds a face index array and its count to the flat-array form.
        ''' </summary>
        Friend MustOverride Sub PushGeometry(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer)
        Friend MustOverride Sub PushGeometryWithNormals(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer)
        ''' <summary>
        ''' Extends the face-indexed form with a second coordinate array and its own vertex count.
        ''' </summary>
        Friend MustOverride Sub PushGeometry(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal additionalCoordinates() As Double, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer, ByVal additionalVertexCount As Integer)
        Friend MustOverride Sub PushGeometryWithNormals(ByVal coordinates() As Double, ByVal triangleIndicies() As Integer, ByVal faceIndicies() As Integer, ByVal additionalCoordinates() As Double, ByVal inputVertexCount As Integer, ByVal inputTriangleCount As Integer, ByVal inputFaceIndexCount As Integer, ByVal additionalVertexCount As Integer)
        ''' <summary>
        ''' Returns the geometry as a Triangle3DCollection, and GetTrianglesWithNormals returns the
        ''' normal-carrying collection.
        ''' </summary>
        Friend MustOverride Function GetTriangles() As Triangle3DCollection
        Friend MustOverride Function GetTrianglesWithNormals() As Triangle3DWithNormalsCollection
        Friend MustOverride Sub Close()

    End Class

End Namespace
