' Describes a free-form unit that is identified only by its symbol text. It also carries an
' optional rounding setting that plays no part in equality or hashing.
Namespace Units
<DebuggerDisplay("Other: {UnitSymbol}")>
Public Class OtherUnit
    Inherits UnitDefinitionBase

    Private ReadOnly _unitSymbol As String

#Region "Constructors"

    Public Sub New(unitSymbol As String)
        MyBase.New(UnitType.Other)
        _unitSymbol = unitSymbol
    End Sub

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property UnitSymbol As String
        Get
            Return _unitSymbol
        End Get
    End Property

    ''' <summary>
    ''' Neither the hash nor equality reads this, so two units that differ only in rounding count as
    ''' equal.
    ''' </summary>
    Public Property Rounding As RoundingBase

#End Region

#Region "Methods"

    Protected Overrides Function GetHashCodeInternal() As Integer
        Return UnitType Xor UnitSymbol.GetHashCode
    End Function

    Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
        ' The class is not sealed, so subclasses also pass this check.
        If Not TypeOf other Is OtherUnit Then Return False
        Dim otherCasted = DirectCast(other, OtherUnit)

        Return Me.UnitSymbol = otherCasted.UnitSymbol
    End Function

#End Region

End Class
End Namespace
