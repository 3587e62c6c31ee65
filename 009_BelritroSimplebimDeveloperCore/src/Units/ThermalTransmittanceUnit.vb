Imports System.ComponentModel

Namespace Units
    ''' <summary>
    ''' Compound unit made of power, area and temperature parts. Two instances match only when all
    ''' three parts match.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class ThermalTransmittanceUnit
        Inherits CompoundUnit

#Region "Private members"

        Private ReadOnly _PowerUnit As PowerUnit
        Private ReadOnly _AreaUnit As AreaUnit
        Private ReadOnly _TemperatureUnit As TemperatureUnit

#End Region 'Private members

#Region "Constructor"

        Public Sub New()
            Me.New(New PowerUnit(), New AreaUnit(), New TemperatureUnit())
        End Sub

        Public Sub New(powerUnit As PowerUnit, areaUnit As AreaUnit, temperatureUnit As TemperatureUnit)
            MyBase.New(UnitType.ThermalTransmittance)
            Me._PowerUnit = powerUnit
            Me._AreaUnit = areaUnit
            Me._TemperatureUnit = temperatureUnit
        End Sub

#End Region 'Constructor

#Region "Public properties"

        ''' <summary>
        ''' Get the power unit
        ''' </summary>
        Public ReadOnly Property PowerUnit() As PowerUnit
            Get
                Return Me._PowerUnit
            End Get
        End Property

        ''' <summary>
        ''' Get the area unit
        ''' </summary>
        Public ReadOnly Property AreaUnit() As AreaUnit
            Get
                Return Me._AreaUnit
            End Get
        End Property

        ''' <summary>
        ''' Get the temperature unit
        ''' </summary>
        Public ReadOnly Property TemperatureUnit() As TemperatureUnit
            Get
                Return Me._TemperatureUnit
            End Get
        End Property

#End Region 'Public properties

#Region "Protected methods"

        ''' <summary>
        ''' Logic of hashcode calculation (Overriden in inherited classes)
        ''' </summary>
        ''' <returns>Returns the hashcode of the object</returns>
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' Each part contributes its own GetHashCode, so instances with equal parts always hash
            ' alike. A Nothing part makes this throw NullReferenceException.
            Return Me.UnitType Xor Me.PowerUnit.GetHashCode() Xor Me.AreaUnit.GetHashCode() Xor Me.TemperatureUnit.GetHashCode()
        End Function

        ''' <summary>
        ''' Logic of equals comparison (Overriden in inherited classes)
        ''' </summary>
        ''' <param name="other">Other object to compare with</param>
        ''' <returns>Returns True if objects are equal, otherwise false</returns>
        Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
            If TypeOf other Is ThermalTransmittanceUnit Then
                ' Parts are compared with their own Equals in the order power, area, temperature.
                ' AndAlso stops at the first part that differs.
                Return Me.PowerUnit.Equals(DirectCast(other, ThermalTransmittanceUnit).PowerUnit) AndAlso Me.AreaUnit.Equals(DirectCast(other, ThermalTransmittanceUnit).AreaUnit) AndAlso Me.TemperatureUnit.Equals(DirectCast(other, ThermalTransmittanceUnit).TemperatureUnit)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Logic of compare to method (Overriden in inherited classes)
        ''' </summary>
        ''' <param name="other">Other object to compare with</param>
        ''' <returns>-1 if the other object is greater than this, 0 if equals, 1 if this is greater than the other</returns>
        Protected Overrides Function CompareToInternal(ByVal other As UnitDefinitionBase) As Integer
            ' Ordering is lexicographic: power first, then area, then temperature. For example,
            ' two units with equal power and area are ordered by their temperature units alone.
            ' The caller must pass a ThermalTransmittanceUnit, because DirectCast throws
            ' InvalidCastException for any other class.
            If Not Me.PowerUnit.CompareTo(DirectCast(other, ThermalTransmittanceUnit).PowerUnit) = 0 Then Return Me.PowerUnit.CompareTo(DirectCast(other, ThermalTransmittanceUnit).PowerUnit)

            If Not Me.AreaUnit.CompareTo(DirectCast(other, ThermalTransmittanceUnit).AreaUnit) = 0 Then Return Me.AreaUnit.CompareTo(DirectCast(other, ThermalTransmittanceUnit).AreaUnit)

            Return Me.TemperatureUnit.CompareTo(DirectCast(other, ThermalTransmittanceUnit).TemperatureUnit)
        End Function

#End Region 'Protected methods

#Region "Public methods"

        ''' <summary>
        ''' Get the unit symbol
        ''' </summary>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                ' The symbol is the power symbol, then "/", then the area symbol, ".", and the
                ' temperature symbol. Part symbols "W", "m²" and "K" give "W/m².K". Any unknown
                ' part shows as "?" inside the result.
                Return String.Format("{0}/{1}.{2}", Me.PowerUnit.UnitSymbol, Me.AreaUnit.UnitSymbol, Me.TemperatureUnit.UnitSymbol)
            End Get
        End Property

#End Region 'Public methods

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                ' The compound is unknown as soon as any single part is unknown.
                Return Me.PowerUnit.IsUnitNameUnknown OrElse Me.AreaUnit.IsUnitNameUnknown OrElse Me.TemperatureUnit.IsUnitNameUnknown
            End Get
        End Property

#Region "Debugging"

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Any exception, such as one raised by a Nothing part, is returned as its message
                ' so the debugger label never throws.
                Try
                    Return String.Concat(Me.UnitType.ToString(), " (", Me.UnitSymbol)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#End Region 'Debugging

    End Class
End Namespace
