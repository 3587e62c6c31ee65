' Represents a power unit as a fixed PowerUnitName paired with UnitType.Power. It supplies the
' hashing, equality, ordering, symbol and debugger text that UnitDefinitionBase expects. Equality
' and ordering depend only on the stored name.
Namespace Units
    ''' <summary>
    ''' Abstrahiert eine Leistungseinheit.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class PowerUnit
        Inherits SimpleUnit

        Private ReadOnly _unitName As PowerUnitName

        ''' <summary>
        ''' Defaults to Unknown, so IsUnitNameUnknown is True for units built this way.
        ''' </summary>
        Public Sub New()
            Me.New(PowerUnitName.Unknown)
        End Sub

        Public Sub New(unitName As PowerUnitName)
            MyBase.New(UnitType.Power)
            Me._unitName = unitName
        End Sub


        Public ReadOnly Property UnitName As PowerUnitName
            Get
                Return _unitName
            End Get
        End Property

        ''' <summary>
        ''' XOR of the type and name ordinals; for example, ordinals 5 and 2 give 7.
        ''' </summary>
        Protected Overrides Function GetHashCodeInternal() As Integer
            Return CInt(UnitType) Xor CInt(UnitName)
        End Function

        ''' <summary>
        ''' Only another PowerUnit with the same name matches. Any other type gives False, even when
        ''' its name ordinal is equal.
        ''' </summary>
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean

            If (TypeOf other Is PowerUnit) Then

                Return UnitName = DirectCast(other, PowerUnit).UnitName
            End If

            Return False
        End Function

        ''' <summary>
        ''' Orders by the enum's underlying value. other must be a PowerUnit; any other type makes
        ''' DirectCast throw InvalidCastException.
        ''' </summary>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            Return CType(UnitName, IComparable).CompareTo(DirectCast(other, PowerUnit).UnitName)
        End Function

        Public Overrides ReadOnly Property UnitSymbol As String
            Get

                ' Unknown, and any name without a case below, yields the text Unknown Type! rather
                ' than an exception.
                Select Case UnitName

                    Case PowerUnitName.Watt
                        Return "W"

                    Case PowerUnitName.KiloWatt
                        Return "kW"

                    Case PowerUnitName.MegaWatt
                        Return "MW"

                    Case Else
                        Return "Unknown Type!"
                End Select

            End Get
        End Property


        ''' <summary>
        ''' Widens the enum to its integer value, so code typed against SimpleUnit can read the name
        ''' without knowing the concrete enum.
        ''' </summary>
        Friend Overrides Function UnitNameId() As Integer
            Return _unitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return UnitName = PowerUnitName.Unknown
            End Get
        End Property


        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' The catch keeps the debugger showing the error message instead of failing;
                ' normal output reads like Power | Watt | W.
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
