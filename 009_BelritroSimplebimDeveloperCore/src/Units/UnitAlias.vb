Namespace Units
''' <summary>
''' Two aliases are equal when they share a base unit and a symbol, ignoring case. Factor is not
''' part of equality, so re-adding a symbol with a new factor counts as the same alias.
''' </summary>
Public Class UnitAlias
    Implements IEquatable(Of UnitAlias)
    Implements IComparable(Of UnitAlias)

#Region "Private fields"
    ''' <summary>
    ''' Unit symbol ("ft", "m2")
    ''' </summary>
    Private ReadOnly _symbol As String

    ''' <summary>
    ''' Base units
    ''' </summary>
    Private ReadOnly _baseUnit As UnitDefinitionBase

    Private ReadOnly _factor As Double

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Create unit definition
    ''' </summary>
    ''' <param name="symbol">Unit symbol</param>
    ''' <param name="baseUnit">Base unit reference</param>
    Friend Sub New(symbol As String, baseUnit As UnitDefinitionBase, factor As Double)
        _symbol = symbol
        _baseUnit = baseUnit
        _factor = factor
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Unit symbol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Symbol As String
        Get
            Return _symbol
        End Get
    End Property

    ''' <summary>
    ''' Base unit 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property BaseUnit As UnitDefinitionBase
        Get
            Return _baseUnit
        End Get
    End Property

    ''' <summary>
    ''' Factor from base unit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property Factor As Double
        Get
            Return _factor
        End Get
    End Property
#End Region


#Region "Methods - Generic functionality"

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the symbol case-insensitively so that "FT" and "ft" hash alike, which Equals
        ' requires.
        Return BaseUnit.GetHashCode() Xor StringComparer.OrdinalIgnoreCase.GetHashCode(Symbol)
    End Function

    Public Overloads Function Equals(other As UnitAlias) As Boolean Implements IEquatable(Of UnitAlias).Equals
        ' other must not be Nothing, because other.BaseUnit is read directly.
        Return BaseUnit = other.BaseUnit AndAlso Symbol.Equals(other.Symbol, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Overloads Function CompareTo(other As UnitAlias) As Integer Implements IComparable(Of UnitAlias).CompareTo
        ' Orders by symbol only and ignores the base unit. Unlike Equals, this comparison is
        ' case-sensitive.
        Return Symbol.CompareTo(other.Symbol)
    End Function

#End Region

End Class
End Namespace
