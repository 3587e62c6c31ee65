' Stand-in for the polygon reducer PolygonCruncherWrapper.MyPolygonCruncher (an outside wrapper
' around a native mesh optimizer that can't be had): a plain stand-in in which the mesh passes
' through unreduced and all triangles of a mesh form one surface.
Namespace PolygonCruncherWrapper

    Public Class MyPolygonCruncher
        Implements IDisposable

        ''' <summary>
        ''' Leaves indices, vertices and both counts as they are and reports success.
        ''' </summary>
        Public Function OptimizeGeometry(ByVal indices As Integer(), ByVal vertices As Double(), ByRef triangleCount As Integer, ByRef vertexCount As Integer,
                                         ByVal reservedIndices As Integer, ByVal reductionRatio As Double, ByVal withNormals As Boolean, ByRef errorStatus As Boolean) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Gives the triangle count of each surface found: here one surface of all triangles.
        ''' </summary>
        Public Function FindSurfaces(ByVal indices As Integer(), ByVal vertices As Double(), ByVal triangleCount As Integer, ByVal vertexCount As Integer,
                                     ByVal tolerance As Double, ByVal withNormals As Boolean) As Integer()
            Return If(triangleCount > 0, New Integer() {triangleCount}, Nothing)
        End Function

        Public Function FindSurfaces(ByVal indices As Integer(), ByVal vertices As Double(), ByRef faceIndices As Double(), ByVal triangleCount As Integer,
                                     ByVal vertexCount As Integer, ByVal tolerance As Double, ByVal withNormals As Boolean) As Integer()
            Return FindSurfaces(indices, vertices, triangleCount, vertexCount, tolerance, withNormals)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
