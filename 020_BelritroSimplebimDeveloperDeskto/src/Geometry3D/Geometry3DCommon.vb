' Holds two plain data types for 3D work: a point that carries an ID, x/y/z coordinates and a
' second triple of N-suffixed values, and a camera described by position, direction, up vector and
' field of view. The point's values can be changed through its properties. Two points count as
' equal by value rather than by reference, which makes them usable as dictionary keys or in sets.
' The camera accepts its three vectors as Single arrays, Double arrays or Vector3 values. It
' stores them once and only exposes them for reading.
Imports System.Math
Imports Belritro.Simplebim.Developer.Core.Math.[Double]

Namespace Geometry3D
    Public Class BelriTroPoint
        Private _x As Double
        Private _y As Double
        Private _z As Double

        Private _xn As Double
        Private _yn As Double
        Private _zn As Double

        ''' <summary>
        ''' The ID is stored with the coordinates but plays no part in Equals or GetHashCode.
        ''' </summary>
        Private _id As Integer

        Public Sub New(ByVal ID As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal xN As Double, ByVal yN As Double, ByVal zN As Double)
            Me._id = ID
            Me._x = x
            Me._y = y
            Me._z = z
            Me._xn = xN
            Me._yn = yN
            Me._zn = zN

        End Sub

        Public Property x As Double
            Get
                Return _x
            End Get
            Set(ByVal value As Double)
                _x = value
            End Set
        End Property

        Public Property y As Double
            Get
                Return _y
            End Get
            Set(ByVal value As Double)
                _y = value
            End Set
        End Property

        Public Property z As Double
            Get
                Return _z
            End Get
            Set(ByVal value As Double)
                _z = value
            End Set
        End Property

        Public Property xN As Double
            Get
                Return _xn
            End Get
            Set(ByVal value As Double)
                _xn = value
            End Set
        End Property

        Public Property yN As Double
            Get
                Return _yn
            End Get
            Set(ByVal value As Double)
                _yn = value
            End Set
        End Property

        Public Property zN As Double
            Get
                Return _zn
            End Get
            Set(ByVal value As Double)
                _zn = value
            End Set
        End Property

        Public Property ID As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                _id = value
            End Set
        End Property

        ''' <summary>
        ''' Only x, y and z feed the hash, combined with Xor. Equals requires those three to match,
        ''' so equal points always give equal hashes. The N-suffixed values and the ID are left out
        ''' here.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _x.GetHashCode Xor _y.GetHashCode Xor _z.GetHashCode
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Comparing exact runtime types means an instance of a derived class never equals a
            ' base-class instance, even when every value matches.
            If obj Is Nothing OrElse Me.GetType IsNot obj.GetType Then
                Return False
            Else
                Dim p As BelriTroPoint = DirectCast(obj, BelriTroPoint)
                ' All six Doubles must match exactly, so (1,2,3) and (1,2,3.0000001) differ. The
                ' ID is not compared, so points with IDs 5 and 9 but identical values are equal.
                If p.x = Me._x And p.y = Me._y And p.z = Me._z And p.xN = Me._xn And p.yN = Me._yn And p.zN = Me._zn Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function
    End Class

    Public Class Camera3D
        Private _pos As Vector3
        Private _dir As Vector3
        Private _up As Vector3
        Private _fov As Double


        ''' <summary>
        ''' Each array needs at least three elements; only indices 0 to 2 are read, and shorter
        ''' arrays raise IndexOutOfRangeException. The Single values are widened to Double.
        ''' </summary>
        Public Sub New(ByVal cameraPosition As Single(), ByVal cameraDirection As Single(), ByVal cameraUpVector As Single(), ByVal FOV As Double)
            Me._pos = New Vector3(CDbl(cameraPosition(0)), CDbl(cameraPosition(1)), CDbl(cameraPosition(2)))

            Me._dir = New Vector3(CDbl(cameraDirection(0)), CDbl(cameraDirection(1)), CDbl(cameraDirection(2)))

            Me._up = New Vector3(CDbl(cameraUpVector(0)), CDbl(cameraUpVector(1)), CDbl(cameraUpVector(2)))


            Me._fov = FOV
        End Sub

        ''' <summary>
        ''' Follows the same three-element rule as the Single overload, with the values copied into
        ''' new Vector3 instances unchanged.
        ''' </summary>
        Public Sub New(ByVal cameraPosition As Double(), ByVal cameraDirection As Double(), ByVal cameraUpVector As Double(), ByVal FOV As Double)

            Me._pos = New Vector3(cameraPosition(0), cameraPosition(1), cameraPosition(2))
            Me._dir = New Vector3(cameraDirection(0), cameraDirection(1), cameraDirection(2))
            Me._up = New Vector3(cameraUpVector(0), cameraUpVector(1), cameraUpVector(2))
            Me._fov = FOV
        End Sub

        ''' <summary>
        ''' Stores the given vectors as they are, without normalizing them or checking them. The FOV
        ''' is likewise kept without any range or unit check.
        ''' </summary>
        Public Sub New(ByVal cameraPosition As Vector3, ByVal cameraDirection As Vector3, ByVal cameraUpVector As Vector3, ByVal FOV As Double)

            Me._pos = cameraPosition
            Me._dir = cameraDirection
            Me._up = cameraUpVector
            Me._fov = FOV
        End Sub

        ''' <summary>
        ''' There are no setters, so a camera's position, direction, up vector and FOV stay fixed
        ''' after construction.
        ''' </summary>
        Public ReadOnly Property Position As Vector3
            Get
                Return Me._pos
            End Get
        End Property

        Public ReadOnly Property Direction As Vector3
            Get
                Return Me._dir
            End Get
        End Property

        Public ReadOnly Property UpVector As Vector3
            Get
                Return Me._up
            End Get
        End Property

        Public ReadOnly Property FOV As Double
            Get
                Return Me._fov
            End Get
        End Property
    End Class

End Namespace
