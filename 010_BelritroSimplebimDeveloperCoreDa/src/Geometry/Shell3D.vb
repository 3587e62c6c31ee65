Imports System.ComponentModel
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Geometry

#Region " RxMath types "

    ''' <summary>This class represents 3D Point in Double precision</summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class Point3DDouble

        Implements IEquatable(Of Point3DDouble)

#Region " Private fields "

        Private _x As Double
        Private _y As Double
        Private _z As Double

#End Region

#Region " Contructor "

        ''' <summary>Initializes new instance of <see cref="Point3DDouble">Point3DDouble</see>.</summary>
        ''' <param name="x">X coordinate.</param>
        ''' <param name="y">Y coordinate.</param>
        ''' <param name="z">Z coordinate.</param>
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
            Me._dimension = 3
        End Sub

        ''' <summary>Initializes new two-dimensional instance of <see cref="Point3DDouble">Point3DDouble</see>.</summary>
        ''' <param name="x">X coordinate.</param>
        ''' <param name="y">Y coordinate.</param>
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
            ' A two-dimensional point always keeps Z at 0, and Dimension tells it apart from a 3D
            ' point with Z = 0.
            Me._z = 0.0
            Me._dimension = 2
        End Sub

#End Region

#Region " Properties "

        ''' <summary>Gets or sets the X-coordinate of Vector.</summary>
        Public Property X As Double
            Get
                Return Me._x
            End Get
            Set(value As Double)
                Me._x = value
            End Set
        End Property

        ''' <summary>Gets or sets the Y-coordinate of Vector.</summary>
        Public Property Y As Double
            Get
                Return Me._y
            End Get
            Set(value As Double)
                Me._y = value
            End Set
        End Property

        ''' <summary>Gets or sets the Z-coordinate of Vector.</summary>
        Public Property Z As Double
            Get
                Return Me._z
            End Get
            Set(value As Double)
                Me._z = value
            End Set
        End Property

        Private _dimension As Integer
        ''' <summary>Gets dimension of the Vector.</summary>
        Public ReadOnly Property Dimension As Integer
            Get
                Return Me._dimension
            End Get
        End Property

#End Region

#Region " Methods "

        Public Overrides Function GetHashCode() As Integer
            ' Dimension is left out of the hash. Points that are equal always share a dimension
            ' and coordinates, so equal points still hash alike.
            Return Me._x.GetHashCode() Xor Me._y.GetHashCode() Xor Me._z.GetHashCode()
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If
            If TypeOf obj Is Point3DDouble Then
                Return Me.Equals(DirectCast(obj, Point3DDouble))
            End If
            Return False
        End Function

        ''' <summary>Compares two instances for equality.</summary>
        ''' <param name="other"><see cref="Point3DDouble">Point3DDouble</see> to compare with this instance.</param>
        ''' <returns>True, if instances are equal; otherwise false.</returns>
        Public Overloads Function Equals(other As Point3DDouble) As Boolean Implements IEquatable(Of Point3DDouble).Equals
            If other Is Nothing Then
                Return False
            End If
            ' Points of different dimension are never equal, so (1, 2) and (1, 2, 0) differ.
            ' Coordinates are compared exactly with no tolerance, so a NaN coordinate makes a
            ' point unequal even to itself.
            Return (Me.Dimension = other.Dimension) AndAlso (Me.X = other.X) AndAlso (Me.Y = other.Y) AndAlso (Me.Z = other.Z)
        End Function

        ''' <summary>Creates deep copy of this instance.</summary>
        ''' <returns>Returns reference to deep copy of this instance.</returns>
        Public Function Clone() As Point3DDouble
            ' Rebuilding through the two-argument constructor keeps the copy two-dimensional, so
            ' it stays equal to the original.
            If Me.Dimension = 2 Then
                Return New Point3DDouble(Me.X, Me.Y)
            End If
            Return New Point3DDouble(Me.X, Me.Y, Me.Z)
        End Function

        ''' <summary>Creates deep copy of this instance with conversion to other <see cref="LengthUnit">length unit</see>.</summary>
        ''' <param name="fromUnit">Unit from which the point coordinates should be converted.</param>
        ''' <param name="toUnit">Unit to which the point coordinates should be converted.</param>
        ''' <returns>Returns reference to deep copy of this instance.</returns>
        Public Function Clone(fromUnit As LengthUnit, toUnit As LengthUnit) As Point3DDouble
            ' When both units are the same, no conversion is done and the copy is exact.
            If fromUnit = toUnit Then
                Return Me.Clone()
            End If

            ' convert coordinates
            If Me.Dimension = 2 Then
                ' Z is not converted for a 2D point, so it stays 0 and the copy keeps Dimension 2.
                Return New Point3DDouble(Application.UnitUtility.ConvertMeasureValue(Me.X, fromUnit, toUnit),
                                                Application.UnitUtility.ConvertMeasureValue(Me.Y, fromUnit, toUnit))
            End If
            Return New Point3DDouble(Application.UnitUtility.ConvertMeasureValue(Me.X, fromUnit, toUnit),
                                                Application.UnitUtility.ConvertMeasureValue(Me.Y, fromUnit, toUnit),
                                                Application.UnitUtility.ConvertMeasureValue(Me.Z, fromUnit, toUnit))
        End Function

        ''' <summary>Returns string with value to be shown in debug information.</summary>
        ''' <returns>Returns string with value to be shown in debug information.</returns>
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overridable ReadOnly Property DebuggerDisplayValue() As String
            Get
                Try
                    If Me.Dimension = 2 Then
                        Return String.Format("({0}, {1})", Me.X, Me.Y)
                    Else
                        Return String.Format("({0}, {1}, {2})", Me.X, Me.Y, Me.Z)
                    End If

                Catch ex As Exception
                    ' The error message is returned so the debugger shows text instead of an
                    ' exception.
                    Return ex.Message
                End Try
            End Get
        End Property

#End Region

    End Class

#End Region

    ''' <summary>Represents boundary representation kind of geometry</summary>
    <Obsolete("This class is obsolete because it uses Single values, only Double values must be used.")>
    Public Structure Shell3D

#Region " Private Members "

        Private _faces As List(Of Face3D)
        Private _shellType As GeometryType


#End Region

#Region " Constructor "

        ''' <summary>Initializes a new instance of <see cref="Shell3D">Shell3D</see> structure.</summary>
        ''' <param name="faces">Collection of boundaries defining shell.</param>
        ''' <param name="shellType"><see cref="GeometryType">Geometry type</see> of this shell.</param>
        Public Sub New(faces As List(Of Face3D), shellType As GeometryType)
            Me._faces = faces

            Me._shellType = shellType

        End Sub

        ''' <summary>Initializes a new instance of <see cref="Shell3D">Shell3D</see> structure by loading instance data from binary stream.</summary>
        ''' <param name="reader">Binary stream to be read.</param>
        Public Sub New(reader As BinaryReader)
            Dim count As Int32
            Dim i As Int32

            ' loading a geometry type index
            Me._shellType = CType(reader.ReadByte(), GeometryType)

            ' loading of boundaries defining shell
            count = reader.ReadInt32()
            ' A negative count means corrupt data; a count of zero gives an empty list, never
            ' Nothing.
            If count < 0 Then
                Throw New InvalidDataException("Invalid face count in shell data.")
            End If
            Me._faces = New List(Of Face3D)()
            For i = 0 To count - 1
                Me._faces.Add(New Face3D(reader))
            Next

        End Sub

#End Region

#Region " Properties "

        ''' <summary>Gets collection of faces defining shell geometry.</summary>
        Public ReadOnly Property Faces() As List(Of Face3D)
            Get
                ' Faces can be Nothing after the default constructor or New(Nothing, ...). Because
                ' this is a structure, the list created here is kept only on the variable the
                ' getter ran on, not on other copies.
                If (Me._faces Is Nothing) Then
                    Me._faces = New List(Of Face3D)
                End If
                Return Me._faces
            End Get
        End Property

        ''' <summary>Gets geometry type of shell.</summary>
        Public ReadOnly Property ShellType() As GeometryType
            Get
                Return Me._shellType
            End Get
        End Property

#End Region

#Region " Persistent Methods "

        ''' <summary>Saves instance shell into Binary Stream.</summary>
        ''' <param name="writer">Binary stream to be written.</param>
        Public Sub AppendToBinaryStream(ByVal writer As BinaryWriter)
            Dim face As Face3D

            ' saving geometry type index
            writer.Write(CType(Me._shellType, Byte))

            ' saving of boundaries defining shell
            writer.Write(Me.Faces.Count)
            For Each face In Me.Faces
                face.AppendToBinaryStream(writer)
            Next

        End Sub

#End Region

    End Structure

End Namespace
