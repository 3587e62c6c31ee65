' Models a surface as a list of triangles whose vertices carry normals, and derives figures from
' it: a tally of vertex normals, the total area, and the minimum and maximum along each axis. The
' constructor keeps the caller's list reference itself, so later edits to that list show up in
' every result. Area sums per-triangle values worked out from edge lengths by GetDist and
' GetTriangleArea. Each bound method folds one per-triangle extreme over all triangles, and an
' empty list yields 0 from all of them.
Namespace ReferenceGeometry
Public Class Surface
    Private _Triangles As List(Of Triangle3DWithNormals)

    Public Sub New(ByVal triangles As List(Of Triangle3DWithNormals))
        _Triangles = triangles
    End Sub


    Public ReadOnly Property Triangles As List(Of Triangle3DWithNormals)
        Get
            Return _Triangles
        End Get
    End Property

    ''' <summary>
    ''' Each of a triangle's three vertex normals is counted, so n triangles add 3n to the counts in
    ''' total. A normal not seen yet gets a NormalCount starting at 1, and a matching one adds 1.
    ''' Matching follows the Dictionary's comparison of VertexNormal3D keys. Example: two triangles
    ''' with the same normal on all six vertices give one entry with Count 6.
    ''' </summary>
    Public Function GetNormals() As Dictionary(Of VertexNormal3D, NormalCount)
        Dim dict As New Dictionary(Of VertexNormal3D, NormalCount)
        Dim vn As VertexNormal3D
        Dim nvnc As NormalCount
        For Each tri In _Triangles
            vn = New VertexNormal3D(tri.Vertex1.Xn, tri.Vertex1.Yn, tri.Vertex1.Zn)
            ' A NormalCount is built for every vertex but is only stored when the normal is new.
            nvnc = New NormalCount(vn)
            If Not dict.ContainsKey(vn) Then
                dict.Add(vn, nvnc)
            Else
                dict(vn).Count += 1
            End If

            vn = New VertexNormal3D(tri.Vertex2.Xn, tri.Vertex2.Yn, tri.Vertex2.Zn)
            nvnc = New NormalCount(vn)
            If Not dict.ContainsKey(vn) Then
                dict.Add(vn, nvnc)
            Else
                dict(vn).Count += 1
            End If

            vn = New VertexNormal3D(tri.Vertex3.Xn, tri.Vertex3.Yn, tri.Vertex3.Zn)
            nvnc = New NormalCount(vn)
            If Not dict.ContainsKey(vn) Then
                dict.Add(vn, nvnc)
            Else
                dict(vn).Count += 1
            End If
        Next

        Return dict
    End Function

    ''' <summary>
    ''' Adds up each triangle's area from its three edge lengths, so an empty list returns 0.
    ''' </summary>
    Public Function GetArea() As Double
        Dim sum As Double
        For Each tr In _Triangles
            sum += GetTriangleArea(GetDist(tr.Vertex1, tr.Vertex2), GetDist(tr.Vertex2, tr.Vertex3), GetDist(tr.Vertex3, tr.Vertex1))
        Next
        Return sum
    End Function


    Public Function GetXMax() As Double
        ' The flag b lets the first triangle seed the result, so an all-negative surface does not
        ' report the starting 0.
        Dim b As Boolean = True
        Dim res As Double = 0

        Dim curr As Double
        For Each tri In _Triangles
            curr = GetXMaxOfTriangle(tri)
            If b Then
                res = curr
                b = False
            ElseIf res < curr Then
                res = curr
            End If
        Next
        Return res
    End Function


    ''' <summary>
    ''' Same first-triangle seeding as GetXMax, but the smallest value is kept.
    ''' </summary>
    Public Function GetXMin() As Double
        Dim b As Boolean = True
        Dim res As Double = 0

        Dim curr As Double
        For Each tri In _Triangles
            curr = GetXMinOfTriangle(tri)
            If b Then
                res = curr
                b = False
            ElseIf res > curr Then
                res = curr
            End If
        Next
        Return res
    End Function
    ''' <summary>
    ''' Largest vertex Y of any triangle, seeded by the first triangle.
    ''' </summary>
    Public Function GetYMax() As Double
        Dim b As Boolean = True
        Dim res As Double = 0

        Dim curr As Double
        For Each tri In _Triangles
            curr = GetYMaxOfTriangle(tri)
            If b Then
                res = curr
                b = False
            ElseIf res < curr Then
                res = curr
            End If
        Next
        Return res
    End Function


    ''' <summary>
    ''' Smallest vertex Y of any triangle, seeded by the first triangle.
    ''' </summary>
    Public Function GetYMin() As Double
        Dim b As Boolean = True
        Dim res As Double = 0

        Dim curr As Double
        For Each tri In _Triangles
            curr = GetYMinOfTriangle(tri)
            If b Then
                res = curr
                b = False
            ElseIf res > curr Then
                res = curr
            End If
        Next
        Return res
    End Function
    ''' <summary>
    ''' Largest vertex Z of any triangle, seeded by the first triangle.
    ''' </summary>
    Public Function GetZMax() As Double
        Dim b As Boolean = True
        Dim res As Double = 0

        Dim curr As Double
        For Each tri In _Triangles
            curr = GetZMaxOfTriangle(tri)
            If b Then
                res = curr
                b = False
            ElseIf res < curr Then
                res = curr
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Smallest vertex Z of any triangle, seeded by the first triangle.
    ''' </summary>
    Public Function GetZMin() As Double
        Dim b As Boolean = True
        Dim res As Double = 0

        Dim curr As Double
        For Each tri In _Triangles
            curr = GetZMinOfTriangle(tri)
            If b Then
                res = curr
                b = False
            ElseIf res > curr Then
                res = curr
            End If
        Next
        Return res
    End Function

    ''' <summary>
    ''' Starts at Vertex1 and replaces the value only with a strictly larger one, so ties keep the
    ''' earlier vertex.
    ''' </summary>
    Private Function GetXMaxOfTriangle(ByVal tri As Triangle3DWithNormals) As Double
        Dim t = tri.Vertex1.X
        If t < tri.Vertex2.X Then
            t = tri.Vertex2.X
        End If
        If t < tri.Vertex3.X Then
            t = tri.Vertex3.X
        End If

        Return t
    End Function


    Private Function GetXMinOfTriangle(ByVal tri As Triangle3DWithNormals) As Double
        Dim res As Double
        res = tri.Vertex1.X
        If res > tri.Vertex2.X Then
            res = tri.Vertex2.X
        End If
        If res > tri.Vertex3.X Then
            res = tri.Vertex3.X
        End If

        Return res
    End Function

    Private Function GetYMaxOfTriangle(ByVal tri As Triangle3DWithNormals) As Double
        Dim t = tri.Vertex1.Y
        If t < tri.Vertex2.Y Then
            t = tri.Vertex2.Y
        End If
        If t < tri.Vertex3.Y Then
            t = tri.Vertex3.Y
        End If

        Return t
    End Function


    Private Function GetYMinOfTriangle(ByVal tri As Triangle3DWithNormals) As Double
        Dim res As Double = 0
        res = tri.Vertex1.Y
        If res > tri.Vertex2.Y Then
            res = tri.Vertex2.Y
        End If
        If res > tri.Vertex3.Y Then
            res = tri.Vertex3.Y
        End If

        Return res
    End Function

    Private Function GetZMaxOfTriangle(ByVal tri As Triangle3DWithNormals) As Double
        Dim t = tri.Vertex1.Z
        If t < tri.Vertex2.Z Then
            t = tri.Vertex2.Z
        End If
        If t < tri.Vertex3.Z Then
            t = tri.Vertex3.Z
        End If

        Return t
    End Function


    Private Function GetZMinOfTriangle(ByVal tri As Triangle3DWithNormals) As Double
        Dim res As Double
        res = tri.Vertex1.Z
        If res > tri.Vertex2.Z Then
            res = tri.Vertex2.Z
        End If
        If res > tri.Vertex3.Z Then
            res = tri.Vertex3.Z
        End If

        Return res
    End Function
    ''' <summary>
    ''' Heron's formula: res is half the perimeter, and the area is the square root of
    ''' res(res-a)(res-b)(res-c). Example: sides 3, 4 and 5 give res 6, then x = 6*3*2*1 = 36 and an
    ''' area of 6.
    ''' </summary>
    Private Function GetTriangleArea(ByVal a As Double, ByVal b As Double, ByVal c As Double) As Double
        Dim res As Double
        Dim x As Double
        res = (a + b + c) / 2
        Dim f As Double
        x = res * (res - a) * (res - b) * (res - c)
        ' A flat (collinear) triangle gives x = 0, and rounding can make x slightly negative, so
        ' both cases return 0 instead of taking a root.
        If x > 0 Then
            f = System.Math.Sqrt(x)
            ' The root passes through Single before it is returned as Double, so each triangle's
            ' area keeps only single precision.
            Return Convert.ToSingle(f)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Straight-line distance between the two vertex positions, with their normals ignored.
    ''' Example: (0,0,0) and (3,4,0) give 5.
    ''' </summary>
    Private Function GetDist(ByVal p1 As Vertex3DWithNormal, ByVal p2 As Vertex3DWithNormal) As Double
        Dim v1 = New Math.Double.Vector3(p1.X, p1.Y, p1.Z)
        Dim v2 = New Math.Double.Vector3(p2.X, p2.Y, p2.Z)

        Dim v = CType(v1 - v2, Math.Double.Vector3)

        Return v.Length
    End Function

    ''' <summary>
    ''' Pairs one vertex normal with the number of vertices found carrying it. GetNormals raises
    ''' Count through its setter.
    ''' </summary>
    Public Class NormalCount
        Private _VertexNormal As VertexNormal3D
        Private _Count As Integer

        Public Sub New(ByVal vertexNormal As VertexNormal3D)
            _VertexNormal = vertexNormal
            ' Starts at 1 because a NormalCount is created when its normal is first seen.
            _Count = 1
        End Sub

        Public ReadOnly Property VertexNormal As VertexNormal3D
            Get
                Return _VertexNormal
            End Get
        End Property

        Public Property Count As Integer
            Get
                Return _Count
            End Get
            Set(ByVal value As Integer)
                _Count = value
            End Set
        End Property
    End Class
End Class
End Namespace
