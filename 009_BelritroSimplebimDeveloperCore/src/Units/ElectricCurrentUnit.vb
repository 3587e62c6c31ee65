' Describes an electric current unit by storing an ElectricCurrentUnitName next to the fixed
' UnitType.ElectricCurrent. Equality, hashing and ordering compare only that name, because the
' type is the same for every instance. The symbol is "mA" or "A", or "ND" for any other name.
' UnitNameId exposes the name as a number, and IsUnitNameUnknown tests for Unknown.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Units

    ''' <summary>
    ''' ElectricCurrent unit definition.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class ElectricCurrentUnit
        Inherits SimpleUnit

        ''' <summary>
        ''' This field is set once, by the constructor; the parameterless constructor passes
        ''' Unknown.
        ''' </summary>
        Private ReadOnly m_UnitName As ElectricCurrentUnitName

        Public Sub New()
            Me.New(ElectricCurrentUnitName.Unknown)
        End Sub

        Public Sub New(unitName As ElectricCurrentUnitName)
            MyBase.New(UnitType.ElectricCurrent)
            Me.m_UnitName = unitName
        End Sub

        Public ReadOnly Property UnitName() As ElectricCurrentUnitName
            Get
                Return m_UnitName
            End Get
        End Property

        Protected Overrides Function GetHashCodeInternal() As Integer
            ' The two enum values are combined bitwise, so two instances with the same name always
            ' give the same hash, which agrees with EqualsInternal.
            Return UnitType Xor UnitName
        End Function

        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            Dim result As Boolean
            ' If other is of any other unit type, or is Nothing, the result is False.
            If TypeOf other Is ElectricCurrentUnit Then
                result = UnitName = DirectCast(other, ElectricCurrentUnit).UnitName
            Else
                result = False
            End If
            Return result
        End Function

        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' other must be a non-null ElectricCurrentUnit, because DirectCast throws for any
            ' other type. The order follows the underlying values of the enum.
            Return UnitName.CompareTo(DirectCast(other, ElectricCurrentUnit).UnitName)
        End Function

        ''' <inheritdoc />
        Public Overrides ReadOnly Property UnitSymbol() As String
            Get
                Dim unitSymbolResult As String
                ' Only MilliAmpere and Ampere have symbols; Unknown and every other name give
                ' "ND".
                Select Case UnitName
                    Case ElectricCurrentUnitName.MilliAmpere
                        unitSymbolResult = "mA"
                    Case ElectricCurrentUnitName.Ampere
                        unitSymbolResult = "A"
                    Case Else
                        unitSymbolResult = "ND"
                End Select
                Return unitSymbolResult
            End Get
        End Property

        Friend Overrides Function UnitNameId() As Integer
            ' Returns the numeric value of the enum.
            Return m_UnitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return (UnitName = ElectricCurrentUnitName.Unknown)
            End Get
        End Property

        ''' <inheritdoc />
        <EditorBrowsableAttribute(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim displayValue As String
                ' Exceptions are caught so that the debugger shows their message; an Ampere unit
                ' reads "ElectricCurrent: Ampere | Symbol: A".
                Try
                    displayValue = String.Concat({UnitType.ToString(), ": ", UnitName.ToString(), " | Symbol: ", UnitSymbol})
                Catch ex As Exception
                    displayValue = ex.Message
                End Try
                Return displayValue
            End Get
        End Property

    End Class

End Namespace
