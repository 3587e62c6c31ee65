Namespace ReferenceGeometry
    ''' <summary>
    ''' An exponent value or roughness value.
    ''' </summary>
    Public Structure ExponentOrRoughness
        Implements IEquatable(Of ExponentOrRoughness)

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ExponentOrRoughness"/> structure.
        ''' </summary>
        ''' <param name="exponent">The exponent value.</param>
        ''' <param name="roughness">The roughness value.</param>
        Public Sub New(exponent As Double?, roughness As Double?)
            _Exponent = exponent
            _Roughness = roughness
        End Sub

        Friend Sub New(reader As Serialization.StreamSectionReader)
            ' Fields are read in the same order the writer emits them: exponent first, then
            ' roughness. Each value is preceded by a presence flag, so changing the order on one
            ' side breaks the other. A field whose flag is false stays Nothing.
            If reader.ReadBoolean Then
                _Exponent = reader.ReadDouble
            End If
            If reader.ReadBoolean Then
                _Roughness = reader.ReadDouble
            End If

        End Sub

        ''' <summary>
        ''' The exponent value.
        ''' </summary>
        Private _Exponent As Double?

        ''' <summary>
        ''' The roughness value.
        ''' </summary>
        Private _Roughness As Double?

        ''' <summary>
        ''' Gets a value indicating whether this instance is empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' Empty means neither value is present. A default instance of the structure is
                ' empty.
                Return Not IsExponent AndAlso Not IsRoughness
            End Get
        End Property

        ''' <summary>
        ''' Determines whether contains an Exponent value.
        ''' </summary>
        Public ReadOnly Property IsExponent As Boolean
            Get
                Return _Exponent.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the exponent value. Throws if there is none.
        ''' </summary>
        Public ReadOnly Property Exponent As Double
            Get
                ' Nullable.Value throws InvalidOperationException when no exponent is present, so
                ' check IsExponent first.
                Return _Exponent.Value
            End Get
        End Property

        ''' <summary>
        ''' Determines whether contains a Roughness value.
        ''' </summary>
        Public ReadOnly Property IsRoughness As Boolean
            Get
                Return _Roughness.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the roughness value. Throws if there is none.
        ''' </summary>
        Public ReadOnly Property Roughness As Double
            Get
                ' Throws InvalidOperationException when no roughness is present, so check
                ' IsRoughness first.
                Return _Roughness.Value
            End Get
        End Property

        ''' <summary>
        ''' Determines whether the specified <see cref="ExponentOrRoughness" /> is equal to this instance.
        ''' </summary>
        ''' <param name="other">The <see cref="ExponentOrRoughness" /> to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified <see cref="ExponentOrRoughness" /> is equal to this instance;
        ''' otherwise, <c>false</c>.
        ''' </returns>
        Public Overloads Function Equals(other As ExponentOrRoughness) As Boolean Implements IEquatable(Of ExponentOrRoughness).Equals
            ' When both hold an exponent, only the exponents are compared and roughness is
            ' ignored. For example, (2, 1) equals (2, 5).
            If IsExponent AndAlso other.IsExponent Then
                Return Exponent.Equals(other.Exponent)
            ElseIf IsRoughness AndAlso other.IsRoughness Then
                Return Roughness.Equals(other.Roughness)
            ElseIf IsEmpty AndAlso other.IsEmpty Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="Object" /> is equal to this instance.
        ''' </summary>
        ''' <param name="obj">The <see cref="Object" /> to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified <see cref="Object" /> is equal to this instance;
        ''' otherwise, <c>false</c>.
        ''' </returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            ' Other types, including a boxed Double, are never equal.
            If Not TypeOf obj Is ExponentOrRoughness Then
                Return False
            End If

            Return Equals(DirectCast(obj, ExponentOrRoughness))
        End Function

        ''' <summary>
        ''' Returns a hash code for this instance.
        ''' </summary>
        ''' <returns>A hash code for this instance.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' Equals compares the exponent or the roughness depending on what both sides hold,
            ' so any instance holding a value may equal another; only emptiness is hashed.
            Return If(IsEmpty, 0, 1)
        End Function

        ''' <summary>
        ''' Writes this instance to the specified writer.
        ''' </summary>
        ''' <param name="writer">The writer to write to.</param>
        Friend Sub WriteStreamItemValue(writer As Serialization.StreamSectionWriter)
            ' An absent value writes only a False flag and no value, which matches what the
            ' reading constructor expects.
            If _Exponent.HasValue Then
                writer.WriteBoolean(True)
                writer.WriteDouble(_Exponent.Value)
            Else
                writer.WriteBoolean(False)
            End If
            If _Roughness.HasValue Then
                writer.WriteBoolean(True)
                writer.WriteDouble(_Roughness.Value)
            Else
                writer.WriteBoolean(False)
            End If
        End Sub
    End Structure
End Namespace
