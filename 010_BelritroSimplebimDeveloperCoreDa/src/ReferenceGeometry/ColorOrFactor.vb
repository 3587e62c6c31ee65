Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry
    ''' <summary>
    ''' Represents a value which is either a color or a factor. Usually this is used to specify a value which may be a color or otherwise depend on a base color.
    ''' </summary>
    Public Structure ColorOrFactor
        Implements IEquatable(Of ColorOrFactor)

        ''' <summary>
        ''' Each instance is in exactly one of three states: a color when _color is not Empty, a
        ''' factor when _factor has a value, or empty when _isValid is False. A default-constructed
        ''' structure is empty.
        ''' </summary>
        Private _color As Color
        Private _factor As Double?
        Private _isValid As Boolean


        ''' <summary>
        ''' Creates a new color or factor instance as color.
        ''' </summary>
        ''' <param name="color">The color.</param>
        Public Sub New(color As Color)
            ' Color.Empty marks "no color", so passing it leaves the default, empty instance.
            ' Black or transparent colors do not equal Color.Empty and are kept as colors.
            If color.Equals(System.Drawing.Color.Empty) Then
                Return
            End If

            _color = color
            _factor = Nothing
            _isValid = True
        End Sub

        ''' <summary>
        ''' Creates a new color or factor instance as factor.
        ''' </summary>
        ''' <param name="factor">The factor.</param>
        Public Sub New(factor As Double)
            _color = System.Drawing.Color.Empty
            _factor = factor
            _isValid = True
        End Sub

        Friend Sub New(reader As StreamSectionReader)
            If reader.ReadBoolean() Then
                ' Arguments are evaluated left to right, so the bytes are read as R, G, B,
                ' matching Write. FromArgb with three channels always makes the color fully
                ' opaque.
                _color = System.Drawing.Color.FromArgb(reader.ReadByte(), reader.ReadByte(), reader.ReadByte())
            Else
                _factor = reader.ReadDouble()
            End If
            _isValid = True
        End Sub

        ''' <summary>
        ''' Determines whether this is a instance is empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Not _isValid
            End Get
        End Property


        ''' <summary>
        ''' Determines whether this is a color instance.
        ''' </summary>
        Public ReadOnly Property IsColor As Boolean
            Get
                Return Not _color.Equals(System.Drawing.Color.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Returns the  color.
        ''' </summary>
        Public ReadOnly Property Color As Color
            Get
                Return _color
            End Get
        End Property


        ''' <summary>
        ''' Determines whether this is a factor instance.
        ''' </summary>
        Public ReadOnly Property IsFactor As Boolean
            Get
                Return _factor.HasValue
            End Get
        End Property


        ''' <summary>
        ''' Returns the factor.
        ''' </summary>
        Public ReadOnly Property Factor As Double
            Get
                If _factor.HasValue Then
                    Return _factor.Value
                Else
                    ' Empty and color instances report 0.0 here. Check IsFactor to tell them apart
                    ' from a real factor of zero.
                    Return 0.0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tries to get the factor of this instance, or for a color instance the common ratio of its color channels to the channels of the base color.
        ''' </summary>
        ''' <param name="baseColor">The base color.</param>
        ''' <param name="color">Set to the color of this instance when the resulting factor of a color instance is not between 0 and 1.</param>
        ''' <param name="factor">Returns the factor, or the common ratio of the color channels.</param>
        ''' <returns>False if this instance is empty, otherwise true.</returns>
        Public Function TryGetFactorOrColor(baseColor As Color, ByRef color As Color, ByRef factor As Double) As Boolean

            If IsEmpty Then
                Return False
            End If

            If IsFactor Then
                factor = Me.Factor
                Return True
            End If

            If Not IsColor Then
                Return False
            End If

            ' For example, base (200, 100, 50) and color (100, 50, 25) give a ratio of 0.5 for
            ' every channel, so factor becomes 0.5 and color is left unchanged.
            Dim red As Double = 0.0
            Dim green As Double = 0.0
            Dim blue As Double = 0.0

            ' A ratio stays 0.0 when either channel is zero. Otherwise it is rounded to two
            ' decimals, so 1 against a base of 3 gives 0.33.
            GetFactor(baseColor.R, Me.Color.R, red)
            GetFactor(baseColor.G, Me.Color.G, green)
            GetFactor(baseColor.B, Me.Color.B, blue)

            ' Zero ratios are skipped. The non-zero ratios must be exactly equal after rounding,
            ' otherwise factor keeps the value the caller passed in.
            If red <> 0.0 Then
                If green <> 0.0 Then
                    If red = green Then
                        If blue = 0.0 Then
                            factor = red
                        ElseIf red = blue Then
                            factor = red
                        End If
                    End If
                Else
                    If blue = 0.0 Then
                        factor = red
                    ElseIf red = blue Then
                        factor = red
                    End If
                End If
            Else
                If green <> 0.0 Then
                    If blue = 0.0 Then
                        factor = green
                    ElseIf green = blue Then
                        factor = green
                    End If
                ElseIf blue <> 0.0 Then
                    factor = blue
                End If
            End If

            ' Outside the open range 0 to 1 the caller also receives this instance's color. Inside
            ' that range color is not written.
            If factor <= 0 Then
                color = Me.Color
            ElseIf factor >= 1.0 Then
                color = Me.Color
            End If

            Return True

        End Function

        Private Function GetFactor(a As Integer, b As Integer, ByRef c As Double) As Boolean
            If a = 0 Then
                Return False
            End If

            If b = 0 Then
                Return False
            End If

            Dim d As Double = System.Math.Round(b / a, 2)
            c = d
            Return False
        End Function

#Region "Equality"

        ''' <summary>
        ''' Checks whether a given 2D color or factor instance is equal to this 2D color or factor instance.
        ''' </summary>
        ''' <param name="other">The other color or factor instance to compare with.</param>
        ''' <returns>True if equal, false if not.</returns>
        Public Overloads Function Equals(other As ColorOrFactor) As Boolean Implements IEquatable(Of ColorOrFactor).Equals
            ' A color instance never equals a factor instance. Factors compare with Double.Equals,
            ' so NaN equals NaN.
            If IsColor Then
                If other.IsColor Then
                    Return Me.Color.Equals(other.Color)
                End If
            End If

            If IsFactor Then
                If other.IsFactor Then
                    Return Me.Factor.Equals(other.Factor)
                End If
            End If

            If IsEmpty Then
                If other.IsEmpty Then
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Checks whether a given color or factor instance is equal to this color or factor instance.
        ''' </summary>
        ''' <param name="obj">The other color or factor instance to compare with.</param>
        ''' <returns>True if equal, false if not.</returns>
        Public Overloads Function Equals(obj As Object) As Boolean
            If obj Is Nothing OrElse Not TypeOf obj Is ColorOrFactor Then
                Return False
            Else
                Return Equals(CType(obj, ColorOrFactor))
            End If
        End Function

#End Region

#Region "Serialization"

        Friend Sub Write(writer As StreamSectionWriter)

            ' The layout is a Boolean flag followed by either three bytes R, G, B or one Double.
            ' Alpha is not stored. The reading constructor must use the same order.
            If IsColor Then

                writer.WriteBoolean(True)
                writer.WriteByte(Me._color.R)
                writer.WriteByte(Me._color.G)
                writer.WriteByte(Me._color.B)
            Else

                writer.WriteBoolean(False)
                writer.WriteDouble(_factor.Value)
            End If
        End Sub


#End Region

    End Structure
End Namespace
