' Surface holds a list of triangles whose vertices carry normals, and derives summary values from
' it on demand. GetNormals counts how many vertices share each distinct normal, GetArea adds up
' per-triangle areas from Heron's formula using edge lengths from GetEdge, and the six bound
' methods give the axis-aligned extent along X, Y and Z. The constructor keeps the caller's list
' object itself, and no result is cached. Each query therefore walks the current contents again,
' so triangles added later through Triangles or by the caller show up in the next call.
Namespace ReferenceGeometry

    Public Class Surface

        ''' <summary>
        ''' Shared with the caller and with the Triangles property; if Nothing is passed in, every
        ''' query throws when its For Each reaches this field.
        ''' </summary>
        Private _triangles As List(Of Triangle3DWithNormals)

        Public Sub New(triangles As List(Of Triangle3DWithNormals))
            _triangles = triangles
        End Sub

        Public ReadOnly Property Triangles As List(Of Triangle3DWithNormals)
            Get
                Return _triangles
            End Get
        End Property

        ''' <summary>
        ''' Each triangle adds three keys, one built from the Xn, Yn and Zn of each vertex. A
        ''' normal's first sighting stores a NormalCount starting at 1, and each later sighting
        ''' increments it. For example, two triangles whose six vertices all have normal (0,0,1)
        ''' give one entry with Count 6, provided VertexNormal3D compares equal by value. An empty
        ''' surface gives an empty dictionary.
        ''' </summary>
        Public Function GetNormals() As Dictionary(Of VertexNormal3D, NormalCount)
            Dim verticesNormalsList As Dictionary(Of VertexNormal3D, NormalCount) = New Dictionary(Of VertexNormal3D, NormalCount)()

            For Each triangle As Triangle3DWithNormals In _triangles
                Dim vertNor As VertexNormal3D = New VertexNormal3D(triangle.Vertex1.Xn, triangle.Vertex1.Yn, triangle.Vertex1.Zn)
                ' Built before the lookup but kept only when the key is new; otherwise it is
                ' discarded.
                Dim norCount As NormalCount = New NormalCount(vertNor)

                If Not verticesNormalsList.ContainsKey(vertNor) Then
                    verticesNormalsList.Add(vertNor, norCount)
                Else
                    ' NormalCount is a class, so this increments the object already stored in the
                    ' dictionary rather than a copy.
                    With verticesNormalsList(vertNor)
                        .Count += 1
                    End With
                End If

                vertNor = New VertexNormal3D(triangle.Vertex2.Xn, triangle.Vertex2.Yn, triangle.Vertex2.Zn)
                norCount = New NormalCount(vertNor)

                If Not verticesNormalsList.ContainsKey(vertNor) Then
                    verticesNormalsList.Add(vertNor, norCount)
                Else
                    With verticesNormalsList(vertNor)
                        .Count += 1
                    End With
                End If

                vertNor = New VertexNormal3D(triangle.Vertex3.Xn, triangle.Vertex3.Yn, triangle.Vertex3.Zn)
                norCount = New NormalCount(vertNor)

                If Not verticesNormalsList.ContainsKey(vertNor) Then
                    verticesNormalsList.Add(vertNor, norCount)
                Else
                    With verticesNormalsList(vertNor)
                        .Count += 1
                    End With
                End If
            Next

            Return verticesNormalsList
        End Function

        ''' <summary>
        ''' A mutable tally that pairs one normal with the number of vertices found carrying it. It
        ''' starts at 1 because GetNormals creates it on the first sighting.
        ''' </summary>
        Public Class NormalCount

            Private _vertexNormal As VertexNormal3D
            Private _Count As Integer

            Public Sub New(vertexNormal As VertexNormal3D)

                _vertexNormal = vertexNormal
                _Count = 1

            End Sub

            Public ReadOnly Property VertexNormal As VertexNormal3D
                Get
                    Return _vertexNormal
                End Get
            End Property

            Public Property Count As Integer
                Get
                    Return _Count
                End Get
                Set(value As Integer)
                    _Count = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Edge lengths come from vertex positions only, and normals play no part. For a 3-4-5
        ''' right triangle, GetHeronArea gives 6. An empty list returns 0.
        ''' </summary>
        Public Function GetArea() As Double
            Dim area As Double

            For Each triangle As Triangle3DWithNormals In _triangles

                Dim e1 As Double = GetEdge(triangle.Vertex1, triangle.Vertex2)
                Dim e2 As Double = GetEdge(triangle.Vertex2, triangle.Vertex3)
                Dim e3 As Double = GetEdge(triangle.Vertex3, triangle.Vertex1)

                area += GetHeronArea(e1, e2, e3)
            Next

            Return area
        End Function

        ''' <summary>
        ''' The first triangle seeds the running maximum, so a surface lying entirely at negative X
        ''' is not clamped up to the initial 0.0. A result of 0.0 from an empty list cannot be told
        ''' apart from a real bound at zero.
        ''' </summary>
        Public Function GetXMax() As Double
            Dim xMax As Double = 0.0

            Dim fistTime = True

            For Each triangle As Triangle3DWithNormals In _triangles

                If fistTime Then
                    xMax = GetXMax(triangle)
                    fistTime = False
                Else
                    Dim maxX As Double = GetXMax(triangle)

                    If maxX > xMax Then

                        xMax = maxX

                    End If
                End If
            Next

            Return xMax
        End Function

        ''' <summary>
        ''' Scans the three vertices in order; on ties the earlier value is kept, which does not
        ''' change the result.
        ''' </summary>
        Private Function GetXMax(tri As Triangle3DWithNormals) As Double
            Dim xMax As Double

            xMax = tri.Vertex1.X

            If xMax < tri.Vertex2.X Then

                xMax = tri.Vertex2.X

            End If

            If xMax < tri.Vertex3.X Then

                xMax = tri.Vertex3.X

            End If

            Return xMax
        End Function

        ''' <summary>
        ''' Mirrors GetXMax with the comparison reversed; the first triangle seeds the value, and an
        ''' empty list gives 0.0.
        ''' </summary>
        Public Function GetXMin() As Double
            Dim xMin As Double = 0.0

            Dim fistTime = True

            For Each triangle As Triangle3DWithNormals In _triangles

                If fistTime Then
                    xMin = GetXMin(triangle)
                    fistTime = False
                Else
                    Dim minX As Double = GetXMin(triangle)

                    If minX < xMin Then

                        xMin = minX

                    End If
                End If
            Next

            Return xMin
        End Function

        Private Function GetXMin(tri As Triangle3DWithNormals) As Double
            Dim xMin As Double

            xMin = tri.Vertex1.X

            If xMin > tri.Vertex2.X Then

                xMin = tri.Vertex2.X

            End If

            If xMin > tri.Vertex3.X Then

                xMin = tri.Vertex3.X

            End If

            Return xMin
        End Function

        ''' <summary>
        ''' Same seeding pattern as GetXMax, applied to Y.
        ''' </summary>
        Public Function GetYMax() As Double
            Dim yMax As Double = 0.0

            Dim fistTime = True

            For Each triangle As Triangle3DWithNormals In _triangles

                If fistTime Then
                    yMax = GetYMax(triangle)
                    fistTime = False
                Else
                    Dim maxY As Double = GetYMax(triangle)

                    If maxY > yMax Then

                        yMax = maxY

                    End If
                End If
            Next

            Return yMax
        End Function

        Private Function GetYMax(tri As Triangle3DWithNormals) As Double
            Dim yMax As Double

            yMax = tri.Vertex1.Y

            If yMax < tri.Vertex2.Y Then

                yMax = tri.Vertex2.Y

            End If

            If yMax < tri.Vertex3.Y Then

                yMax = tri.Vertex3.Y

            End If

            Return yMax
        End Function

        ''' <summary>
        ''' Same seeding pattern as GetXMin, applied to Y.
        ''' </summary>
        Public Function GetYMin() As Double
            Dim yMin As Double = 0.0

            Dim fistTime = True

            For Each triangle As Triangle3DWithNormals In _triangles

                If fistTime Then
                    yMin = GetYMin(triangle)
                    fistTime = False
                Else
                    Dim minY As Double = GetYMin(triangle)

                    If minY < yMin Then

                        yMin = minY

                    End If
                End If
            Next

            Return yMin
        End Function

        Private Function GetYMin(tri As Triangle3DWithNormals) As Double
            Dim yMin As Double

            yMin = tri.Vertex1.Y

            If yMin > tri.Vertex2.Y Then

                yMin = tri.Vertex2.Y

            End If

            If yMin > tri.Vertex3.Y Then

                yMin = tri.Vertex3.Y

            End If

            Return yMin
        End Function

        ''' <summary>
        ''' Same seeding pattern as GetXMax, applied to Z.
        ''' </summary>
        Public Function GetZMax() As Double
            Dim zMax As Double = 0.0

            Dim fistTime = True

            For Each triangle As Triangle3DWithNormals In _triangles

                If fistTime Then
                    zMax = GetZMax(triangle)
                    fistTime = False
                Else
                    Dim maxZ As Double = GetZMax(triangle)

                    If maxZ > zMax Then

                        zMax = maxZ

                    End If
                End If
            Next

            Return zMax
        End Function

        Private Function GetZMax(tri As Triangle3DWithNormals) As Double
            Dim zMax As Double

            zMax = tri.Vertex1.Z

            If zMax < tri.Vertex2.Z Then

                zMax = tri.Vertex2.Z

            End If

            If zMax < tri.Vertex3.Z Then

                zMax = tri.Vertex3.Z

            End If

            Return zMax
        End Function

        ''' <summary>
        ''' Same seeding pattern as GetXMin, applied to Z.
        ''' </summary>
        Public Function GetZMin() As Double
            Dim zMin As Double = 0.0

            Dim fistTime = True

            For Each triangle As Triangle3DWithNormals In _triangles

                If fistTime Then
                    zMin = GetZMin(triangle)
                    fistTime = False
                Else
                    Dim minZ As Double = GetZMin(triangle)

                    If minZ < zMin Then

                        zMin = minZ

                    End If
                End If
            Next

            Return zMin
        End Function

        Private Function GetZMin(tri As Triangle3DWithNormals) As Double
            Dim zMin As Double

            zMin = tri.Vertex1.Z

            If zMin > tri.Vertex2.Z Then

                zMin = tri.Vertex2.Z

            End If

            If zMin > tri.Vertex3.Z Then

                zMin = tri.Vertex3.Z

            End If

            Return zMin
        End Function

        ''' <summary>
        ''' Heron's formula: s is the semi-perimeter and p is the squared area. For edges 3, 4 and
        ''' 5, s = 6 and p = 6·3·2·1 = 36, giving area 6.
        ''' </summary>
        Private Function GetHeronArea(a As Double, b As Double, c As Double) As Double
            Dim area As Double
            Dim s As Double = 0.0
            Dim p As Double = 0.0

            s = (a + b + c) / 2
            p = s * (s - a) * (s - b) * (s - c)

            ' Collinear vertices give p = 0 (edges 1, 1, 2: s = 2, p = 2·1·1·0). Rounding can also
            ' push p slightly below zero. Both cases return 0 instead of taking Sqrt of a negative
            ' number, which would give NaN and poison the sum in GetArea.
            If p > 0.0 Then

                ' Convert.ToSingle narrows the root to single precision before it is stored back
                ' in a Double. Each triangle's area therefore keeps only about seven significant
                ' digits.
                area = Convert.ToSingle(System.Math.Sqrt(p))

            Else

                area = 0.0

            End If

            Return area
        End Function

        ''' <summary>
        ''' Euclidean distance between the two vertex positions, taken as the length of the
        ''' difference of two Vector3 values; the vertices' normals are ignored.
        ''' </summary>
        Private Function GetEdge(vert1 As Vertex3DWithNormal, vert2 As Vertex3DWithNormal) As Double
            Dim edge As Double

            Dim point1 As New Math.Double.Vector3(vert1.X, vert1.Y, vert1.Z)
            Dim point2 As New Math.Double.Vector3(vert2.X, vert2.Y, vert2.Z)

            edge = (point1 - point2).Length

            Return edge
        End Function

    End Class

End Namespace
