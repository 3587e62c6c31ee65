' Represents a pressure unit as a fixed PressureUnitName tied to UnitType.Pressure. It implements
' the base class's hashing, equality, ordering, symbol and debugger hooks. Only the stored name
' takes part in comparison.
Namespace Units
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class PressureUnit
        Inherits SimpleUnit

        Private ReadOnly _unitName As PressureUnitName

        ''' <summary>
        ''' Creates an Unknown unit, whose symbol is the fallback text.
        ''' </summary>
        Public Sub New()
            Me.New(PressureUnitName.Unknown)
        End Sub

        Public Sub New(unitName As PressureUnitName)
            MyBase.New(UnitType.Pressure)
            Me._unitName = unitName
        End Sub


        Public ReadOnly Property UnitName As PressureUnitName
            Get
                Return _unitName
            End Get
        End Property

        ''' <summary>
        ''' Combines the type and name ordinals by XOR, so 5 and 2 give 7.
        ''' </summary>
        Protected Overrides Function GetHashCodeInternal() As Integer
            Return CInt(UnitType) Xor CInt(UnitName)
        End Function

        ''' <summary>
        ''' Type check first: a SoundPressureUnit also shows Pa, yet it is never equal to a
        ''' PressureUnit.
        ''' </summary>
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean

            If (TypeOf other Is PressureUnit) Then

                Return UnitName = DirectCast(other, PressureUnit).UnitName
            End If

            Return False
        End Function

        ''' <summary>
        ''' Assumes other is a PressureUnit; another type throws InvalidCastException, and Nothing
        ''' throws NullReferenceException on the UnitName access.
        ''' </summary>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            Return CType(UnitName, IComparable).CompareTo(DirectCast(other, PressureUnit).UnitName)
        End Function

        Public Overrides ReadOnly Property UnitSymbol As String
            Get

                ' Only Pascal and KiloPascal have symbols; Unknown and any other value return
                ' Unknown Type!.
                Select Case UnitName

                    Case PressureUnitName.Pascal
                        Return "Pa"

                    Case PressureUnitName.KiloPascal
                        Return "kPa"

                    Case Else
                        Return "Unknown Type!"
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Exposes the enum's integer value to SimpleUnit callers.
        ''' </summary>
        Friend Overrides Function UnitNameId() As Integer
            Return _unitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return UnitName = PressureUnitName.Unknown
            End Get
        End Property


        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' The debugger reads this text, so any failure is returned as the exception
                ' message rather than thrown; normal output reads like Pressure | Pascal | Pa.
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
