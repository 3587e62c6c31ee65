Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Runtime.InteropServices

Namespace ReferenceGeometry

    ''' <summary>
    ''' Event arguments to be parsed to the <see cref="Actor3DGeometryChangedEventHandler"/> EventHandler
    ''' </summary>
    Public Class Actor3DGeometryChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Create a new instance of Actor3DGeometryChangedEventArgs.
        ''' </summary>
        ''' <param name="actor">The raised Actor3D instance.</param>
        ''' <param name="changeType"> The Actors change type.</param>
        Friend Sub New(ByVal actor As Actor3D, ByVal changeType As ActorChangeType)
            ' This constructor is Friend, so only code in this assembly can create these event
            ' arguments. Both values are fixed once it has run.
            Me.Actor = actor
            Me.ChangeType = changeType
        End Sub

        ''' <summary>
        ''' Gets the change type of the <see cref="Actor3D" /> instance.
        ''' </summary>
        Public ReadOnly Property ChangeType As ActorChangeType

        ''' <summary>
        ''' Gets the Actor3D instance that caused the event to occur.
        ''' </summary>
        Public ReadOnly Property Actor As Actor3D

    End Class

    ''' <summary>
    ''' Defines the Axis-Aligned Bounding Box for reference geometry objects, in world coordinates. It includes no orientation.
    ''' </summary>
    <DebuggerDisplay("XMin={XMin}, YMin={YMin}, ZMin={ZMin},XMax={XMax}, YMax={YMax}, ZMax={ZMax}")>
    Public Structure AxisAlignedBoundingBox
        Implements IComparable(Of AxisAlignedBoundingBox)
        Implements IEquatable(Of AxisAlignedBoundingBox)

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AxisAlignedBoundingBox"/> structure using the specified
        ''' coordinates for the three extrema points of the box.
        ''' </summary>
        ''' <param name="xMin">The value of the XMin coordinate.</param>
        ''' <param name="yMin">The value of the YMin coordinate.</param>
        ''' <param name="zMin">The value of the ZMin coordinate.</param>
        ''' <param name="xMax">The value of the XMax coordinate.</param>
        ''' <param name="yMax">The value of the YMax coordinate.</param>
        ''' <param name="zMax">The value of the ZMax coordinate.</param>
        Public Sub New(ByVal xMin As Single, ByVal yMin As Single, ByVal zMin As Single, ByVal xMax As Single, ByVal yMax As Single, ByVal zMax As Single)
            ' CDbl widens each Single exactly, so the stored Double keeps Single precision. For
            ' example, 0.1F is stored as 0.100000001490116 and not as 0.1.
            _XMin = CDbl(xMin)
            _YMin = CDbl(yMin)
            _ZMin = CDbl(zMin)

            _XMax = CDbl(xMax)
            _YMax = CDbl(yMax)
            _ZMax = CDbl(zMax)

            ' A box is only marked as having a value here, in the other constructor, or through
            ' SetAABB and AdjustAABB. A default instance has HasValue False and all bounds at
            ' zero.
            Me.HasValue = True
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="AxisAlignedBoundingBox"/> structure using the specified
        ''' coordinates for the three extrema points of the box.
        ''' </summary>
        ''' <param name="xMin">The value of the XMin coordinate.</param>
        ''' <param name="yMin">The value of the YMin coordinate.</param>
        ''' <param name="zMin">The value of the ZMin coordinate.</param>
        ''' <param name="xMax">The value of the XMax coordinate.</param>
        ''' <param name="yMax">The value of the YMax coordinate.</param>
        ''' <param name="zMax">The value of the ZMax coordinate.</param>
        Public Sub New(ByVal xMin As Double, ByVal yMin As Double, ByVal zMin As Double, ByVal xMax As Double, ByVal yMax As Double, ByVal zMax As Double)
            _XMin = xMin
            _YMin = yMin
            _ZMin = zMin

            _XMax = xMax
            _YMax = yMax
            _ZMax = zMax

            Me.HasValue = True
        End Sub

        ''' <summary>
        ''' Gets a non-null AxisAlignedBoundingBox structure.
        ''' </summary>
        ''' <remarks>
        ''' To be AxisAlignedBoundingBox is considered null if can hold at least one element.
        ''' </remarks>
        Public ReadOnly Property HasValue As Boolean

        ''' <summary>
        ''' Gets the XMin coordinate of AABB structure.
        ''' </summary>
        Public ReadOnly Property XMin As Double

        ''' <summary>
        ''' Gets the YMin coordinate of AABB structure.
        ''' </summary>
        Public ReadOnly Property YMin As Double

        ''' <summary>
        ''' Gets the ZMin coordinate of AABB structure.
        ''' </summary>
        Public ReadOnly Property ZMin As Double

        ''' <summary>
        ''' Gets the XMax coordinate of AABB structure.
        ''' </summary>
        Public ReadOnly Property XMax As Double

        ''' <summary>
        ''' Gets the YMax coordinate of AABB structure.
        ''' </summary>
        Public ReadOnly Property YMax As Double

        ''' <summary>
        ''' Gets the ZMax coordinate of AABB structure.
        ''' </summary>
        Public ReadOnly Property ZMax As Double

        ''' <summary>
        ''' Set the AABB elements by copying another one.
        ''' </summary>
        ''' <param name="otherAABB">The AABB structure to be copied.</param>
        ''' <remarks>
        ''' Use this procedure in order to change the current AABB.
        ''' </remarks>
        Public Sub SetAABB(ByVal otherAABB As AxisAlignedBoundingBox)
            ' This is a structure, so the copy lands only in the instance the call is made on.
            ' Calling it on a copy returned by a property or read from a ReadOnly field leaves the
            ' stored box unchanged.
            _XMin = otherAABB.XMin
            _YMin = otherAABB.YMin
            _ZMin = otherAABB.ZMin
            _XMax = otherAABB.XMax
            _YMax = otherAABB.YMax
            _ZMax = otherAABB.ZMax
            ' HasValue becomes True here whatever the HasValue of otherAABB was.
            _HasValue = True
        End Sub

        ''' <summary>
        ''' Adjust the current AABB according to another one.
        ''' </summary>
        ''' <param name="otherAABB">The AABB structure that will adjust the current AABB.</param>
        ''' <remarks>
        ''' Use this procedure in order to adjust the current AABB.
        ''' </remarks>
        Public Sub AdjustAABB(ByVal otherAABB As AxisAlignedBoundingBox)
            ' Each axis widens independently, so the result is the smallest box holding both.
            ' Example: (0,0,0)-(1,1,1) adjusted by (-2,0.5,0)-(0.5,3,1) becomes (-2,0,0)-(1,3,1).
            ' A bound is only ever moved outward, so adjusting by a box already inside this one
            ' changes nothing. A box with no value takes the other box's bounds as they are.
            If Not _HasValue Then
                SetAABB(otherAABB)
                Return
            End If
            If XMin > otherAABB.XMin Then
                _XMin = otherAABB.XMin
            End If
            If XMax < otherAABB.XMax Then
                _XMax = otherAABB.XMax
            End If
            If YMin > otherAABB.YMin Then
                _YMin = otherAABB.YMin
            End If
            If YMax < otherAABB.YMax Then
                _YMax = otherAABB.YMax
            End If
            If ZMin > otherAABB.ZMin Then
                _ZMin = otherAABB.ZMin
            End If
            If ZMax < otherAABB.ZMax Then
                _ZMax = otherAABB.ZMax
            End If
            ' HasValue is set even when no bound moved, so after this call the box always reports
            ' a value.
            _HasValue = True
        End Sub

        ''' <summary>
        ''' Gets the AABB as a 6-double array.
        ''' </summary>
        Public Function GetAABBArray() As Double()
            ' The order is the three minimums followed by the three maximums. Each call builds a
            ' new array, so changing it does not affect the box.
            Dim retValue As Double() = {XMin, YMin, ZMin, XMax, YMax, ZMax}
            Return retValue
        End Function

        ''' <summary>
        ''' Determines whether two AABB instances are equal.
        ''' </summary>
        ''' <param name="obj">The AxisAlignedBoundingBox instance to compare with the current one.</param>
        ''' <returns>
        ''' True, if the specified AxisAlignedBoundingBox is equal to the current AxisAlignedBoundingBox.
        ''' </returns>
        Public Overloads Function Equals(obj As AxisAlignedBoundingBox) As Boolean Implements IEquatable(Of AxisAlignedBoundingBox).Equals
            ' All six bounds must match exactly. HasValue is not compared, so a default box equals
            ' a box built from six zeros.
            If XMin = obj.XMin AndAlso YMin = obj.YMin AndAlso ZMin = obj.ZMin AndAlso XMax = obj.XMax AndAlso YMax = obj.YMax AndAlso ZMax = obj.ZMax Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' This uses the same six fields as Equals, so boxes that are equal always give the
            ' same hash.
            Return XMin.GetHashCode() Xor YMin.GetHashCode() Xor ZMin.GetHashCode() Xor XMax.GetHashCode() Xor YMax.GetHashCode() Xor ZMax.GetHashCode()
        End Function

        Public Shared Operator =(ByVal left As AxisAlignedBoundingBox, ByVal right As AxisAlignedBoundingBox) As Boolean
            If (CObj(left) Is Nothing) Then
                Return (CObj(right) Is Nothing)
            End If

            Return left.Equals(right)
        End Operator

        Public Shared Operator <>(ByVal left As AxisAlignedBoundingBox, ByVal right As AxisAlignedBoundingBox) As Boolean
            Return Not (left = right)
        End Operator

        ''' <summary>
        ''' Compares this instance to a specified object and returns an indication of their
        ''' relative AABB.
        ''' </summary>
        ''' <param name="other">The other AxisAlignedBoundingBox instance.</param>
        ''' <returns>
        ''' A number less than zero if this instance is less than other. Zero if this instance equals other. A number greater 
        ''' than zero if this instance is greater than other.
        ''' </returns>
        Public Function CompareTo(other As AxisAlignedBoundingBox) As Integer Implements IComparable(Of AxisAlignedBoundingBox).CompareTo
            ' Boxes are ordered field by field in the order XMin, YMin, ZMin, XMax, YMax, ZMax,
            ' and the first field that differs decides. Example: a box with XMin 1 sorts before
            ' one with XMin 2, whatever the other five fields hold.
            If XMin < other.XMin Then
                Return -1
            End If
            If XMin > other.XMin Then
                Return 1
            End If
            If YMin < other.YMin Then
                Return -1
            End If
            If YMin > other.YMin Then
                Return 1
            End If
            If ZMin < other.ZMin Then
                Return -1
            End If
            If ZMin > other.ZMin Then
                Return 1
            End If
            If XMax < other.XMax Then
                Return -1
            End If
            If XMax > other.XMax Then
                Return 1
            End If
            If YMax < other.YMax Then
                Return -1
            End If
            If YMax > other.YMax Then
                Return 1
            End If
            If ZMax < other.ZMax Then
                Return -1
            End If
            If ZMax > other.ZMax Then
                Return 1
            End If
            Return 0
        End Function

    End Structure

End Namespace
