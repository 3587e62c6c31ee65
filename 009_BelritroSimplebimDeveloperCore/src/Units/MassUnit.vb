Imports System.ComponentModel

Namespace Units

    ''' <summary>
    ''' Represents a unit of mass.
    ''' </summary>
    ''' <seealso cref="SimpleUnit" />
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class MassUnit
        Inherits SimpleUnit

        ''' <summary>
        ''' Creates the mass unit.
        ''' </summary>
        ''' <param name="unitName">Name of the unit.</param>
        Public Sub New(unitName As MassUnitName)
            ' Fixes the kind to Mass, so hash codes and debugger text from this class always carry
            ' that kind.
            MyBase.New(UnitType.Mass)

            _UnitName = unitName
        End Sub

        ''' <summary>
        ''' Gets the symbol of the unit.
        ''' </summary>
        ''' <value>
        ''' The symbol of the unit.
        ''' </value>
        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                ' Lists the mapped names only; Unknown and any other value get an empty symbol
                ' rather than an exception.
                Select Case UnitName
                    Case MassUnitName.MetricTon : Return "t"
                    Case MassUnitName.Kilogram : Return "kg"
                    Case MassUnitName.Gram : Return "g"
                    Case MassUnitName.DryOunce : Return "oz"
                    Case MassUnitName.Pound : Return "lb"
                    Case Else : Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the unit.
        ''' </summary>
        ''' <value>
        ''' The name of the unit.
        ''' </value>
        Public ReadOnly Property UnitName As MassUnitName

        ''' <summary>
        ''' Calculates the hash code for this instance.
        ''' </summary>
        ''' <returns>Hash code of this instance.</returns>
        Protected Overrides Function GetHashCodeInternal() As Integer
            ' Mixes both enum values as integers. The kind is the same for every mass unit, so
            ' equal names always give equal hashes.
            Return UnitType Xor UnitName
        End Function

        ''' <summary>
        ''' Determines whether the specified System.Object is equal to this instance internally.
        ''' </summary>
        ''' <param name="other">The System.Object to compare with this instance.</param>
        ''' <returns>
        ''' <c>true</c> if the specified System.Object is equal to this instance; otherwise, <c>false</c>.
        ''' </returns>
        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            ' The type check keeps a unit of another kind from counting as equal just because its
            ' name has the same numeric value.
            If TypeOf other Is MassUnit Then
                Return UnitName = DirectCast(other, MassUnit).UnitName
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Compares the specified object with this instance internally.
        ''' </summary>
        ''' <param name="other">The object to compare with this instance.</param>
        ''' <returns>
        ''' <c>0</c> if the specified object is equal to this instance; 
        ''' a number less than <c>0</c> if the specified object is smaller than this instance; 
        ''' a number greater than <c>0</c> if the specified object is bigger than this instance.
        ''' </returns>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' Orders by the enum's numeric value, not by physical size. Throws
            ' InvalidCastException unless other is a MassUnit.
            Return UnitName.CompareTo(DirectCast(other, MassUnit).UnitName)
        End Function

        Friend Overrides Function UnitNameId() As Integer
            Return _UnitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return UnitName = MassUnitName.Unknown
            End Get
        End Property

        ''' <summary>
        ''' Gets the displayed value in the debugger of this instance.
        ''' </summary>
        ''' <value>The displayed value in the debugger of this instance.</value>
        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue() As String
            Get
                ' The debugger calls this, so any exception becomes the text shown instead of
                ' breaking the display.
                Try
                    Return String.Concat(New String() {UnitType.ToString(), ".", UnitName.ToString, ": ", UnitSymbol})
                Catch ex As Exception
                    Return ex.Message
                End Try
            End Get
        End Property

    End Class

End Namespace
