Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace Partitioning
    ''' <summary>
    ''' The triangles of one chunk part, written from the members that TrianglePartDataStandard
    ''' overrides (it was defined nowhere). A part holds the triangles in one form; a form that a
    ''' part does not hold is not supported.
    ''' </summary>
    Friend MustInherit Class TrianglePartData

        ''' <summary>
        ''' Counts start at zero and change only when a subclass calls the matching Set method; the
        ''' base class never updates them itself.
        ''' </summary>
        Private _triangleCount As Integer
        Private _triangleVerticiesCount As Integer
        Private _normalCount As Integer

        Friend ReadOnly Property TriangleCount() As Integer
            Get
                Return _triangleCount
            End Get
        End Property

        Friend ReadOnly Property TriangleVerticiesCount() As Integer
            Get
                Return _triangleVerticiesCount
            End Get
        End Property

        Friend ReadOnly Property NormalCount() As Integer
            Get
                Return _normalCount
            End Get
        End Property

        ''' <summary>
        ''' Subclasses must keep these counts in step with what they actually store, because the
        ''' Friend properties return the stored numbers and nothing recounts them.
        ''' </summary>
        Protected Sub SetTriangleCount(count As Integer)
            _triangleCount = count
        End Sub

        Protected Sub SetTriangleVerticiesCount(count As Integer)
            _triangleVerticiesCount = count
        End Sub

        Protected Sub SetNormalCount(count As Integer)
            _normalCount = count
        End Sub

        ''' <summary>
        ''' The base reports False; the property is Overridable so a subclass can report True
        ''' alongside its own overrides of the WithNormals members.
        ''' </summary>
        Friend Overridable ReadOnly Property VerticiesHaveNormals() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Every Add and AddWithNormals overload in the base throws NotSupportedException, so a
        ''' subclass overrides only the input layouts it accepts, and calling any other overload
        ''' fails at run time, not at compile time.
        ''' </summary>
        Friend Overridable Sub Add(triangles As IEnumerable(Of Triangle3D), verticiesCount As Integer)
            Throw New NotSupportedException()
        End Sub

        Friend Overridable Sub AddWithNormals(triangles As IEnumerable(Of Triangle3DWithNormals), verticiesCount As Integer)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' The array overloads take raw buffers plus start positions and counts; the base never
        ''' reads them, so their meaning is set entirely by the overriding class.
        ''' </summary>
        Friend Overridable Sub Add(verticies As Double(), indicies As Integer(), indexStart As Integer, triangleCount As Integer)
            Throw New NotSupportedException()
        End Sub

        Friend Overridable Sub AddWithNormals(verticies As Double(), indicies As Integer(), indexStart As Integer, triangleCount As Integer)
            Throw New NotSupportedException()
        End Sub

        Friend Overridable Sub Add(verticies As Double(), indicies As Integer(), indexOverlap As Integer(), indexStart As Integer, indexCount As Integer, triangleCount As Integer)
            Throw New NotSupportedException()
        End Sub

        Friend Overridable Sub AddWithNormals(verticies As Double(), indicies As Integer(), indexOverlap As Integer(), indexStart As Integer, indexCount As Integer, triangleCount As Integer)
            Throw New NotSupportedException()
        End Sub

        Friend Overridable Sub Add(verticies As Double(), indicies As Integer(), triangleOverlap As Integer(), normals As Double(), indexStart As Integer, indexCount As Integer, pseudoIndexStart As Integer, triangleCount As Integer)
            Throw New NotSupportedException()
        End Sub

        Friend Overridable Sub AddWithNormals(verticies As Double(), indicies As Integer(), triangleOverlap As Integer(), normals As Double(), indexStart As Integer, indexCount As Integer, pseudoIndexStart As Integer, triangleCount As Integer)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Reading back follows the same rule as adding: the base throws, so only the collection
        ''' type a subclass overrides can be requested.
        ''' </summary>
        Friend Overridable Function GetCollection() As Triangle3DCollection
            Throw New NotSupportedException()
        End Function

        Friend Overridable Function GetCollectionWithNormals() As Triangle3DWithNormalsCollection
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Unlike the other members, the base Close does nothing instead of throwing, so it can be
        ''' called on every part whatever form it holds.
        ''' </summary>
        Friend Overridable Sub Close()
        End Sub

    End Class
End Namespace
