' Models an infinite plane as a normal and a point, and caches three values at construction: a
' rounded normal, the constant d = -(n·p) of the plane equation, and a hash built from both.
' Either constructor fills these values. Equals and GetHashCode then compare only the cached
' normal, d and hash, so the same plane given with opposite normals counts as equal. The Normal
' and Point setters do not recompute d or the hash, so values assigned after construction are not
' seen by Equals or GetHashCode.
Imports Belritro.Simplebim.Developer.Core.Math.Double

Namespace ReferenceGeometry

    ''' <summary>
    ''' Represents a mathematical <strong>Plane</strong> entity.
    ''' </summary>
    Public Class Plane
        Implements IEquatable(Of Plane)

        ''' <summary>
        ''' Half-width of the open interval used by PointIsOnForwardPlaneSide.
        ''' </summary>
        Private Shared ReadOnly EPSILON As Double
        Private Shared ReadOnly DISTANCE_PRECISION As Double

        Private m_Normal As VertexNormal3D
        Private m_Point As Vertex3D

        ''' <summary>
        ''' Constant d in ax+by+cz+d=0, equal to -(n·p) for the rounded normal. It equals the signed
        ''' offset from the origin only when the normal has unit length.
        ''' </summary>
        Private m_shortestDistanceToOrigin As Double

        ''' <summary>
        ''' Built from the absolute values of a, b, c and d. Flipping the normal also negates d, so
        ''' it leaves the hash unchanged, as Equals requires for planes it counts equal.
        ''' </summary>
        Private m_hashCode As Integer

#Region "Constructors"

        ''' <summary>
        ''' Runs once before the type is first used and sets both read-only tolerances.
        ''' </summary>
        Shared Sub New()
            EPSILON = 0D

            DISTANCE_PRECISION = 0.175D
        End Sub


        Public Sub New(ByVal normal As VertexNormal3D, ByVal point As Vertex3D)
            ' The point is kept exactly as given and is not moved onto any other plane
            ' representation.
            Me.Point = point

            Dim nDirection As New Vector3(normal.Xn, normal.Yn, normal.Zn)
            Dim nPosition As New Vector3(point.X, point.Y, point.Z)
            nDirection.Norm()

            ' Components are rounded to six decimals and stored as Single, so nearly identical
            ' normals compare and hash alike. Example: normal (0,0,1) and point (1,1,3) give a,b,c
            ' = 0,0,1 and d = -3.
            Dim a As Single = CSng(System.Math.Round(nDirection.mX, 6))
            Dim b As Single = CSng(System.Math.Round(nDirection.mY, 6))
            Dim c As Single = CSng(System.Math.Round(nDirection.mZ, 6))

            Me.Normal = New VertexNormal3D(a, b, c)

            m_shortestDistanceToOrigin = -a * nPosition.mX - b * nPosition.mY - c * nPosition.mZ

            m_hashCode = System.Math.Abs(a).GetHashCode() Xor System.Math.Abs(b).GetHashCode() Xor System.Math.Abs(c).GetHashCode() Xor System.Math.Abs(m_shortestDistanceToOrigin).GetHashCode()
        End Sub


        ''' <summary>
        ''' Same caching as the other constructor, but it takes vectors, and Norm is called on the
        ''' passed normal itself.
        ''' </summary>
        Public Sub New(ByVal normal As Vector3, ByVal point As Vector3)
            Me.Point = New Vertex3D(point.mX, point.mY, point.mZ)
            normal.Norm()
            Dim a As Single = CSng(System.Math.Round(normal.mX, 6))
            Dim b As Single = CSng(System.Math.Round(normal.mY, 6))
            Dim c As Single = CSng(System.Math.Round(normal.mZ, 6))

            Me.Normal = New VertexNormal3D(a, b, c)
            m_shortestDistanceToOrigin = -a * point.mX - b * point.mY - c * point.mZ

            m_hashCode = System.Math.Abs(a).GetHashCode() Xor System.Math.Abs(b).GetHashCode() Xor System.Math.Abs(c).GetHashCode() Xor System.Math.Abs(m_shortestDistanceToOrigin).GetHashCode()
        End Sub

#End Region 'Constructors

#Region "Properties"

        Public Property Normal() As VertexNormal3D
            Get
                Return m_Normal
            End Get
            Set(ByVal value As VertexNormal3D)
                m_Normal = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the <see cref="Vertex3D">Vertex3D</see> on the plane.
        ''' </summary>
        Public Property Point() As Vertex3D
            Get
                Return m_Point
            End Get
            Set(ByVal value As Vertex3D)
                m_Point = value
            End Set
        End Property

#End Region 'Properties

        Public Overrides Function GetHashCode() As Integer
            Return m_hashCode
        End Function

        Public Overloads Function Equals(ByVal other As Plane) As [Boolean] Implements IEquatable(Of Plane).Equals
            Dim equal As [Boolean]

            If other Is Nothing Then
                Return False
            End If

            ' Cheap rejection comes first: planes that Equals accepts share a hash, because the
            ' hash is built from absolute values.
            If m_hashCode <> other.m_hashCode Then
                Return False
            End If

            Dim v As Vector3 = New Vector3(m_Normal.Xn, m_Normal.Yn, m_Normal.Zn)

            Dim u As Vector3 = New Vector3(other.m_Normal.Xn, other.m_Normal.Yn, other.m_Normal.Zn)
            ' The cross product has length exactly zero only for parallel normals. No tolerance is
            ' applied here, so only the rounding in the constructors lets close normals match.
            Dim angle As Double = v.Cross(u).Length()

            If angle <> 0 Then
                Return False
            End If

            ' The sign of the dot product picks the orientation: same-facing normals need equal d,
            ' and opposite-facing ones need d negated. Example: normal (0,0,1) through (0,0,2) has
            ' d = -2, while normal (0,0,-1) through the same point has d = 2. The dot product is
            ' -1, and -2 = -(2), so the planes are equal.
            Dim sdot As Double = v.Dot(u)
            If sdot > 0 Then
                If m_shortestDistanceToOrigin <> other.m_shortestDistanceToOrigin Then
                    Return False
                End If
                equal = True
            Else
                If m_shortestDistanceToOrigin <> -other.m_shortestDistanceToOrigin Then
                    Return False
                End If
                equal = True
            End If

            Return equal
        End Function

        ''' <summary>
        ''' Computes -(n·q) for the query point and returns True only when that value lies strictly
        ''' between -EPSILON and EPSILON. The plane's own d takes no part in the test.
        ''' </summary>
        Private Function PointIsOnForwardPlaneSide(ByVal a As Vertex3D) As Boolean
            Dim q As Vector3 = New Vector3(a.X, a.Y, a.Z)

            Dim n As Vector3 = New Vector3(Normal.Xn, Normal.Yn, Normal.Zn)
            Dim d As Double = -n.mX * q.mX - n.mY * q.mY - n.mZ * q.mZ

            If d > -EPSILON AndAlso d < EPSILON Then
                Return True
            End If

            Return False
        End Function

        Public Function PointPlaneDistance(ByVal point As Vector3) As Double
            ' Signed distance along the normal, measured from the stored point. It is positive on
            ' the side the normal faces and scaled by the normal's length. Example: normal
            ' (0,0,1), point (0,0,2) and query (5,5,7) give 5.
            Return Normal.Xn * (point.mX - Me.Point.X) + Normal.Yn * (point.mY - Me.Point.Y) + Normal.Zn * (point.mZ - Me.Point.Z)
        End Function

        ''' <summary>
        ''' Returns the shortest distance to origin vector.
        ''' </summary>
        ''' <returns>shortest distance to origin vector.</returns>
        Public Function GetShortestDistanceToOriginVector() As Vector3
            ' Scales the normal by d. For normal (0,0,1) and d = -2 this returns (0,0,-2).
            Return (New Vector3(Normal.Xn, Normal.Yn, Normal.Zn)) * m_shortestDistanceToOrigin
        End Function

        ''' <summary>
        ''' Returns the shortest distance to origin.
        ''' </summary>
        ''' <returns>shortest distance to origin</returns>
        Public Function GetShortestDistanceToOrigin() As Double
            Return m_shortestDistanceToOrigin
        End Function

        Public Shared Operator =(ByVal left As Plane, ByVal right As Plane) As Boolean
            ' Two Nothing operands are equal. Otherwise a non-Nothing left side defers to Equals,
            ' which returns False for a Nothing right side.
            Return (left Is Nothing AndAlso right Is Nothing) OrElse (Not left Is Nothing AndAlso left.Equals(right))
        End Operator


        Public Shared Operator <>(ByVal left As Plane, ByVal right As Plane) As Boolean
            Return Not (left = right)
        End Operator

    End Class

End Namespace
