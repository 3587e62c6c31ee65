' Holds optional 2D appearance settings (colour, line weight and line pattern), any of which may
' be unset, and reports for each whether it is defined and whether it matches a given value.
' Instances come from the public constructor, the all-unset Friend constructor, or a stream reader
' that expects a presence flag before each value. Getters substitute defaults for unset values, so
' the Defines properties are how callers tell unset apart from default.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry

    ''' <summary>
    ''' Represents the appearance of 2D references geometry. 
    ''' If class members are missing, the property is ambiguous or inherited (undefined). It is however not possible to explicitly define them as 'undefined'.
    ''' </summary>
    Public NotInheritable Class Appearance2DInfo

        Private _color As Color?
        Private _lineWeight As Integer?
        Private _linePattern As Line2DPattern

        Friend Sub New()
            _color = Nothing
            _lineWeight = Nothing
            _linePattern = Nothing
        End Sub

        Public Sub New(ByVal color As Color?, ByVal lineWeight As Integer?, ByVal linePattern As Line2DPattern)
            _color = color
            _lineWeight = lineWeight
            _linePattern = linePattern
        End Sub

        Friend Sub New(reader As StreamSectionReader)
            ' Each value is preceded by a Boolean presence flag, and the stream must hold colour,
            ' weight and pattern in that order. The three bytes are red, green and blue, so a read
            ' colour is always opaque.
            _color = If(reader.ReadBoolean(), Color.FromArgb(reader.ReadByte(), reader.ReadByte(), reader.ReadByte()), New Color?)
            _lineWeight = If(reader.ReadBoolean(), reader.ReadInt32(), New Integer?)
            _linePattern = If(reader.ReadBoolean(), New Line2DPattern(reader), Nothing)
        End Sub

        Public ReadOnly Property DefinesAll As Boolean
            Get
                Return DefinesColor AndAlso DefinesLineWeight AndAlso DefinesLinePattern
            End Get
        End Property

        Public ReadOnly Property DefinesColor As Boolean
            Get
                If _color IsNot Nothing Then
                    Dim c As Color = _color.Value
                    ' A stored colour equal to the default Color still counts as undefined, so
                    ' setting Color to New Color() leaves DefinesColor False.
                    Return Not c.Equals(New Color())
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property Color As Color
            Set(value As Color)
                _color = value
            End Set
            Get
                Return If(_color, New Color())
            End Get
        End Property

        Public ReadOnly Property ColorEquals(ByVal other As Color) As Boolean
            Get
                ' A default other matches only an undefined colour; any other value needs a
                ' defined, equal colour. For example, an unset colour against Color.Red gives
                ' False, and against New Color() gives True.
                Return If(Not other.Equals(New Color()), DefinesColor AndAlso _color.Value.Equals(other), Not DefinesColor)
            End Get
        End Property

        Public ReadOnly Property DefinesLineWeight As Boolean
            Get
                Return _lineWeight IsNot Nothing
            End Get
        End Property

        Public Property LineWeight As Integer
            Set(value As Integer)
                _lineWeight = value
            End Set
            Get
                Return If(_lineWeight, 0)
            End Get
        End Property

        Public ReadOnly Property LineWeightEquals(ByVal other As Integer) As Boolean
            Get
                ' Compares through the getter, so an unset weight and an explicit 0 both equal 0.
                Return LineWeight.Equals(other)
            End Get
        End Property

        Public ReadOnly Property DefinesLinePattern() As Boolean
            Get
                Return _linePattern IsNot Nothing
            End Get
        End Property

        Public Property LinePattern() As Line2DPattern
            Set(value As Line2DPattern)
                _linePattern = value
            End Set
            Get
                Return _linePattern
            End Get
        End Property

        Public ReadOnly Property LinePatternEquals(ByVal other As Line2DPattern) As Boolean
            Get
                ' An unset pattern matches only Nothing; a set pattern defers to
                ' Line2DPattern.Equals.
                Return If(_linePattern IsNot Nothing, LinePattern.Equals(other), If(other Is Nothing, True, False))
            End Get
        End Property

    End Class
End Namespace
