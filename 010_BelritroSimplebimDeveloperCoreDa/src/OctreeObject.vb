' An immutable record that ties a vertex with its normal to host, face and vertex identifiers.
' Equality compares all four values, and the hash is computed once at construction.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

''' <summary>
''' Definiert Objekte die in Octree platziert werden können
''' </summary>
''' <remarks>Ein Objekt ergibt sich aus der Vertex3D an HostID</remarks>
Public Class OctreeObject
    Implements IEquatable(Of OctreeObject)

    Private ReadOnly _vertex As Vertex3DWithNormal
    Private ReadOnly _hostID As Integer
    Private ReadOnly _faceID As Integer
    Private ReadOnly _vertexID As Integer
    Private ReadOnly _hash As Integer

    Public Sub New(vertex As Vertex3DWithNormal, hostID As Integer, faceID As Integer, vertexID As Integer)
        _vertex = vertex
        _hostID = hostID
        _faceID = faceID
        _vertexID = vertexID
        ' The fields are read-only, so the cached hash stays valid for the object's lifetime.
        ' Integer.GetHashCode returns the value itself, so all four parts are simply XORed
        ' together. XOR ignores order: FaceID 3 with VertexID 5 hashes the same as FaceID 5 with
        ' VertexID 3, and Equals then tells them apart.
        _hash = Me.Vertex.GetHashCode() Xor Me.HostID.GetHashCode() Xor Me.FaceID Xor Me.VertexID
    End Sub

    Public ReadOnly Property Vertex As Vertex3DWithNormal
        Get
            Return _vertex
        End Get
    End Property

    Public ReadOnly Property HostID As Integer
        Get
            Return _hostID
        End Get
    End Property

    Public ReadOnly Property FaceID As Integer
        Get
            Return _faceID
        End Get
    End Property

    Public ReadOnly Property VertexID As Integer
        Get
            Return _vertexID
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        Return _hash
    End Function

    ''' <summary>
    ''' Any argument that is not an OctreeObject, including Nothing, returns False; all others go to
    ''' the typed overload.
    ''' </summary>
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
        If (TypeOf obj Is OctreeObject) Then
            Return Me.Equals(DirectCast(obj, OctreeObject))
        Else
            Return False
        End If
    End Function

    Public Overloads Function Equals(other As OctreeObject) As Boolean Implements IEquatable(Of OctreeObject).Equals

        If other Is Nothing Then
            Return False
        End If

        ' Uses the vertex type's <> operator. The checks run in order, and the first mismatch
        ' returns False.
        If Me.Vertex <> other.Vertex Then
            Return False
        End If

        If Me.HostID <> other.HostID Then
            Return False
        End If

        If Me.FaceID <> other.FaceID Then
            Return False
        End If

        If Me.VertexID <> other.VertexID Then
            Return False
        Else
            Return True
        End If

    End Function
End Class
