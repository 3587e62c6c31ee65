Imports Belritro.Simplebim.Developer.Core.DataCube
Imports jalroNia.Core.Geometry
Imports jalroNia.Core.[Shared]

Namespace ReferenceGeometry


''' <summary>
''' Represents a plane for clipping purposes.
''' </summary>
<DebuggerDisplay("ID={ID}, X={X}, Y={Y}, Z={Z}, Xn={Xn}, Yn={Yn}, Zn={Zn}")>
Public Structure ClippingPlane
    Implements IComparable(Of ClippingPlane)
    Implements IEquatable(Of ClippingPlane)

    ''' <summary>
    ''' Set only in the constructor, so a plane never changes after creation.
    ''' </summary>
    Private _location As Vertex3D
    Private _direction As VertexNormal3D

    ''' <summary>
    ''' Creates a plane defined by its unique string ID and location and direction vector components.
    ''' </summary>
    Sub New(id As String, x As Double, y As Double, z As Double, xn As Double, yn As Double, zn As Double)
        ' A read-only auto property can only be set here, through its backing field.
        _ID = id
        _location = New Vertex3D(x, y, z)
        _direction = New VertexNormal3D(xn, yn, zn)
    End Sub

    ''' <summary>
    ''' Returns the unique string ID of the Clipping Plane.
    ''' </summary>
    Public ReadOnly Property ID As String

    ''' <summary>
    ''' Returns the location point coordinates of the plane.
    ''' </summary>
    Public ReadOnly Property Location As Vertex3D
        Get
            Return _location
        End Get
    End Property

    ''' <summary>
    ''' Gets the direction vector of the plane.
    ''' </summary>
    Public ReadOnly Property Direction As VertexNormal3D
        Get
            Return _direction
        End Get
    End Property

    '''<summary>
    '''Returns the X coordinate of the plane position point.
    '''</summary>
    Public ReadOnly Property X As Double
        Get
            Return _location.X
        End Get
    End Property

    '''<summary>
    '''Returns the Y coordinate of the plane position point.
    '''</summary>
    Public ReadOnly Property Y As Double
        Get
            Return _location.Y
        End Get
    End Property

    '''<summary>
    '''Returns the Z coordinate of the plane position point.
    '''</summary>
    Public ReadOnly Property Z As Double
        Get
            Return _location.Z
        End Get
    End Property

    '''<summary>
    '''Returns the X component of the plane direction vector.
    '''</summary>
    Public ReadOnly Property Xn As Double
        Get
            Return _direction.Xn
        End Get
    End Property

    '''<summary>
    '''Returns the Y component of the plane direction vector.
    '''</summary>
    Public ReadOnly Property Yn As Double
        Get
            Return _direction.Yn
        End Get
    End Property

    '''<summary>
    '''Returns the Z component of the plane direction vector.
    '''</summary>
    Public ReadOnly Property Zn As Double
        Get
            Return _direction.Zn
        End Get
    End Property


#Region "IEquatable implementation"

    Public Overloads Function Equals(obj As ClippingPlane) As Boolean Implements IEquatable(Of ClippingPlane).Equals
        ' All three parts must match. Keep GetHashCode built from the same three parts so that
        ' equal planes hash alike.
        Return ((Me.ID = obj.ID) AndAlso (Me.Location = obj.Location) AndAlso (Me.Direction = obj.Direction))
    End Function

#End Region

#Region "Overriden methods"

    Public Overrides Function GetHashCode() As Integer
        ' XOR of the three part hashes, matching the parts Equals compares.
        Return (If(Me.ID, String.Empty).GetHashCode() Xor Me.Location.GetHashCode() Xor Me.Direction.GetHashCode())
    End Function

    Public Shared Operator =(left As ClippingPlane, right As ClippingPlane) As Boolean
        ' The operator delegates to Equals, so = and <> agree with IEquatable.
        If CObj(left) IsNot Nothing Then Return left.Equals(right) Else Return CObj(right) Is Nothing
    End Operator

    Public Shared Operator <>(left As ClippingPlane, right As ClippingPlane) As Boolean
        Return Not (left = right)
    End Operator

#End Region

#Region "IComparable implementation"

    ''' <summary>
    ''' Orders by location first and uses direction only to break ties. ID is never compared, so two
    ''' planes with different IDs can compare as 0 while Equals returns False.
    ''' </summary>
    Public Function CompareTo(other As ClippingPlane) As Integer Implements IComparable(Of ClippingPlane).CompareTo
        Dim result As Integer
        Dim thisPosition As Vertex3D = Me.Location
        Select Case thisPosition.CompareTo(other.Location)
            Case Is = 0
                Dim thisDirection As VertexNormal3D = Me.Direction
                result = thisDirection.CompareTo(other.Direction)
            Case Is = 1 : Return 1
            Case Is = -1 : Return -1
        End Select
        Return result
    End Function


#End Region

    Public Overrides Function ToString() As String
        ' The language resource must hold placeholders {0} to {6} in this order: ID, X, Y, Z, Xn,
        ' Yn, Zn.
        Return String.Format(Core.Language.LNG_TXT033, Me.ID, Me.X, Me.Y, Me.Z, Me.Xn, Me.Yn, Me.Zn)
    End Function

End Structure

''' <summary>
''' Event arguments related to 3DActor's transformation.
''' </summary>
Public Class Actor3DTransformationChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Friend, so only this assembly can create these arguments and raise the event.
    ''' </summary>
    Friend Sub New(actor As Actor3D)
        _Actor = actor
    End Sub

    ''' <summary>
    ''' Gets actor that has been transformed.
    ''' </summary>
    Public ReadOnly Property Actor As Actor3D

End Class

End Namespace
