' Stores a vertex normal as three doubles and computes a hash once, in the constructor. Equals
' compares that hash first and then each component. CompareTo orders values by X, then Y, then Z,
' so normals can be sorted or searched.
Imports Belritro.Simplebim.Developer.Core.Math

Namespace ReferenceGeometry
    <System.Diagnostics.DebuggerDisplay("Xn={Xn}, Yn={Yn}, Zn={Zn}")>
    Public Structure VertexNormal3D
        Implements IComparable(Of VertexNormal3D)
        Implements IEquatable(Of VertexNormal3D)

        Private x As Double
        Private y As Double
        Private z As Double
        ''' <summary>
        ''' Set only in the constructor. A default-initialized structure keeps zero here, which is
        ''' the same value the XOR of three 0.0 hashes gives.
        ''' </summary>
        Private hash As Integer

        Public Sub New(ByVal xn As Double, ByVal yn As Double, ByVal zn As Double)
            Me.x = xn
            Me.y = yn
            Me.z = zn
            ' XOR ignores order and cancels equal terms. (1,2,3) and (3,2,1) share a hash, and
            ' (5,5,0) hashes the same as any (a,a,0). A matching hash therefore never proves
            ' equality.
            hash = x.GetHashCode Xor y.GetHashCode Xor z.GetHashCode
        End Sub

        ''' <summary>
        ''' Gets the X coordinate.
        ''' </summary>
        Public ReadOnly Property Xn As Double
            Get
                Return x
            End Get
        End Property

        ''' <summary>
        ''' Gets the Y coordinate.
        ''' </summary>
        Public ReadOnly Property Yn As Double
            Get
                Return y
            End Get
        End Property

        ''' <summary>
        ''' Gets the Z coordinate.
        ''' </summary>
        Public ReadOnly Property Zn As Double
            Get
                Return z
            End Get
        End Property

        ''' <summary>
        ''' Checks if the given object is equal to this point.
        ''' </summary>
        ''' <param name="obj">The other VertexNormal3D</param>
        ''' <returns>A Boolean, wether this points equals to the given object</returns>
        Public Overloads Function Equals(ByVal obj As VertexNormal3D) As Boolean Implements IEquatable(Of VertexNormal3D).Equals
            ' A hash mismatch is a quick early exit. A match still needs all three components
            ' checked, because different normals can share a hash.
            If Not hash = obj.hash Then Return False
            If Not Xn = obj.Xn Then Return False
            If Not Yn = obj.Yn Then Return False
            Return Zn = obj.Zn
        End Function

        ''' <summary>
        ''' Gets the HashCode for this VertexNormal3D.
        ''' </summary>
        ''' <returns>The HashCode as an Integer value</returns>
        Public Overrides Function GetHashCode() As Integer
            Return hash
        End Function

        Public Shared Operator =(ByVal left As VertexNormal3D, ByVal right As VertexNormal3D) As Boolean
            If CObj(left) Is Nothing Then
                Return CObj(right) Is Nothing
            Else
                Return left.Equals(right)
            End If
        End Operator

        Public Shared Operator <>(ByVal left As VertexNormal3D, ByVal right As VertexNormal3D) As Boolean
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Lexicographic order: a later axis matters only when all earlier axes tie. For example,
        ''' (1,5,0) against (1,2,9) ties on X, then 5 &gt; 2 on Y, so the result is 1 and Z is never
        ''' read.
        ''' </summary>
        Public Function CompareTo(ByVal other As VertexNormal3D) As Integer Implements IComparable(Of VertexNormal3D).CompareTo
            If Xn > other.Xn Then
                Return 1
            End If
            If Xn < other.Xn Then
                Return -1
            End If
            If Yn > other.Yn Then
                Return 1
            End If
            If Yn < other.Yn Then
                Return -1
            End If
            If Zn > other.Zn Then
                Return 1
            End If
            If Zn < other.Zn Then
                Return -1
            End If
            Return 0
        End Function
    End Structure
End Namespace
