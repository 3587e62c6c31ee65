' Defines value-type geometry records (face bounds, features made of shells, and single-precision
' points) that read themselves from a BinaryReader and write themselves to a BinaryWriter. Each
' reading constructor takes leading type and flag fields, then an Int32 count, then that many
' child records. Each write method must therefore emit fields in exactly the order its constructor
' reads them. List properties create an empty list on first access, so a default structure writes
' a zero count instead of failing. Point3D also supplies value equality, hashing and an
' X-then-Y-then-Z ordering.
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports System.IO

Namespace Geometry
''' <summary>
''' Represents a 3D face bound
''' </summary>
Public Structure FaceBound3D
    Private _Points As List(Of Point3D)
    Private _Orientation As Boolean
    Private _BoundaryType As GeometryType

    Sub New(points As List(Of Point3D), orientation As Boolean, boundaryType As GeometryType)
        _Points = points
        _Orientation = orientation
        _BoundaryType = boundaryType
    End Sub

    Public ReadOnly Property Points As List(Of Point3D)
        Get
            ' A default FaceBound3D holds no list, so one is created here and callers see an empty
            ' list rather than Nothing.
            If _Points Is Nothing Then _Points = New List(Of Point3D)
            Return _Points
        End Get
    End Property

    Public ReadOnly Property Orientation As Boolean
        Get
            Return _Orientation
        End Get
    End Property

    Public ReadOnly Property BoundaryType As GeometryType
        Get
            Return _BoundaryType
        End Get
    End Property


    Sub New(ByVal reader As BinaryReader)
        ' The read order is boundary type byte, orientation Boolean, Int32 point count, then the
        ' points; AppendToBinaryStream writes the same order.
        Me._BoundaryType = reader.ReadByte
        Me._Orientation = reader.ReadBoolean
        Dim i, ct As Integer
        ct = reader.ReadInt32
        ' 12 is the serialized size of one Point3D (three 4-byte singles). For example, a count of
        ' 1,000,000 with 120 bytes left gives an initial capacity of 10, though the loop still
        ' reads the full count.
        Me._Points = New List(Of Point3D)(ListCapacity(reader, ct, 12))
        For i = 1 To ct
            Me._Points.Add(New Point3D(reader))
        Next
    End Sub

    ''' <summary>
    ''' Returns a safe initial list capacity: it rejects negative counts, returns 0 for streams
    ''' whose length is unknown, and otherwise never exceeds the number of items that could fit in
    ''' the remaining bytes. For example, count 50, 300 bytes left and size 12 gives Min(50, 25) =
    ''' 25.
    ''' </summary>
    Private Shared Function ListCapacity(ByVal reader As BinaryReader, ByVal count As Integer, ByVal minItemSize As Integer) As Integer
        If count < 0 Then Throw New InvalidDataException("Negative element count in binary stream.")
        Dim s As Stream = reader.BaseStream
        If s Is Nothing OrElse Not s.CanSeek Then Return 0
        ' If the position is already past the end, this clamps the remaining byte count to 0
        ' instead of letting it go negative.
        Dim remaining As Long = System.Math.Max(0L, s.Length - s.Position)
        Return CInt(System.Math.Min(CLng(count), remaining \ minItemSize))
    End Function

    Sub AppendToBinaryStream(ByVal writer As BinaryWriter)
        writer.Write(Me._BoundaryType)
        writer.Write(Me._Orientation)

        ' Going through the Points property means a structure with no list writes a count of 0.
        writer.Write(Me.Points.Count)
        For Each p In Me.Points
            p.AppendToBinaryStream(writer)
        Next

    End Sub


End Structure

''' <summary>
''' Represents a 3D feature (Building, Defining section, Architectural element, etc.)
''' </summary>
''' <remarks>This implements a 3D feature by the definition of a list of shells. This list theorically can be empty</remarks>
Public Structure Feature3D
    Private _Shells As List(Of Shell3D)
    Private _ItemType As GeometryType

    Sub New(shells As List(Of Shell3D), itemType As GeometryType)
        _Shells = shells
        _ItemType = itemType
    End Sub

    Public ReadOnly Property ItemType As GeometryType
        Get
            Return _ItemType
        End Get
    End Property


    Public ReadOnly Property Shells As List(Of Shell3D)
        Get
            If _Shells Is Nothing Then _Shells = New List(Of Shell3D)
            Return _Shells
        End Get
    End Property

    Sub New(ByVal reader As BinaryReader)
        Dim ct, i As Integer

        ' The read order is item type byte, Int32 shell count, then each shell;
        ' AppendToBinaryStream must match it.
        Me._ItemType = reader.ReadByte

        ct = reader.ReadInt32

        ' A minimum size of 1 byte per shell only caps the capacity at the remaining byte count.
        ' For example, 5000 shells with 200 bytes left gives a capacity of 200.
        Me._Shells = New List(Of Shell3D)(ListCapacity(reader, ct, 1))

        For i = 1 To ct
            _Shells.Add(New Shell3D(reader))
        Next

    End Sub
    Private Shared Function ListCapacity(ByVal reader As BinaryReader, ByVal count As Integer, ByVal minItemSize As Integer) As Integer
        If count < 0 Then Throw New InvalidDataException("Negative element count in binary stream.")
        Dim s As Stream = reader.BaseStream
        If s Is Nothing OrElse Not s.CanSeek Then Return 0
        Dim remaining As Long = System.Math.Max(0L, s.Length - s.Position)
        Return CInt(System.Math.Min(CLng(count), remaining \ minItemSize))
    End Function

    Sub AppendToBinaryStream(ByVal writer As BinaryWriter)
        writer.Write(Me._ItemType)
        writer.Write(Me.Shells.Count)

        For Each p In Me.Shells
            p.AppendToBinaryStream(writer)
        Next
    End Sub

End Structure



''' <summary>
''' Represents a fast 3D point
''' </summary>
<System.Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
Public Structure Point3D
    Implements System.IComparable(Of Point3D)
    Implements IEquatable(Of Point3D)

    ''' <summary>
    ''' Single precision keeps each serialized point at 12 bytes.
    ''' </summary>
    Private _X As Single
    Private _Y As Single
    Private _Z As Single

    ''' <summary>
    ''' X coordinate, must be linked to BaseCoord3D.EastWestCell (Right positive)
    ''' </summary>
    Public ReadOnly Property X As Single
        Get
            Return _X
        End Get
    End Property

    ''' <summary>
    ''' Y coordinate, must be linked to BaseCoord3D.NorthSouthCell (Backwards positive)
    ''' </summary>
    Public ReadOnly Property Y As Single
        Get
            Return _Y
        End Get
    End Property
    ''' <summary>
    ''' Z coordinate, must be linked to BaseCoord3D.AltitudeAboveMSL (Up positive)
    ''' </summary>
    Public ReadOnly Property Z As Single
        Get
            Return _Z
        End Get
    End Property


    Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Me._X = x
        Me._Y = y
        Me._Z = z
    End Sub
    ''' <summary>
    ''' Compares this point with another
    ''' </summary>
    Public Overloads Function Equals(obj As Point3D) As Boolean Implements IEquatable(Of Point3D).Equals
        ' Coordinates are compared exactly, with no tolerance, so points that differ only by
        ' rounding are not equal.
        Return Me.Z = obj.Z AndAlso Me.Y = obj.Y AndAlso Me.X = obj.X
    End Function
    Public Overrides Function GetHashCode() As Integer

        ' XOR ignores coordinate order, so (1,2,3) and (3,2,1) produce the same hash code.
        Return Me.X.GetHashCode Xor Me.Y.GetHashCode Xor Me.Z.GetHashCode

    End Function
    Public Shared Operator =(ByVal left As Point3D, ByVal right As Point3D) As Boolean

        If CObj(left) Is Nothing Then
            Return CObj(right) Is Nothing
        Else
            Return left.Equals(right)
        End If

    End Operator
    Public Shared Operator <>(ByVal left As Point3D, ByVal right As Point3D) As Boolean
        Return Not left = right
    End Operator
    ''' <summary>
    ''' Orders points by X, then by Y, then by Z. For example, (1,5,0) against (1,2,9) has equal X,
    ''' and Y 5 &gt; 2 returns 1.
    ''' </summary>
    Public Function CompareTo(ByVal other As Point3D) As Integer Implements System.IComparable(Of Point3D).CompareTo
        If Me.X > other.X Then
            Return 1
        ElseIf Me.X < other.X Then
            Return -1
        Else
            If Me.Y > other.Y Then
                Return 1
            ElseIf Me.Y < other.Y Then
                Return -1
            Else
                If Me.Z > other.Z Then
                    Return 1
                ElseIf Me.Z < other.Z Then
                    Return -1
                Else
                    Return 0
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads X, Y and Z in the same order that AppendToBinaryStream writes them.
    ''' </summary>
    Sub New(ByVal reader As BinaryReader)
        Me._X = reader.ReadSingle
        Me._Y = reader.ReadSingle
        Me._Z = reader.ReadSingle
    End Sub
    Sub AppendToBinaryStream(ByVal writer As BinaryWriter)
        writer.Write(Me.X)
        writer.Write(Me.Y)
        writer.Write(Me.Z)
    End Sub

    ''' <summary>
    ''' Writes the same 12-byte X, Y, Z encoding as AppendToBinaryStream into a new
    ''' ContiguousMemoryStream and returns the result of its ToArray.
    ''' </summary>
    Function GetAsBinary(cube As Cube) As Byte()

        Dim cms As ContiguousMemoryStream
        Dim bw As BinaryWriter

        cms = New ContiguousMemoryStream
        bw = New BinaryWriter(cms)

        AppendToBinaryStream(bw)

        Return cms.ToArray

    End Function


End Structure

End Namespace
