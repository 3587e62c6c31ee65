' Wraps a reference geometry's bounding box, vertex count and a caller-supplied 64-bit hash into a
' key whose equality and hashing let dictionaries or sets spot geometry that is already hosted.
' The constructor works out the 32-bit hash once. Both Equals overloads lead into the typed
' comparison, which checks the cheap long hash first, then the vertex count, then each box
' coordinate.
Namespace ReferenceGeometry

''' <summary>
'''     Class to be used to check whether new reference geometry needs to be hosted
''' </summary>
Public Class SimilarReferenceGeometry
    Implements IEquatable(Of SimilarReferenceGeometry)

    ''' <summary>
    '''     A constructor
    ''' </summary>
    ''' <param name="aabb">aabb of the reference geometry</param>
    ''' <param name="numberOfVertices">number Of vertices of the reference geometry</param>
    Public Sub New(ByVal aabb As Double(), ByVal numberOfVertices As Long, ByVal hashCode As Long)
        Me.mAabb = aabb
        Me.mNumberOfVertices = numberOfVertices
        ' Requires at least six elements in aabb. Only those six values and the vertex count feed
        ' the 32-bit hash, so objects that compare equal always hash alike.
        mhashCode = numberOfVertices.GetHashCode() Xor aabb(0).GetHashCode() Xor aabb(1).GetHashCode() Xor aabb(2).GetHashCode() Xor aabb(3).GetHashCode() Xor aabb(4).GetHashCode() Xor aabb(5).GetHashCode()
        Me.mLongHashCode = hashCode
    End Sub

    Public Function GetLongHashCode() As Long
        Return mLongHashCode
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return mhashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Nothing Then
            Return False
        End If

        If TypeOf obj Is SimilarReferenceGeometry Then
            Return Equals(CType(obj, SimilarReferenceGeometry))
        End If

        Return False

    End Function

    Public Overloads Function Equals(other As SimilarReferenceGeometry) As Boolean Implements IEquatable(Of SimilarReferenceGeometry).Equals
        ' Exits on the first differing field. The caller's long hash is compared here but is never
        ' mixed into GetHashCode.
        If Not Me.mLongHashCode = other.GetLongHashCode Then Return False
        If Not Me.mNumberOfVertices = other.mNumberOfVertices Then Return False
        If Not Me.mAabb(0) = other.mAabb(0) Then Return False
        If Not Me.mAabb(1) = other.mAabb(1) Then Return False
        If Not Me.mAabb(2) = other.mAabb(2) Then Return False
        If Not Me.mAabb(3) = other.mAabb(3) Then Return False
        If Not Me.mAabb(4) = other.mAabb(4) Then Return False
        If Not Me.mAabb(5) = other.mAabb(5) Then Return False
        Return True
    End Function

    Private mAabb As Double()
    Private mNumberOfVertices As Long
    Private mLongHashCode As Long
    Private mhashCode As Integer

End Class

End Namespace
