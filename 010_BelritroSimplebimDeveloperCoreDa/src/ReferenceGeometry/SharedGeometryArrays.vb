Imports System.Runtime.CompilerServices

Namespace ReferenceGeometry
''' <summary>
''' Represents a 3D point in double precision floating point coordinates.
''' </summary>
<DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
Public Structure Position3DDouble
    Implements IComparable(Of Position3DDouble)
    Implements IEquatable(Of Position3DDouble)

    ''' <summary>
    ''' The fields are read-only, so an instance never changes after construction and can be used as
    ''' a dictionary or set key.
    ''' </summary>
    Private ReadOnly _x As Double
    Private ReadOnly _y As Double
    Private ReadOnly _z As Double
    ''' <summary>
    ''' Creates a new instance with the specified coordinates
    ''' </summary>
    ''' <param name="x">The X coordinate</param>
    ''' <param name="y">The Y coordinate</param>
    ''' <param name="z">The Z coordinate</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New(x As Double, y As Double, z As Double)
        _x = x
        _y = y
        _z = z
    End Sub
    ''' <summary>
    ''' The X coordinate
    ''' </summary>
    Public ReadOnly Property X As Double
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _x
        End Get
    End Property

    ''' <summary>
    ''' The Y coordinate
    ''' </summary>
    Public ReadOnly Property Y As Double
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _y
        End Get
    End Property

    ''' <summary>
    ''' The Z coordinate
    ''' </summary>
    Public ReadOnly Property Z As Double
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _z
        End Get
    End Property
    ''' <summary>
    ''' Tests for equality. Requires X, Y, and Z to be equal in both instances.
    ''' </summary>
    ''' <param name="obj">The object to compare with this one</param>
    ''' <returns>True if X, Y, and Z are equal in both instances, false otherwise.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overloads Function Equals(obj As Position3DDouble) As Boolean Implements IEquatable(Of Position3DDouble).Equals
        ' Numeric comparison is used, so 0.0 and -0.0 count as equal. Double.GetHashCode on .NET
        ' Framework returns 0 for both, so the hash stays consistent with this test.
        Return Me.X = obj.X AndAlso Me.Y = obj.Y AndAlso Me.Z = obj.Z
    End Function

    ''' <summary>
    ''' Creates a hash code for this instance.
    ''' </summary>
    ''' <returns>A hash code for this instance</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overrides Function GetHashCode() As Integer
        ' XOR ignores coordinate order, so (1, 2, 3) and (3, 2, 1) get the same hash. Any two
        ' equal coordinates cancel out, so (5, 5, 7) hashes like 7 alone. Equals still tells such
        ' values apart.
        Return _x.GetHashCode() Xor _y.GetHashCode() Xor _z.GetHashCode()
    End Function

    ''' <summary>
    ''' Compares two instances for equality.
    ''' </summary>
    ''' <param name="left">The first instance</param>
    ''' <param name="right">The second instance</param>
    ''' <returns>True, if left equals right; false otherwise.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Operator =(left As Position3DDouble, right As Position3DDouble) As Boolean
        ' A boxed structure is never Nothing, so the result always comes from Equals.
        Return If(CObj(left) IsNot Nothing, left.Equals(right), CObj(right) Is Nothing)
    End Operator

    ''' <summary>
    ''' Compares two instances for inequality.
    ''' </summary>
    ''' <param name="left">The first instance</param>
    ''' <param name="right">The second instance</param>
    ''' <returns>True, if left does not equal right; false otherwise.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Operator <>(left As Position3DDouble, right As Position3DDouble) As Boolean
        Return Not (left = right)
    End Operator


    ''' <summary>
    ''' Orders by X first, then Y, then Z. For example, (1, 9, 9) sorts before (2, 0, 0), and (1, 2,
    ''' 3) sorts before (1, 2, 4). It returns 0 exactly where the = comparisons in Equals all hold,
    ''' so sorting and equality agree.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function CompareTo(other As Position3DDouble) As Integer Implements IComparable(Of Position3DDouble).CompareTo
        If X > other.X Then
            Return 1
        ElseIf X < other.X Then
            Return -1
        ElseIf Y > other.Y Then
            Return 1
        ElseIf Y < other.Y Then
            Return -1
        ElseIf Z > other.Z Then
            Return 1
        ElseIf Z < other.Z Then
            Return -1
        Else
            Return 0
        End If
    End Function

End Structure

''' <summary>
''' Represents a 3D rotation in single precision floating point coordinates.
''' </summary>
<DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
Public Structure Rotation3D
    Implements IComparable(Of Rotation3D)
    Implements IEquatable(Of Rotation3D)

    ''' <summary>
    ''' Single precision, unlike the Double fields of Position3DDouble. Values that differ only
    ''' beyond single precision collapse to the same stored value.
    ''' </summary>
    Private ReadOnly _x As Single
    Private ReadOnly _y As Single
    Private ReadOnly _z As Single
    ''' <summary>
    ''' Creates a new instance with the specified coordinates
    ''' </summary>
    ''' <param name="x">The X coordinate</param>
    ''' <param name="y">The Y coordinate</param>
    ''' <param name="z">The Z coordinate</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub New(x As Single, y As Single, z As Single)
        _x = x
        _y = y
        _z = z
    End Sub
    ''' <summary>
    ''' The X coordinate
    ''' </summary>
    Public ReadOnly Property X As Single
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _x
        End Get
    End Property

    ''' <summary>
    ''' The Y coordinate
    ''' </summary>
    Public ReadOnly Property Y As Single
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _y
        End Get
    End Property

    ''' <summary>
    ''' The Z coordinate
    ''' </summary>
    Public ReadOnly Property Z As Single
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _z
        End Get
    End Property
    ''' <summary>
    ''' Tests for equality. Requires X, Y, and Z to be equal in both instances.
    ''' </summary>
    ''' <param name="obj">The object to compare with this one</param>
    ''' <returns>True if X, Y, and Z are equal in both instances, false otherwise.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overloads Function Equals(obj As Rotation3D) As Boolean Implements IEquatable(Of Rotation3D).Equals
        ' Same rule as Position3DDouble.Equals: numeric equality per component, with 0.0 equal to
        ' -0.0.
        Return Me.X = obj.X AndAlso Me.Y = obj.Y AndAlso Me.Z = obj.Z
    End Function

    ''' <summary>
    ''' Creates a hash code for this instance.
    ''' </summary>
    ''' <returns>A hash code for this instance</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Overrides Function GetHashCode() As Integer
        ' Same order-independent XOR as Position3DDouble, so permuted components collide.
        Return _x.GetHashCode() Xor _y.GetHashCode() Xor _z.GetHashCode()
    End Function

    ''' <summary>
    ''' Compares two instances for equality.
    ''' </summary>
    ''' <param name="left">The first instance</param>
    ''' <param name="right">The second instance</param>
    ''' <returns>True, if left equals right; false otherwise.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Operator =(left As Rotation3D, right As Rotation3D) As Boolean
        Return If(CObj(left) IsNot Nothing, left.Equals(right), CObj(right) Is Nothing)
    End Operator

    ''' <summary>
    ''' Compares two instances for inequality.
    ''' </summary>
    ''' <param name="left">The first instance</param>
    ''' <param name="right">The second instance</param>
    ''' <returns>True, if left does not equal right; false otherwise.</returns>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Operator <>(left As Rotation3D, right As Rotation3D) As Boolean
        Return Not (left = right)
    End Operator


    ''' <summary>
    ''' Same lexicographic X, Y, Z order as Position3DDouble.CompareTo.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function CompareTo(other As Rotation3D) As Integer Implements IComparable(Of Rotation3D).CompareTo
        If X > other.X Then
            Return 1
        ElseIf X < other.X Then
            Return -1
        ElseIf Y > other.Y Then
            Return 1
        ElseIf Y < other.Y Then
            Return -1
        ElseIf Z > other.Z Then
            Return 1
        ElseIf Z < other.Z Then
            Return -1
        Else
            Return 0
        End If
    End Function

End Structure
''' <summary>
''' Process-wide scratch buffers that are reused across model instances. The buffers only ever grow.
''' Each one starts as Nothing until its Set...Size method is first called.
''' </summary>
Public NotInheritable Class SharedGeometryArrays

    <MethodImpl(MethodImplOptions.NoInlining)>
    Shared Sub New()
    End Sub
    ''' <summary>
    ''' Private so that the class cannot be instantiated; all state is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' None of the members below take this lock themselves. Callers must hold it for the whole span
    ''' from resizing through the last read or write of a buffer. Otherwise another thread can
    ''' replace or overwrite the array in between.
    ''' </summary>
    Private Shared ReadOnly _sharedGeometryArraysLock As New Object
    Public Shared ReadOnly Property SharedGeometryArraysLock As Object
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Return _sharedGeometryArraysLock
        End Get
    End Property
    Private Shared _instanceVerticesDouble As Double()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceVertices() As Double()
        ' Returns the live shared array, not a copy. It is Nothing before SetInstanceVerticesSize
        ' is called. Its length can exceed the data currently in use, because the buffer never
        ' shrinks.
        Return _instanceVerticesDouble
    End Function
    Private Shared _instanceVerticesSingle As Single()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceVerticesSingle() As Single()
        Return _instanceVerticesSingle
    End Function
    Private Shared _instanceNormalsDouble As Double()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceNormals() As Double()
        Return _instanceNormalsDouble
    End Function
    Private Shared _instanceNormalsSingle As Single()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceNormalsSingle() As Single()
        Return _instanceNormalsSingle
    End Function
    Private Shared _instanceIndicesInteger As Integer()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceIndicesInteger() As Integer()
        Return _instanceIndicesInteger
    End Function
    Private Shared _instanceFacesInteger As Integer()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceFacesInteger() As Integer()
        Return _instanceFacesInteger
    End Function

    Private Shared _instanceIndicesIntegerHelper As Long()
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceIndicesIntegerHelper() As Long()
        Return _instanceIndicesIntegerHelper
    End Function
    Private Shared _instanceIndicesUInteger As UInteger()
    <CLSCompliant(False)>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Function InstanceIndicesUInteger() As UInteger()
        Return _instanceIndicesUInteger
    End Function
    ''' <summary>
    ''' Resizes the array for <see cref="_instanceVerticesDouble"/>.
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">Specifies the array to be of this length. </param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceVerticesSize(size As Integer)
        ' size is a minimum capacity, not an exact length. If the array is already at least that
        ' long, it is kept as is, including leftover values from earlier use. For example, a
        ' length of 100 followed by a call with 60 keeps 100. A call with 150 then gives 150
        ' elements with the first 100 preserved and the rest zero.
        If _instanceVerticesDouble Is Nothing Then
            ' A size of 0 gives an empty array rather than Nothing.
            _instanceVerticesDouble = New Double(size - 1) {}
        ElseIf _instanceVerticesDouble.Length < size Then
            ' ReDim Preserve allocates a new array and copies the old contents into it. Any
            ' reference fetched before this call still points to the old, shorter array, so fetch
            ' the buffer again after resizing.
            ReDim Preserve _instanceVerticesDouble(size - 1)
        End If
    End Sub

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceVerticesSingleSize(size As Integer)
        ' Same grow-only rule as SetInstanceVerticesSize, applied to the single-precision vertex
        ' buffer.
        If _instanceVerticesSingle Is Nothing Then
            _instanceVerticesSingle = New Single(size - 1) {}
        ElseIf _instanceVerticesSingle.Length < size Then
            ReDim Preserve _instanceVerticesSingle(size - 1)
        End If
    End Sub

    ''' <summary>
    ''' Resizes the array for <see cref="_instanceIndicesInteger"/>.
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">Specifies the array to be of this length. </param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceIndicesIntegerSize(size As Integer)
        ' Same grow-only rule. Existing indices stay in place, and any newly added slots are zero.
        If _instanceIndicesInteger Is Nothing Then
            _instanceIndicesInteger = New Integer(size - 1) {}
        ElseIf _instanceIndicesInteger.Length < size Then
            ReDim Preserve _instanceIndicesInteger(size - 1)
        End If

    End Sub

    ''' <summary>
    ''' Resizes the array for <see cref="_instanceFacesInteger"/>
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">If Resizes the array for  this length</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceFacesIntegerSize(size As Integer)
        ' Same grow-only rule, applied to the face buffer.
        If _instanceFacesInteger Is Nothing Then
            _instanceFacesInteger = New Integer(size - 1) {}
        ElseIf _instanceFacesInteger.Length < size Then
            ReDim Preserve _instanceFacesInteger(size - 1)
        End If
    End Sub

    ''' <summary>
    ''' Resizes the array for <see cref="_instanceIndicesIntegerHelper"/>
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">If Resizes the array for  this length</param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceIndicesIntegerHelperSize(size As Integer)
        ' Same grow-only rule, applied to the Long helper buffer.
        If _instanceIndicesIntegerHelper Is Nothing Then
            _instanceIndicesIntegerHelper = New Long(size - 1) {}
        ElseIf _instanceIndicesIntegerHelper.Length < size Then
            ReDim Preserve _instanceIndicesIntegerHelper(size - 1)
        End If

    End Sub


    ''' <summary>
    ''' Resizes the array for <see cref="_instanceNormalsDouble"/>.
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">Specifies the array to be of this length. </param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceNormalsSize(size As Integer)
        ' Same grow-only rule. A previously longer buffer keeps its old tail values.
        If _instanceNormalsDouble Is Nothing Then
            _instanceNormalsDouble = New Double(size - 1) {}

        ElseIf _instanceNormalsDouble.Length < size Then
            ReDim Preserve _instanceNormalsDouble(size - 1)
        End If
    End Sub

    ''' <summary>
    ''' Resizes the array for <see cref="_instanceNormalsSingle"/>.
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">Specifies the array to be of this length. </param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceNormalsSingleSize(size As Integer)
        ' Same grow-only rule, applied to the single-precision normal buffer.
        If _instanceNormalsSingle Is Nothing Then
            _instanceNormalsSingle = New Single(size - 1) {}
        ElseIf _instanceNormalsSingle.Length < size Then
            ReDim Preserve _instanceNormalsSingle(size - 1)
        End If
    End Sub

    ''' <summary>
    ''' Resizes the array for <see cref="_instanceIndicesUInteger"/>.
    ''' <para>If the specified length is larger than the current array,
    ''' a new array is created and the contents copied/></para>
    ''' </summary>
    ''' <param name="size">Specifies the array to be of this length. </param>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Shared Sub SetInstanceIndicesUIntegerSize(size As Integer)
        ' Same grow-only rule. The element type is UInteger, but size is still an Integer count.
        If _instanceIndicesUInteger Is Nothing Then
            _instanceIndicesUInteger = New UInteger(size - 1) {}
        ElseIf _instanceIndicesUInteger.Length < size Then

            ReDim Preserve _instanceIndicesUInteger(size - 1)
        End If
    End Sub

End Class
End Namespace
