#Region " Imports "

Imports System.ComponentModel

#End Region

Namespace Units
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class ElectricVoltageUnit
        Inherits SimpleUnit


#Region " Properties "

#Region " UnitName "

        ''' <summary>
        ''' Unit Name (for non-structural UnitTypes)
        ''' </summary>
        Public ReadOnly Property UnitName As ElectricVoltageUnitName

        Public Sub New()
            Me.New(ElectricVoltageUnitName.Unknown)
        End Sub

        Public Sub New(unitName As ElectricVoltageUnitName)
            MyBase.New(UnitType.ElectricVoltage)
            Me._UnitName = unitName
        End Sub

#End Region

#End Region

#Region " Methods "

#Region " GetHashCodeInternal "

        ''' <summary>
        ''' Serves as a hash function.
        ''' </summary>
        ''' <returns>
        ''' A hash code for the current object.
        ''' </returns>
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' The hash XORs the numeric codes of UnitType and UnitName. Different pairs can hash
            ' alike, so EqualsInternal decides equality. Units that EqualsInternal treats as equal
            ' must keep producing the same value here.
            Return Me.UnitType Xor Me.UnitName
        End Function

#End Region

#Region " Equals "

        ''' <summary>
        ''' Determines whether the specified <see cref="SimpleUnit" /> is equal to this instance.
        ''' </summary>
        ''' <param name="other">The <see cref="SimpleUnit" /> to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified <see cref="SimpleUnit" /> is equal to this instance; otherwise, <c>false</c>.
        ''' </returns>
        Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
            Dim equals As Boolean
            ' The type test comes first so that a unit of another class whose name enum has the
            ' same numeric code is never equal to this one.
            If TypeOf other Is ElectricVoltageUnit Then
                equals = Me.UnitName = DirectCast(other, ElectricVoltageUnit).UnitName
            Else
                equals = False
            End If
            Return equals
        End Function

#End Region

#Region " CompareTo "

        ''' <summary>
        ''' Implementation of method from <see cref="IComparable"/>
        ''' </summary>
        ''' <param name="other">An object to compare with this instance.</param>
        ''' <returns>
        ''' A value that indicates the relative order of the objects being compared. The return value has these meanings:
        ''' Value
        ''' Meaning
        ''' Less than zero    This instance is less than <paramref name="other"/>.
        ''' Zero    This instance is equal to <paramref name="other"/>.
        ''' Greater than zero    This instance is greater than <paramref name="other"/>.
        ''' </returns>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' Precondition: other must be an ElectricVoltageUnit, or DirectCast throws
            ' InvalidCastException. Units are ordered by the numeric value of the enum, not by
            ' voltage magnitude.
            Return CType(Me.UnitName, [Enum]).CompareTo(DirectCast(other, ElectricVoltageUnit).UnitName)
        End Function

#End Region

#End Region

#Region " Override Properties "

#Region " UnitSymbol "

        ''' <summary>
        ''' Unit symbol of the Unit.
        ''' </summary>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                Dim symbol As String
                Select Case Me.UnitName
                    Case ElectricVoltageUnitName.Volt
                        symbol = "V"
                    Case ElectricVoltageUnitName.KiloVolt
                        symbol = "kV"
                    ' Any name not listed above, Unknown included, falls back to "V". So the
                    ' symbol is never Nothing.
                    Case Else
                        symbol = "V"
                End Select
                Return symbol
            End Get
        End Property

#End Region

#End Region

#Region " Override Methods "



#End Region

#Region " ITypedUnit Interface "

        ''' <summary>
        ''' (Internal Use Only)
        ''' Gets the code of the UnitName.
        ''' </summary>
        ''' <returns>
        ''' The code of the UnitName.
        ''' </returns>
        Friend Overrides Function UnitNameId() As Integer
            ' Returns the enum's underlying numeric code, the same value the hash uses.
            Return UnitName
        End Function

        ''' <summary>
        ''' Indicates whether the unit name is unknown.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if unit name is unknown; <c>false</c> if not.
        ''' </value>
        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return Me.UnitName = Units.ElectricVoltageUnitName.Unknown
            End Get
        End Property


        ''' <summary>
        ''' Gets the debugger display value.
        ''' </summary>
        ''' <value>
        ''' The debugger display value.
        ''' </value>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' A debugger display must not throw, so the message of any failure is shown in
                ' place of the value.
                Try
                    Return Me.UnitType.ToString() & " - " & Me.UnitName.ToString & ":[" & Me.UnitSymbol
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#End Region


    End Class

End Namespace
