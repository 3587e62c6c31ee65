Namespace ReferenceGeometry
<System.Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")> Public Structure Position3D
	Implements IComparable(Of Position3D)
	Implements IEquatable(Of Position3D)

	''' <summary>
	''' Create a Position3D
	''' </summary>
	Public Sub New(x As Single, y As Single, z As Single)
		' The read-only auto-properties can be set only here, so a point never changes after
		' construction.
		_X = x
		_Y = y
		_Z = z
	End Sub
	''' <summary>
	''' The X value of the Point
	''' </summary>
	Public ReadOnly Property X As Single

	''' <summary>
	''' The Y value of the Point
	''' </summary>
	Public ReadOnly Property Y As Single

	''' <summary>
	''' The Z value of the Point
	''' </summary>
	Public ReadOnly Property Z As Single

	''' <summary>
	''' Will return true if the point passed here has the same values
	''' as the point that this method is called from
	''' </summary>
	''' <param name="obj">The (Position3D) object to compare to</param>
	''' <returns>True if the points are the same; false otherwise</returns>
	Public Overloads Function Equals(obj As Position3D) As Boolean Implements IEquatable(Of Position3D).Equals
		' Coordinates must match exactly, with no tolerance, so values reached by different
		' arithmetic can compare unequal.
		Return Not (Me.Z <> obj.Z OrElse Me.Y <> obj.Y OrElse Me.X <> obj.X)
	End Function
	Public Overrides Function GetHashCode() As Integer
		' XOR of the three hashes is order-blind, so (1,2,3) and (3,2,1) share a hash, and two
		' equal coordinates cancel: (5,5,7) hashes like 7 alone.
		Return Me.X.GetHashCode Xor Me.Y.GetHashCode Xor Me.Z.GetHashCode
	End Function
	''' <inheritdoc/>
	Public Shared Operator =(left As Position3D, right As Position3D) As Boolean
		If (CObj(left) Is Nothing) Then Return CObj(right) Is Nothing
		Return left.Equals(right)
	End Operator
	''' <inheritdoc/>
	Public Shared Operator <>(left As Position3D, right As Position3D) As Boolean
		' Defined through = so that both operators always agree with Equals.
		Return Not left = right
	End Operator
	''' <inheritdoc/>
	Public Function CompareTo(other As Position3D) As Integer Implements IComparable(Of Position3D).CompareTo
		' Orders by X first; Y and then Z only break ties, so (1,9,9) sorts before (2,0,0).
		If Me.X > other.X Then
			Return 1
		ElseIf Me.X < other.X Then
			Return -1
		ElseIf Me.Y > other.Y Then
			Return 1
		ElseIf Me.Y < other.Y Then
			Return -1
		ElseIf Me.Z > other.Z Then
			Return 1
		ElseIf Me.Z < other.Z Then
			Return -1
		Else
			Return 0
		End If
	End Function
End Structure
''' <inheritdoc cref="ReferenceGeometry.Position3D"/>
<System.Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")> Public Structure Position3DDouble
	Implements IComparable(Of Position3DDouble)
	Implements IEquatable(Of Position3DDouble)

	''' <inheritdoc cref="ReferenceGeometry.Position3D.New"/>
	Public Sub New(x As Double, y As Double, z As Double)
		_X = x
		_Y = y
		_Z = z
	End Sub
	''' <inheritdoc/>
	Public ReadOnly Property X As Double
	''' <inheritdoc/>
	Public ReadOnly Property Y As Double
	''' <inheritdoc/>
	Public ReadOnly Property Z As Double

	''' <inheritdoc cref="ReferenceGeometry.Position3D.Equals" select="summary|param|returns"/>
	Public Overloads Function Equals(obj As Position3DDouble) As Boolean Implements IEquatable(Of Position3DDouble).Equals
		' Uses exact Double equality in the same way as the single-precision Equals.
		Return Me.Z = obj.Z AndAlso Me.Y = obj.Y AndAlso Me.X = obj.X
	End Function
	''' <inheritdoc/>
	Public Overrides Function GetHashCode() As Integer
		Return Me.X.GetHashCode Xor Me.Y.GetHashCode Xor Me.Z.GetHashCode
	End Function
	''' <inheritdoc/>
	Public Shared Operator =(left As Position3DDouble, right As Position3DDouble) As Boolean
		If (CObj(left) Is Nothing) Then Return CObj(right) Is Nothing
		Return left.Equals(right)
	End Operator
	''' <inheritdoc/>
	Public Shared Operator <>(left As Position3DDouble, right As Position3DDouble) As Boolean
		Return Not left = right
	End Operator
	''' <inheritdoc cref="ReferenceGeometry.Position3D.CompareTo" select="summary|param|returns"/>
	Public Function CompareTo(other As Position3DDouble) As Integer Implements IComparable(Of Position3DDouble).CompareTo
		' Same X, then Y, then Z order as the single-precision CompareTo.
		If Me.X > other.X Then
			Return 1
		ElseIf Me.X < other.X Then
			Return -1
		ElseIf Me.Y > other.Y Then
			Return 1
		ElseIf Me.Y < other.Y Then
			Return -1
		ElseIf Me.Z > other.Z Then
			Return 1
		ElseIf Me.Z < other.Z Then
			Return -1
		Else
			Return 0
		End If
	End Function
End Structure
End Namespace
