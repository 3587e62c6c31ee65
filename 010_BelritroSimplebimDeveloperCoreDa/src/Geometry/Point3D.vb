' An immutable single-precision 3D point with exact equality, ordering by X then Y then Z, and a
' fixed 12-byte binary form written and read back as X, Y, Z in that order.
Option Infer On

Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Geometry

    <System.Diagnostics.DebuggerDisplay("X={X}, Y={Y}, Z={Z}")>
    Public Structure Point3D
        Implements IComparable(Of Point3D)
        Implements IEquatable(Of Point3D)

        Public ReadOnly Property X As Single
        Public ReadOnly Property Y As Single
        Public ReadOnly Property Z As Single

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        ''' <summary>
        ''' Components are compared with exact floating-point equality, so no tolerance applies.
        ''' </summary>
        Public Overloads Function Equals(obj As Point3D) As Boolean Implements System.IEquatable(Of Point3D).Equals
            Return Me.X = obj.X AndAlso Me.Y = obj.Y AndAlso Me.Z = obj.Z
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' XORing the component hashes ignores their order, so (1,2,3) and (3,2,1) get the same
            ' hash, but Equals still tells them apart.
            Return Me.X.GetHashCode Xor Me.Y.GetHashCode Xor Me.Z.GetHashCode
        End Function

        Public Shared Operator =(left As Point3D, right As Point3D) As Boolean
            Return If(CObj(left) IsNot Nothing, left.Equals(right), CObj(right) Is Nothing)
        End Operator

        Public Shared Operator <>(left As Point3D, right As Point3D) As Boolean
            Return Not left = right
        End Operator

        ''' <summary>
        ''' Orders by X first, then Y, then Z. For (1,5,0) against (1,2,9), X ties and Y gives 1. A
        ''' NaN component fails both tests, so the comparison moves on to the next component.
        ''' </summary>
        Public Function CompareTo(other As Point3D) As Integer Implements System.IComparable(Of Point3D).CompareTo
            If Me.X > other.X Then
                Return 1
            ElseIf Me.X < other.X Then
                Return -1
            End If

            If Me.Y > other.Y Then
                Return 1
            ElseIf Me.Y < other.Y Then
                Return -1
            End If

            If Me.Z > other.Z Then
                Return 1
            ElseIf Me.Z < other.Z Then
                Return -1
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Reads three singles in the same order that AppendToBinaryStream writes them, so the two
        ''' methods must change together.
        ''' </summary>
        Public Sub New(reader As BinaryReader)
            X = reader.ReadSingle
            Y = reader.ReadSingle
            Z = reader.ReadSingle
        End Sub

        Public Sub AppendToBinaryStream(writer As BinaryWriter)
            writer.Write(X)
            writer.Write(Y)
            writer.Write(Z)
        End Sub

        ''' <summary>
        ''' Returns the 12 bytes that AppendToBinaryStream writes, copied out of the in-memory
        ''' stream.
        ''' </summary>
        Public Function GetAsBinary(cube As Cube) As Byte()
            Using memoryStream As New ContiguousMemoryStream()
                Dim writer As New BinaryWriter(memoryStream)
                AppendToBinaryStream(writer)
                Return memoryStream.ToArray
            End Using
        End Function
    End Structure

End Namespace
