Imports System.CodeDom
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Enums

Namespace Units
    ''' <summary>
    ''' Sealed class. Equality, ordering and hashing depend only on the unit name.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class TimeUnit
        Inherits SimpleUnit

#Region "Private members"

        Private ReadOnly _UnitName As TimeUnitName

#End Region 'Private members

#Region "Constructor"

        Public Sub New()
            Me.New(TimeUnitName.Unknown)
        End Sub

        Public Sub New(unitName As TimeUnitName)
            MyBase.New(UnitType.Time)
            Me._UnitName = unitName
        End Sub

#End Region 'Constructor


#Region "Public properties"

        ''' <summary>
        ''' Get the unit name
        ''' </summary>
        Public ReadOnly Property UnitName As TimeUnitName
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
            ' Unit type and unit name are combined as integers with Xor. Equal instances always
            ' share both values, so they hash alike.
            Return Me.UnitType Xor Me.UnitName
        End Function

        ''' <summary>
        ''' Logic of equals comparison (Overriden in inherited classes)
        ''' </summary>
        ''' <param name="other">Other object to compare with</param>
        ''' <returns>Returns True if objects are equal, otherwise false</returns>
        Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
            ' Other unit classes never equal a time unit, whatever their numeric unit name.
            If TypeOf other Is TimeUnit Then
                Return Me.UnitName = DirectCast(other, TimeUnit).UnitName
            End If

            Return False
        End Function

        ''' <summary>
        ''' Logic of compare to method (Overriden in inherited classes)
        ''' </summary>
        ''' <param name="other">Other object to compare with</param>
        ''' <returns>-1 if the other object is greater than this, 0 if equals, 1 if this is greater than the other</returns>
        Protected Overrides Function CompareToInternal(ByVal other As UnitDefinitionBase) As Integer
            ' Order follows the declared integer values of TimeUnitName, not duration. A
            ' non-TimeUnit argument makes DirectCast throw InvalidCastException.
            Return Me.UnitName.CompareTo(DirectCast(other, TimeUnit).UnitName)
        End Function

#End Region 'Protected methods

#Region "Public methods"

        ''' <summary>
        ''' Get the unit symbol
        ''' </summary>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                Select Case Me.UnitName
                    Case TimeUnitName.Second : Return "s"
                    Case TimeUnitName.Minute : Return "min"
                    Case TimeUnitName.Hour : Return "h"
                    Case TimeUnitName.Day : Return "d"
                    Case TimeUnitName.Week : Return "w"
                    ' Symbols are case-sensitive. "M" is month, while minutes use "min".
                    Case TimeUnitName.Month : Return "M"
                    Case TimeUnitName.Year : Return "Y"
                    ' Unknown and any unlisted name fall back to "?".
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
                Return (Me.UnitName = TimeUnitName.Unknown)
            End Get
        End Property

#End Region

#Region "Debugging"

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                ' Exceptions are returned as their message so inspecting the object in a debugger
                ' never throws.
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
