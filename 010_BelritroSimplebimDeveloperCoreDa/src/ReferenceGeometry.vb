' Declares delegate signatures for events raised by the Cube partial class. Also defines Brep3D, a
' binary-serializable list of 3D features, and Point3DDoubleWithUnit, a point that carries a
' length unit. Brep3D reads an Int32 count followed by that many Feature3D records, and writes the
' same layout back, so its reader and writer must stay in step. Point3DDoubleWithUnit compares
' points in different units by converting a clone of the other point into its own unit before
' comparing coordinates.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Collections
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Units

Partial Public NotInheritable Class Cube
    Implements ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D, IDisposable

    ''' <summary>
    ''' Every delegate passes the Cube itself as sender, so handlers get the typed cube without
    ''' casting.
    ''' </summary>
    Public Delegate Sub BeforeMergeStreamEventHandler(sender As Cube, e As EventArgs)

    Public Delegate Sub ModelAddedEventHandler(sender As Cube, e As DataModel.ModelEventArgs)

    Public Delegate Sub BeforeModelCloseEventHandler(sender As Cube, e As DataModel.ModelEventArgs)

    Public Delegate Sub ModelClosedEventHandler(sender As Cube, e As DataModel.ModelEventArgs)

    Public Delegate Sub StreamMergedEventHandler(sender As Cube, e As OperationResultEventArgs)

    Public Delegate Sub DisposedEventHandler(sender As Cube, e As EventArgs)

    Public Delegate Sub Appearance3DChangedEventHandler(sender As Cube, e As ReferenceGeometry.Appearance3DChangedEventArgs)

    Public Delegate Sub Appearance2DChangedEventHandler(sender As Cube, e As ReferenceGeometry.Appearance2DChangedEventArgs)
End Class

Namespace Geometry
    <Obsolete("This class is obsolete because it uses Single values, only Double values must be used.", False)>
    Public Structure Brep3D

        ''' <summary>
        ''' A default Brep3D value holds Nothing here, because a structure's fields are not
        ''' initialised.
        ''' </summary>
        Private _features As List(Of Feature3D)

        Public Sub New(features As List(Of Feature3D))
            _features = features
        End Sub

        Public ReadOnly Property Features As List(Of Feature3D)
            Get
                ' Creating the list on first read lets callers and AppendToBinaryStream treat a
                ' default instance as an empty Brep3D rather than Nothing.
                If _features Is Nothing Then
                    _features = New List(Of Feature3D)()
                End If

                Return _features
            End Get
        End Property

        Public Sub New(reader As BinaryReader)

            Me.Initialize(reader)

        End Sub

        ''' <summary>
        ''' The bytes must have the layout produced by GetAsBinary.
        ''' </summary>
        Public Sub New(bytes As ContiguousByteArray)
            Dim stream As MemoryStream = Nothing
            Dim reader As BinaryReader = Nothing

            stream = bytes.GetStream()
            reader = New BinaryReader(stream)

            Me.Initialize(reader)

            reader = Nothing
            stream = Nothing
        End Sub

        Private Sub Initialize(reader As BinaryReader)
            Dim contourCount As Integer

            ' This count is the prefix written by AppendToBinaryStream. A count of zero yields an
            ' empty list, and a negative count makes the List constructor throw.
            contourCount = reader.ReadInt32()

            _features = New List(Of Feature3D)(contourCount)

            ' The loop runs contourCount times, and each Feature3D consumes its own record from
            ' the same reader.
            For contoursRead As Integer = 1 To contourCount
                _features.Add(New Feature3D(reader))
            Next
        End Sub

        Public Sub AppendToBinaryStream(writer As BinaryWriter)
            ' For two features, this writes a four-byte count of 2 followed by the two feature
            ' records in list order.
            writer.Write(Me.Features.Count)

            For Each c In Me.Features
                c.AppendToBinaryStream(writer)

            Next
        End Sub

        Public Function GetAsBinary(cube As Cube) As ContiguousByteArray
            Dim stream As ContiguousMemoryStream = Nothing
            Dim writer As BinaryWriter = Nothing

            ' The stream is wrapped directly in a ContiguousByteArray, which
            ' New(ContiguousByteArray) can read back.
            stream = New ContiguousMemoryStream()
            writer = New BinaryWriter(stream)

            Me.AppendToBinaryStream(writer)

            Return New ContiguousByteArray(stream)
        End Function
    End Structure
End Namespace

Namespace Geometry
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public Class Point3DDoubleWithUnit
        Inherits Point3DDouble
        Implements IEquatable(Of Point3DDoubleWithUnit)

        Private _unitName As DimensionalUnitName

        Public ReadOnly Property UnitName As DimensionalUnitName
            Get
                Return Me._unitName
            End Get
        End Property

        Public ReadOnly Property Unit As LengthUnit
            Get
                Return New LengthUnit(Me._unitName)
            End Get
        End Property

        Public Overrides Function GetHashCode() As Integer
            ' Points in different units can be equal, so the hash depends on neither unit nor
            ' coordinates.
            Return 0
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            If TypeOf obj Is Point3DDoubleWithUnit Then
                Return Me.Equals(CType(obj, Point3DDoubleWithUnit))
            End If

            Return False
        End Function

        Public Overloads Function Equals(other As Point3DDoubleWithUnit) As Boolean Implements IEquatable(Of Point3DDoubleWithUnit).Equals
            If other Is Nothing Then
                Return False
            End If

            ' With equal units, coordinates are compared directly. Otherwise the other point is
            ' cloned into this point's unit and compared again; the units then match, so the
            ' recursion ends after one step. For example, 1000 mm compared with 1 m becomes 1 m
            ' against 1 m.
            If Me._unitName = other._unitName Then
                Return MyBase.Equals(CType(other, Point3DDouble))

            End If

            Return Me.Equals(other.Clone(Me._unitName))

        End Function

        Public Sub Convert(toUnitName As DimensionalUnitName)
            ' Returns early when the point is already in the target unit, so no conversion runs.
            If Me.UnitName = toUnitName Then
                Return
            End If

            Dim toUnit As New LengthUnit(toUnitName)

            ' Me.Unit still reports the old unit here because _unitName changes only at the end;
            ' updating it first would convert from the wrong unit.
            Me.X = Application.UnitUtility.ConvertMeasureValue(Me.X, Me.Unit, toUnit)
            Me.Y = Application.UnitUtility.ConvertMeasureValue(Me.Y, Me.Unit, toUnit)

            ' Only three-dimensional points have Z converted, and a two-dimensional point's Z is
            ' left untouched.
            If Me.Dimension = 3 Then

                Me.Z = Application.UnitUtility.ConvertMeasureValue(Me.Z, Me.Unit, toUnit)

            End If

            Me._unitName = toUnitName

        End Sub

        Public Overloads Function Clone() As Point3DDoubleWithUnit
            ' The clone keeps the dimension by choosing the two- or three-coordinate constructor.
            If Me.Dimension = 2 Then
                Return New Point3DDoubleWithUnit(Me.X, Me.Y, Me._unitName)
            End If

            Return New Point3DDoubleWithUnit(Me.X, Me.Y, Me.Z, Me._unitName)
        End Function

        Public Overloads Function Clone(toUnitName As DimensionalUnitName) As Point3DDoubleWithUnit
            Dim value As Point3DDoubleWithUnit

            If Me.Dimension = 2 Then
                value = New Point3DDoubleWithUnit(Me.X, Me.Y, Me._unitName)
            Else
                value = New Point3DDoubleWithUnit(Me.X, Me.Y, Me.Z, Me._unitName)
            End If

            ' Converting the copy rather than Me leaves the original point and its unit unchanged.
            value.Convert(toUnitName)
            Return value
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Any exception from formatting or the unit symbol lookup is returned as its
                ' message, so the debugger display never throws.
                Try

                    If Me.Dimension = 2 Then
                        Return String.Format("", Me.X, Me.Y, Me.Unit.UnitSymbol)
                    End If

                    Return String.Format("", Me.X, Me.Y, Me.Z, Me.Unit.UnitSymbol)

                Catch ex As Exception

                    Return ex.Message

                End Try
            End Get
        End Property
    End Class
End Namespace
