' Describes a velocity unit as a length unit paired with a time unit. The symbol, equality and
' hash are all built from those two parts.
Namespace Units
<DebuggerDisplay("LinearVelocity: {UnitSymbol}")>
Public NotInheritable Class LinearVelocityUnit
    Inherits CompoundUnit

    Private ReadOnly _lengthUnit As LengthUnit
    Private ReadOnly _timeUnit As TimeUnit

#Region "Constructors"

    ''' <summary>
    ''' Both parts are stored as given and are read back by the hash, equality and symbol members.
    ''' </summary>
    Public Sub New(lengthUnit As LengthUnit, timeUnit As TimeUnit)
        MyBase.New(UnitType.LinearVelocity)
        _lengthUnit = lengthUnit
        _timeUnit = timeUnit
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property LengthUnit As LengthUnit
        Get
            Return _lengthUnit
        End Get
    End Property

    Public ReadOnly Property TimeUnit As TimeUnit
        Get
            Return _timeUnit
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' XORs the type with each part's own hash, so two velocities with equal parts get the same
    ''' hash, as EqualsInternal requires.
    ''' </summary>
    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor LengthUnit.GetHashCode Xor TimeUnit.GetHashCode
    End Function

    ''' <summary>
    ''' Each part is compared with its own Equals, so a metre-based velocity differs from a
    ''' millimetre-based one with the same time unit.
    ''' </summary>
    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        If Not TypeOf other Is LinearVelocityUnit Then Return False
        Dim otherCasted = DirectCast(other, LinearVelocityUnit)

        If Not LengthUnit.Equals(otherCasted.LengthUnit) Then Return False
        If Not TimeUnit.Equals(otherCasted.TimeUnit) Then Return False

        Return True
    End Function

    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            ' For a metre length unit the result is "m / " followed by the time unit's symbol.
            Return String.Format("{0} / {1}", LengthUnit.UnitSymbol, TimeUnit.UnitSymbol)
        End Get
    End Property

#End Region
End Class
End Namespace
