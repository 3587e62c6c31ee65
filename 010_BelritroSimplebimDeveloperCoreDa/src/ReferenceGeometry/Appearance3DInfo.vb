Imports System.Drawing

Namespace ReferenceGeometry
	Public NotInheritable Class Appearance3DInfo
		Implements IEquatable(Of Appearance3DInfo)
#Region "Variables"
		Private _Color As Color
		Private _Transparency As Transparency
		Private _DiffuseColor As ColorOrFactor
		Private _TransmissionColor As ColorOrFactor
		Private _DiffuseTransmissionColor As ColorOrFactor
		Private _ReflectionColor As ColorOrFactor
		Private _SpecularColor As ColorOrFactor
		Private _SpecularHighlight As ExponentOrRoughness
		Private _ReflectanceMethod As ReflectanceMethod
		Private _HashCode As Integer
#End Region

#Region "Constructors"

		Friend Sub New()
			_Color = Color.Empty
			_Transparency = New Transparency()
			_DiffuseColor = New ColorOrFactor()
			_TransmissionColor = New ColorOrFactor()
			_DiffuseTransmissionColor = New ColorOrFactor()
			_ReflectionColor = New ColorOrFactor()
			_SpecularColor = New ColorOrFactor()
			_SpecularHighlight = New ExponentOrRoughness()
			_ReflectanceMethod = ReflectanceMethod.NotDefined
			UpdateHashCode()
		End Sub

		''' <summary>
		''' Every argument left as Nothing maps to the same empty state as the parameterless
		''' constructor, so passing all Nothing gives IsEmpty = True.
		''' </summary>
		Public Sub New(color As Color?, transparency As Transparency?, diffuseColor As ColorOrFactor?, transmissionColor As ColorOrFactor?, diffuseTransmissionColor As ColorOrFactor?, reflectionColor As ColorOrFactor?, specularColor As ColorOrFactor?, specularHighlight As ExponentOrRoughness?, reflectanceMethod As ReflectanceMethod?)
			If (Not color.HasValue) Then
				' Fully qualified because the parameter named color hides the Color type inside
				' this constructor.
				_Color = System.Drawing.Color.Empty
			Else
				_Color = color.Value
			End If

			If (Not transparency.HasValue) Then
				_Transparency = New Transparency()
			Else
				_Transparency = transparency.Value
			End If

			If (Not diffuseColor.HasValue) Then
				_DiffuseColor = New ColorOrFactor()
			Else
				_DiffuseColor = diffuseColor.Value
			End If

			If (Not transmissionColor.HasValue) Then
				_TransmissionColor = New ColorOrFactor()
			Else
				_TransmissionColor = transmissionColor.Value
			End If

			If (Not diffuseTransmissionColor.HasValue) Then
				_DiffuseTransmissionColor = New ColorOrFactor()
			Else
				_DiffuseTransmissionColor = diffuseTransmissionColor.Value
			End If

			If (Not reflectionColor.HasValue) Then
				_ReflectionColor = New ColorOrFactor()
			Else
				_ReflectionColor = reflectionColor.Value
			End If

			If (Not specularColor.HasValue) Then
				_SpecularColor = New ColorOrFactor()
			Else
				_SpecularColor = specularColor.Value
			End If

			If (Not specularHighlight.HasValue) Then
				_SpecularHighlight = New ExponentOrRoughness()
			Else
				_SpecularHighlight = specularHighlight.Value
			End If

			If (Not reflectanceMethod.HasValue) Then
				' Qualified with the namespace because the parameter reflectanceMethod hides the
				' enumeration name.
				_ReflectanceMethod = ReferenceGeometry.ReflectanceMethod.NotDefined
			Else
				_ReflectanceMethod = reflectanceMethod.Value
			End If

			UpdateHashCode()
		End Sub

		Friend Sub New(reader As Serialization.StreamSectionReader, section As Cube.SectionType)
			' Each optional field is preceded by a presence flag. When the flag is False nothing
			' more is read for it, and the field stays at its default, which is the same empty
			' state the parameterless constructor sets.
			If reader.ReadBoolean() Then
				' The three bytes are red, green and blue in that order. FromArgb with three
				' arguments sets alpha to 255, so a color read here never equals Color.Empty and
				' DefinesColor is true even for black.
				_Color = Color.FromArgb(reader.ReadByte(), reader.ReadByte(), reader.ReadByte())
			End If
			If reader.ReadBoolean() Then
				_Transparency = New Transparency(reader.ReadDouble())
			End If
			' The fields below are read only when section equals 61. For any other version only
			' color and transparency are consumed, and the remaining fields keep their empty
			' defaults. The read order must match the order in which the section was written.
			If section = 61 Then
				If reader.ReadBoolean() Then
					_DiffuseColor = New ColorOrFactor(reader)
				End If
				If reader.ReadBoolean() Then
					_TransmissionColor = New ColorOrFactor(reader)
				End If
				If reader.ReadBoolean() Then
					_DiffuseTransmissionColor = New ColorOrFactor(reader)
				End If
				If reader.ReadBoolean() Then
					_ReflectionColor = New ColorOrFactor(reader)
				End If
				If reader.ReadBoolean() Then
					_SpecularColor = New ColorOrFactor(reader)
				End If
				If reader.ReadBoolean() Then
					_SpecularHighlight = New ExponentOrRoughness(reader)
				End If
				If reader.ReadBoolean() Then
					' Stored as a single byte and cast straight to the enumeration.
					_ReflectanceMethod = CType(reader.ReadByte(), ReflectanceMethod)
				End If
			End If
			UpdateHashCode()
		End Sub

		''' <summary>
		''' Combining with Xor ignores field order, and equal hashes cancel. If two ColorOrFactor
		''' fields hold the same value, they add nothing to the result, and swapping values between
		''' fields gives the same hash. Equals decides identity; the hash only narrows.
		''' </summary>
		Private Sub UpdateHashCode()
			_HashCode = _Color.GetHashCode() Xor
						_Transparency.GetHashCode() Xor
						_DiffuseColor.GetHashCode() Xor
						_TransmissionColor.GetHashCode() Xor
						_DiffuseTransmissionColor.GetHashCode() Xor
						_ReflectionColor.GetHashCode() Xor
						_SpecularColor.GetHashCode() Xor
						_SpecularHighlight.GetHashCode() Xor
						_ReflectanceMethod.GetHashCode()
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Gets if this instance has no data set at all
		''' </summary>
		Public ReadOnly Property IsEmpty As Boolean
			Get
				' True only when every field is at its empty state, for example after reading a
				' section whose presence flags are all False.
				Return Not _
					(DefinesDiffuseColor OrElse DefinesTransmissionColor OrElse DefinesDiffuseTransmissionColor _
					 OrElse DefinesReflectionColor OrElse DefinesSpecularColor OrElse DefinesSpecularHighlight _
					 OrElse DefinesReflectanceMethod OrElse DefinesColor OrElse DefinesTransparency)
			End Get
		End Property

		''' <summary>
		''' Gets if this instance has all data defined
		''' </summary>
		Public ReadOnly Property DefinesAll As Boolean
			Get
				' Requires all nine fields, including the extended ones, so an instance read from
				' a section other than 61 is never DefinesAll.
				Return _
					DefinesDiffuseColor AndAlso DefinesTransmissionColor AndAlso DefinesDiffuseTransmissionColor AndAlso
					DefinesReflectionColor AndAlso DefinesSpecularColor AndAlso DefinesSpecularHighlight AndAlso
					DefinesReflectanceMethod AndAlso DefinesColor AndAlso DefinesTransparency
			End Get
		End Property

		''' <summary>
		''' Defines whether the <see cref="Color"/> is set or not.
		''' </summary>
		Public ReadOnly Property DefinesColor As Boolean
			Get
				' Color.Equals compares name and state as well as the ARGB value. Only
				' Color.Empty, or the default Color, counts as undefined; even a transparent black
				' from FromArgb counts as defined.
				Return Not _Color.Equals(Color.Empty)
			End Get
		End Property

		''' <summary>
		''' Returns the color rendering effects of the appearance array as a 3-byte value that contains the amounts of red, green and blue, given in the 8 low order bits of each byte
		''' This attribute is optional. The default value is [0,0,0]. If present, the <see cref="Transparency"/> attribute overrides the transparency contained within this attribute.
		''' </summary>
		Public Property Color As Color
			Get
				Return _Color
			End Get
			Set(value As Color)
				_Color = value
				UpdateHashCode()
			End Set
		End Property

		''' <summary>
		''' Being the default property, info(c) reads as a comparison, not a lookup. A named color
		''' and the same ARGB value built with FromArgb compare unequal.
		''' </summary>
		Default Public ReadOnly Property ColorEquals(other As Color) As Boolean
			Get
				Return _Color.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesTransparency As Boolean
			Get
				Return Not _Transparency.IsEmpty
			End Get
		End Property

		Public Property Transparency As Transparency
			Get
				Return _Transparency
			End Get
			Set(value As Transparency)
				_Transparency = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property TransparencyEquals(other As Transparency) As Boolean
			Get
				Return _Transparency.Equals(other)
			End Get
		End Property


		''' <summary>
		''' Defines the color of this instance.
		''' </summary>
		''' <value>
		''' Returns the ambient and diffuse color rendering effect of this instance. This is an array that has the following format
		''' [[0.2,0.2,0.2],[0.4,0.4,0.4]]
		''' There are three options:
		''' â€¢ Color specified by RGB
		''' â€¢ Color specified by a factor suitable to multiply into a defined base color, e.g. [[0.8,1.0,1.0]]
		''' â€¢ No value (empty triple) which indicates to use the instance color. [[]]
		''' This attribute contains two color specifications, who can specify any of the above options. The first is applied to the ambient properties, and the second is applied to the diffuse properties of the materials applied to this geometry. If an color specification has no value it should be ignored.
		''' This attribute is optional. The default value is [[0.2,0.2,0.2],[0.8,0.8,0.8]].
		''' </value>
		Public ReadOnly Property DefinesDiffuseColor As Boolean
			Get
				Return Not _DiffuseColor.IsEmpty
			End Get
		End Property

		''' <inheritdoc cref="DiffuseColor"/>
		Public Property DiffuseColor As ColorOrFactor
			Get
				Return _DiffuseColor
			End Get
			Set(value As ColorOrFactor)
				_DiffuseColor = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property DiffuseColorEquals(other As ColorOrFactor) As Boolean
			Get
				Return _DiffuseColor.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesTransmissionColor As Boolean
			Get
				Return Not _TransmissionColor.IsEmpty
			End Get
		End Property

		''' <inheritdoc cref="DiffuseColor"/>
		Public Property TransmissionColor As ColorOrFactor
			Get
				Return _TransmissionColor
			End Get
			Set(value As ColorOrFactor)
				_TransmissionColor = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property TransmissionColorEquals(other As ColorOrFactor) As Boolean
			Get
				Return _TransmissionColor.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesDiffuseTransmissionColor As Boolean
			Get
				Return Not _DiffuseTransmissionColor.IsEmpty
			End Get
		End Property

		''' <inheritdoc cref="DiffuseColor"/>
		Public Property DiffuseTransmissionColor As ColorOrFactor
			Get
				Return _DiffuseTransmissionColor
			End Get
			Set(value As ColorOrFactor)
				_DiffuseTransmissionColor = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property DiffuseTransmissionColorEquals(other As ColorOrFactor) As Boolean
			Get
				Return _DiffuseTransmissionColor.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesReflectionColor As Boolean
			Get
				Return Not _ReflectionColor.IsEmpty
			End Get
		End Property

		''' <inheritdoc cref="DiffuseColor"/>
		Public Property ReflectionColor As ColorOrFactor
			Get
				Return _ReflectionColor
			End Get
			Set(value As ColorOrFactor)
				_ReflectionColor = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property ReflectionColorEquals(other As ColorOrFactor) As Boolean
			Get
				Return _ReflectionColor.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesSpecularColor As Boolean
			Get
				Return Not _SpecularColor.IsEmpty
			End Get
		End Property

		''' <inheritdoc cref="DiffuseColor"/>
		Public Property SpecularColor As ColorOrFactor
			Get
				Return _SpecularColor
			End Get
			Set(value As ColorOrFactor)
				_SpecularColor = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property SpecularColorEquals(other As ColorOrFactor) As Boolean
			Get
				Return _SpecularColor.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesSpecularHighlight As Boolean
			Get
				Return Not _SpecularHighlight.IsEmpty
			End Get
		End Property

		''' <summary>
		''' The value of this instance is splitted into two parts:
		''' â€¢ specular_exponent
		''' If rough_transparency is zero, or not defined, then specular_exponent is used as an exponent for specular falloff. By convention this is 5 divided by the requested specular reflection beam angle, about the central direction of reflection. The attribute may be absent and have a NIL value.
		''' â€¢ rough_transparency
		''' If rough_transparency is positive, then specular reflectance is split into two terrains, with the other part being specular transmission. If rough_transparency is defined, then specular_exponent must be defined for use as the roughness; specular exponent and roughness are related by the same equation as above.
		''' default: [0.2]
		''' </summary>
		Public Property SpecularHighlight As ExponentOrRoughness
			Get
				Return _SpecularHighlight
			End Get
			Set(value As ExponentOrRoughness)
				_SpecularHighlight = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property SpecularHighlightEquals(other As ExponentOrRoughness) As Boolean
			Get
				Return _SpecularHighlight.Equals(other)
			End Get
		End Property

		Public ReadOnly Property DefinesReflectanceMethod As Boolean
			Get
				' Zero is NotDefined, so an unset or unread method counts as undefined.
				Return _ReflectanceMethod <> ReflectanceMethod.NotDefined
			End Get
		End Property

		''' <summary>
		''' This property contains the method by which the reflectance and glaze effects are to be computed, as an enumeration with the following values:
		''' â€¢ NOTDEFINED (0),
		''' â€¢ BLINN (1),
		''' â€¢ PHONG (2),
		''' â€¢ COOKTORRANCE (3),
		''' â€¢ WARDISOTROPIC (4).
		''' This attribute is optional. The default value is COOKTORRANCE.
		''' </summary>
		''' <value>
		''' The reflectance method.
		''' </value>
		Public Property ReflectanceMethod As ReflectanceMethod
			Get
				Return _ReflectanceMethod
			End Get
			Set(value As ReflectanceMethod)
				_ReflectanceMethod = value
				UpdateHashCode()
			End Set
		End Property

		Public ReadOnly Property ReflectanceMethodEquals(other As ReflectanceMethod) As Boolean
			Get
				Return _ReflectanceMethod = other
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Returns the cached value, so every setter must call UpdateHashCode after it assigns. The
		''' instance is mutable, so changing a property while it is a key in a hashed collection
		''' makes it unreachable there.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return _HashCode
		End Function

		''' <summary>
		''' Nothing, or an object of any other type, compares unequal rather than throwing.
		''' </summary>
		Public Overrides Function Equals(obj As [Object]) As Boolean
			Dim ret As [Boolean]
			If (obj Is Nothing) Then
				ret = False
			ElseIf (TypeOf obj Is Appearance3DInfo) Then
				Dim other As Appearance3DInfo = DirectCast(obj, Appearance3DInfo)
				ret = EqualsInternal(other)
			Else
				ret = False
			End If
			Return ret
		End Function
		Public Overloads Function Equals(other As Appearance3DInfo) As Boolean Implements IEquatable(Of Appearance3DInfo).Equals
			Return other IsNot Nothing AndAlso EqualsInternal(other)
		End Function

		''' <summary>
		''' other must not be Nothing, because its Color is read before any check. The first
		''' differing field returns False.
		''' </summary>
		Public Function EqualsInternal(other As Appearance3DInfo) As [Boolean]
			If (Not Me.ColorEquals(other.Color)) Then
				Return False
			End If
			If (Not Me.TransparencyEquals(other.Transparency)) Then
				Return False
			End If
			If (Not Me.DiffuseColorEquals(other.DiffuseColor)) Then
				Return False
			End If
			If (Not Me.SpecularColorEquals(other.SpecularColor)) Then
				Return False
			End If
			If (Not Me.TransmissionColorEquals(other.TransmissionColor)) Then
				Return False
			End If
			If (Not Me.DiffuseTransmissionColorEquals(other.DiffuseTransmissionColor)) Then
				Return False
			End If
			If (Not Me.ReflectionColorEquals(other.ReflectionColor)) Then
				Return False
			End If
			If (Not Me.ReflectanceMethodEquals(other.ReflectanceMethod)) Then
				Return False
			End If
			If (Not Me.SpecularHighlightEquals(other.SpecularHighlight)) Then
				Return False
			End If

			Return True
		End Function

#End Region
	End Class
End Namespace
