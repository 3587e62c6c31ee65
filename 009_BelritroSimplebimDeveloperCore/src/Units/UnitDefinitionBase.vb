' Abstract base for unit definitions that fixes the unit type at construction and hands hashing,
' equality and ordering to subclass hooks. Equals(Object) narrows to the typed overload, which
' rejects Nothing before calling EqualsInternal. The = operator treats two Nothing values as equal
' and otherwise calls Equals, and <> negates it. CompareTo orders by unit type first and calls
' CompareToInternal only to break ties. Dictionaries keyed by this type rely on GetHashCode and
' Equals, so GetHashCodeInternal must agree with EqualsInternal.
Imports System.ComponentModel

Namespace Units
Public MustInherit Class UnitDefinitionBase
    Implements IComparable(Of UnitDefinitionBase)
    Implements IEquatable(Of UnitDefinitionBase)

#Region "Private fields"
    ''' <summary>
    ''' Unit type
    ''' </summary>
    Private ReadOnly _unitType As UnitType
#End Region

#Region "Public fields"
    Public MustOverride ReadOnly Property UnitSymbol As String
    Public MustOverride ReadOnly Property IsUnitNameUnknown As Boolean
#End Region

#Region "Abstract methods - debugger"
    Protected MustOverride Function GetHashCodeInternal() As Integer
    Protected MustOverride Function EqualsInternal(other As UnitDefinitionBase) As Boolean
    Protected MustOverride Function CompareToInternal(other As UnitDefinitionBase) As Integer
#End Region


#Region "Abstract methods - debugger"
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public MustOverride ReadOnly Property DebuggerDisplayValue As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Create unit definition
    ''' </summary>
    ''' <param name="unitType">Unit type</param>
    Protected Sub New(unitType As UnitType)
        _unitType = unitType
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Unit type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property UnitType As UnitType
        Get
            Return _unitType
        End Get
    End Property
#End Region

#Region "Generic Object Interface"

    Public Overrides Function GetHashCode() As Integer
        Return GetHashCodeInternal()
    End Function

    ''' <summary>
    ''' Nothing = Nothing gives True. A non-Nothing left against a Nothing right reaches the typed
    ''' Equals, which returns False. Neither case calls EqualsInternal with Nothing.
    ''' </summary>
    Public Shared Operator =(left As UnitDefinitionBase, right As UnitDefinitionBase) As Boolean
        If (left Is Nothing) Then
            Return (right Is Nothing)
        End If
        Return left.Equals(right)
    End Operator

    Public Shared Operator <>(left As UnitDefinitionBase, right As UnitDefinitionBase) As Boolean
        Return Not (left = right)
    End Operator

    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Nothing) Then
            Return False
        End If
        ' Any subclass instance passes this check, so the two objects may be different subclasses.
        ' EqualsInternal has to handle that.
        If (TypeOf (obj) Is UnitDefinitionBase) Then
            Dim unit As UnitDefinitionBase = CType(obj, UnitDefinitionBase)
            Return Equals(unit)
        End If
        Return False
    End Function

    Public Overloads Function Equals(obj As UnitDefinitionBase) As Boolean Implements IEquatable(Of UnitDefinitionBase).Equals
        If (obj Is Nothing) Then
            Return False
        End If
        Return EqualsInternal(obj)
    End Function

    ''' <summary>
    ''' Units of different types are ordered by UnitType alone, and the subclass comparison never
    ''' runs for them.
    ''' </summary>
    Public Function CompareTo(other As UnitDefinitionBase) As Integer Implements IComparable(Of UnitDefinitionBase).CompareTo
        If (_unitType.CompareTo(other.UnitType) = 0) Then
            Return CompareToInternal(other)
        End If
        Return _unitType.CompareTo(other.UnitType)
    End Function

#End Region

End Class
End Namespace
