' Describes a time unit identified by a single TimeUnitName value. Equality and hashing both rest
' on that name. The symbol is looked up in localized resources, and UnitNameValue passes the same
' name to the SimpleUnit base as a plain integer.
Imports Belritro.simplebim.Developer.Core.Properties

Namespace Units

    ''' <summary>
    ''' Unit class for Time.
    ''' </summary>
    <DebuggerDisplay("Time: {UnitSymbol}")>
    Public NotInheritable Class TimeUnit
        Inherits SimpleUnit

        Public ReadOnly Property UnitName() As TimeUnitName
            Get
                Return Me._unitName
            End Get
        End Property
        Private _unitName As TimeUnitName

#Region "Implementation of Abstract Members of UnitDefinitionBase"

        ''' <inheritdoc />
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' Both operands are enums combined by XOR. Equal names yield equal hashes, which keeps
            ' hashing consistent with EqualsInternal.
            Return Me.UnitType Xor Me.UnitName
        End Function

        ''' <inheritdoc />
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            If TypeOf other IsNot TimeUnit Then
                Return False
            End If
            ' Only the name is compared here, and the type test above guarantees that the cast
            ' succeeds.
            Return (Me.UnitName = CType(other, TimeUnit).UnitName)
        End Function

        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                ' Each of the seven named values maps to its own resource string.
                Select Case Me.UnitName
                    Case TimeUnitName.Second
                        Return Properties.Resources.UnitSymbol_Second
                    Case TimeUnitName.Minute
                        Return Properties.Resources.UnitSymbol_Minute
                    Case TimeUnitName.Hour
                        Return Properties.Resources.UnitSymbol_Hour
                    Case TimeUnitName.Day
                        Return Properties.Resources.UnitSymbol_Day
                    Case TimeUnitName.Week
                        Return Properties.Resources.UnitSymbol_Week
                    Case TimeUnitName.Month
                        Return Properties.Resources.UnitSymbol_Month
                    Case TimeUnitName.Year
                        Return Properties.Resources.UnitSymbol_Year
                    Case Else
                        ' A value outside the seven names, such as an arbitrary integer cast to
                        ' TimeUnitName, falls back to the unknown symbol rather than throwing.
                        Return Properties.Resources.UnitSymbol_Unknown
                End Select
            End Get
        End Property
#End Region


#Region "SimpleUnit internals"

        Friend Overrides ReadOnly Property UnitNameValue() As Integer
            Get
                ' The enum is widened to Integer so that members of SimpleUnit can read the name
                ' as a plain number.
                Return Me._unitName
            End Get
        End Property

#End Region

    End Class

End Namespace
