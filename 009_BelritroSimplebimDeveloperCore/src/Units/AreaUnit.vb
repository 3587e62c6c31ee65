' Describes an area unit as a DimensionalUnit fixed to UnitType.Area, and maps the stored
' dimensional unit name to a squared symbol. Equality, hashing and ordering look only at the unit
' name, because every instance has the same unit type. The debugger display joins the type, the
' name and the symbol into one string.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Units

    ''' <summary>
    ''' Area unit definition.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class AreaUnit
        Inherits DimensionalUnit

        ''' <summary>
        ''' The parameterless form stores the Unknown name, whose symbol falls through to "ND".
        ''' </summary>
        Public Sub New()
            MyBase.New(UnitType.Area, DimensionalUnitName.Unknown)
        End Sub

        Public Sub New(unitName As DimensionalUnitName)
            MyBase.New(UnitType.Area, unitName)
        End Sub

        ''' <inheritdoc />
        Public Overrides ReadOnly Property UnitSymbol() As String
            Get
                Dim unitSymbolResult As String
                ' Any name without its own case, including Unknown, gives "ND"; for example, Metre
                ' gives "m²".
                Select Case UnitName
                    Case DimensionalUnitName.Millimetre
                        unitSymbolResult = "mm²"
                    Case DimensionalUnitName.Centimetre
                        unitSymbolResult = "cm²"
                    Case DimensionalUnitName.Inch
                        unitSymbolResult = "in²"
                    Case DimensionalUnitName.Foot
                        unitSymbolResult = "ft²"
                    Case DimensionalUnitName.Yard
                        unitSymbolResult = "yd²"
                    Case DimensionalUnitName.Metre
                        unitSymbolResult = "m²"
                    Case Else
                        unitSymbolResult = "ND"
                End Select
                Return unitSymbolResult
            End Get
        End Property

        ''' <summary>
        ''' The two enum values are combined bitwise, so two instances with the same name always
        ''' give the same hash, which agrees with EqualsInternal.
        ''' </summary>
        Protected Overrides Function GetHashCodeInternal() As Integer
            Return UnitType Xor UnitName
        End Function

        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            Dim result As Boolean
            ' If other is not an AreaUnit, or is Nothing, result keeps its default value of False.
            If TypeOf other Is AreaUnit Then
                result = UnitName = DirectCast(other, AreaUnit).UnitName
            End If
            Return result
        End Function

        ''' <summary>
        ''' other must be a non-null AreaUnit, because DirectCast throws for any other type. The
        ''' order follows the underlying values of the enum.
        ''' </summary>
        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            Return UnitName.CompareTo(DirectCast(other, AreaUnit).UnitName)
        End Function

        ''' <inheritdoc />
        <EditorBrowsableAttribute(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim displayValue As String
                ' Exceptions are caught so that the debugger shows their message instead of
                ' failing; a Metre area reads "Area: Metre | Symbol: m²".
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
