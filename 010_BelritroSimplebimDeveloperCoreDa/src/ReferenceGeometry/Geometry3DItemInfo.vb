' Summarizes mesh sizes for 3D geometry. One constructor copies the counts from a single
' ISerializable3DItem. Add folds further summaries into an accumulator that starts from the
' parameterless constructor. The properties only read the stored totals.
Namespace ReferenceGeometry
    Public Class Geometry3DItemInfo

#Region " Types & Objects "
        ''' <summary>
        ''' The flag is stored inverted: True means the summary holds data, so both Add and the item
        ''' constructor set it to True.
        ''' </summary>
        Private m_isEmpty As Boolean
        Private m_hasNormals As Boolean
        Private m_triangleCount As Integer
        Private m_vertexCount As Integer
        Private m_faceVertexCount As Integer
        Private m_normalCount As Integer
        Private m_faceIndiciesCount As Integer
#End Region

#Region " Constructors / initializers / finalizers "
        ''' <summary>
        ''' Starts an empty accumulator with all counts zero and IsEmpty True.
        ''' </summary>
        Friend Sub New()
            MyBase.New
            m_isEmpty = False
        End Sub

        Friend Sub New(ByVal item As ISerializable3DItem)
            MyBase.New
            m_isEmpty = True
            m_hasNormals = item.HasNormals
            m_triangleCount = item.TriangleCount
            m_vertexCount = item.VertexCount
            m_faceVertexCount = item.FaceVertexCount
            ' NormalCount takes the item's face normal count.
            m_normalCount = item.FaceNormalCount
            m_faceIndiciesCount = item.FaceIndiciesCount
        End Sub
#End Region

        ' Add 
        Friend Sub Add(other As Geometry3DItemInfo)

            ' Skips empty summaries so they cannot mark this one as non-empty.
            If other.IsEmpty Then Return

            m_isEmpty = True

            ' The normals flag only turns on: once any added summary has normals, it stays True.
            If Not Me.m_hasNormals Then
                Me.m_hasNormals = other.VerticiesHaveNormals
            End If

            ' Counts add up, so an empty accumulator plus summaries of 12 and 8 triangles gives a
            ' TriangleCount of 20.
            m_triangleCount += other.TriangleCount

            m_vertexCount += other.VertexCount

            m_faceVertexCount += other.FaceVertexCount

            m_normalCount += other.NormalCount

            m_faceIndiciesCount += other.FaceIndiciesCount


        End Sub

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                ' Negates the inverted field, so an accumulator built without an item reports True
                ' until a non-empty Add.
                Return Not Me.m_isEmpty
            End Get
        End Property


        Public ReadOnly Property VerticiesHaveNormals() As Boolean
            Get
                Return Me.m_hasNormals
            End Get
        End Property

        Public ReadOnly Property TriangleCount() As Integer
            Get
                Return Me.m_triangleCount
            End Get
        End Property

        Public ReadOnly Property VertexCount() As Integer
            Get
                Return Me.m_vertexCount
            End Get
        End Property

        Public ReadOnly Property FaceVertexCount() As Integer
            Get
                Return m_faceVertexCount
            End Get
        End Property

        Public ReadOnly Property NormalCount() As Integer
            Get
                Return Me.m_normalCount
            End Get
        End Property

        Public ReadOnly Property FaceIndiciesCount() As Integer
            Get
                Return Me.m_faceIndiciesCount
            End Get
        End Property
    End Class
End Namespace
