' Represents a sound pressure unit as a fixed SoundPressureUnitName under UnitType.SoundPressure.
' It fills in the base class's hash, equality, ordering, symbol and debugger members. Comparison
' looks only at the stored name.
Namespace Units
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class SoundPressureUnit
        Inherits SimpleUnit

        Private ReadOnly _unitName As SoundPressureUnitName

        ''' <summary>
        ''' Falls back to Unknown, so IsUnitNameUnknown reports True.
        ''' </summary>
        Public Sub New()
            Me.New(SoundPressureUnitName.Unknown)
        End Sub

        Public Sub New(unitName As SoundPressureUnitName)
            MyBase.New(UnitType.SoundPressure)
            Me._unitName = unitName
        End Sub

        Public ReadOnly Property UnitName As SoundPressureUnitName
            Get
                Return _unitName
            End Get
        End Property

        ''' <summary>
        ''' XOR of the type and name ordinals; for example, 5 and 2 give 7.
        ''' </summary>
        Protected Overrides Function GetHashCodeInternal() As Integer
            Return CInt(UnitType) Xor CInt(UnitName)
        End Function

        ''' <summary>
        ''' Matching by type keeps this unit distinct from PressureUnit.Pascal, although both use
        ''' the symbol Pa.
        ''' </summary>
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean

            If (TypeOf other Is SoundPressureUnit) Then

                Return UnitName = DirectCast(other, SoundPressureUnit).UnitName
            End If

            Return False
        End Function

        ''' <summary>
        ''' Precondition: other is a SoundPressureUnit. Anything else makes DirectCast throw, and
        ''' Nothing fails on UnitName.
        ''' </summary>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            Return CType(UnitName, IComparable).CompareTo(DirectCast(other, SoundPressureUnit).UnitName)
        End Function

        Public Overrides ReadOnly Property UnitSymbol As String
            Get

                ' Pascal is the only named symbol; every other value, Unknown included, returns
                ' Unknown Type!.
                Select Case UnitName
                    Case SoundPressureUnitName.Pascal
                        Return "Pa"

                    Case Else
                        Return "Unknown Type!"
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Returns the enum's underlying integer for code that only sees SimpleUnit.
        ''' </summary>
        Friend Overrides Function UnitNameId() As Integer
            Return _unitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return UnitName = SoundPressureUnitName.Unknown
            End Get
        End Property


        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Errors become the returned message so the debugger display never throws.
                Try
                    Return _
                        String.Concat(
                                        UnitType.ToString(),
                                        " | ",
                                        UnitName.ToString(),
                                        " | ",
                                        UnitSymbol)

                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

    End Class
End Namespace
