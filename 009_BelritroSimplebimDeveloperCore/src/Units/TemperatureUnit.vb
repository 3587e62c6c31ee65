Imports System.CodeDom
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Enums

Namespace Units
    ''' <summary>
    ''' Sealed class. Equality, ordering and hashing depend only on the unit name, so two instances
    ''' with the same name act as the same key.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class TemperatureUnit
        Inherits SimpleUnit

#Region "Private members"

        Private ReadOnly _UnitName As TemperatureUnitName

#End Region 'Private members

#Region "Constructor"

        Public Sub New()
            Me.New(TemperatureUnitName.Unknown)
        End Sub

        Public Sub New(unitName As TemperatureUnitName)
            MyBase.New(UnitType.Temperature)
            Me._UnitName = unitName
        End Sub

#End Region 'Constructor


#Region "Public properties"

        ''' <summary>
        ''' Get the unit name
        ''' </summary>
        Public ReadOnly Property UnitName As TemperatureUnitName
            Get
                Return Me._UnitName
            End Get
        End Property

#End Region 'Public properties

#Region "Protected methods"

        ''' <summary>
        ''' Logic of hashcode calculation (Overriden in inherited classes)
        ''' </summary>
        ''' <returns>Returns the hashcode of the object</returns>
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' Both values are combined as integers with Xor. Equal instances share a unit type and
            ' unit name, so they always hash alike, as EqualsInternal requires.
            Return Me.UnitType Xor Me.UnitName
        End Function

        ''' <summary>
        ''' Logic of equals comparison (Overriden in inherited classes)
        ''' </summary>
        ''' <param name="other">Other object to compare with</param>
        ''' <returns>Returns True if objects are equal, otherwise false</returns>
        Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
            ' Any other unit class never equals a temperature unit, even one with the same numeric
            ' unit name.
            If TypeOf other Is TemperatureUnit Then
                Return Me.UnitName = DirectCast(other, TemperatureUnit).UnitName
            End If

            Return False
        End Function

        ''' <summary>
        ''' Logic of compare to method (Overriden in inherited classes)
        ''' </summary>
        ''' <param name="other">Other object to compare with</param>
        ''' <returns>-1 if the other object is greater than this, 0 if equals, 1 if this is greater than the other</returns>
        Protected Overrides Function CompareToInternal(ByVal other As UnitDefinitionBase) As Integer
            ' Order follows the declared integer values of TemperatureUnitName, not physical
            ' scale. The caller must pass a TemperatureUnit, because DirectCast throws
            ' InvalidCastException for any other class.
            Return Me.UnitName.CompareTo(DirectCast(other, TemperatureUnit).UnitName)
        End Function

#End Region 'Protected methods

#Region "Public methods"

        ''' <summary>
        ''' Get the unit symbol
        ''' </summary>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                Select Case Me.UnitName
                    Case TemperatureUnitName.Kelvin : Return "K"
                    Case TemperatureUnitName.Celcius : Return "°C"
                    Case TemperatureUnitName.Farenheit : Return "°F"
                    ' Unknown and any name not listed above fall back to "?".
                    Case Else : Return "?"
                End Select
            End Get
        End Property

#End Region 'Public methods

#Region "Internal methods"

        Friend Overrides Function UnitNameId() As Integer
            ' Returns the stored enum value as its underlying Integer.
            Return CType(Me._UnitName, Integer)
        End Function

#End Region 'Internal methods

#Region "MyRegion"
        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return (Me.UnitName = TemperatureUnitName.Unknown)
            End Get
        End Property
#End Region


#Region "Debugging"

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' A debugger label should not throw, so any exception is shown as its message
                ' instead.
                Try
                    Return String.Concat(Me.UnitType.ToString(), " (", Me.UnitName.ToString, " ", Me.UnitSymbol)
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

#End Region 'Debugging

    End Class
End Namespace
