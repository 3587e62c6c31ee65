' Describes a count unit by storing a CountUnitName next to the fixed UnitType.Count. Equality,
' hashing and ordering compare only that name. The symbol maps Piece to "pcs". UnitNameId and
' IsUnitNameUnknown expose the name as a number and as a check for an unknown name.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Units

    ''' <summary>
    ''' Count unit definition.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Public NotInheritable Class CountUnit
        Inherits SimpleUnit

        ''' <summary>
        ''' This field is set once, by the constructor; the parameterless constructor stores
        ''' Unknown.
        ''' </summary>
        Private ReadOnly m_UnitName As CountUnitName

        Public Sub New()
            Me.New(CountUnitName.Unknown)
        End Sub

        Public Sub New(unitName As CountUnitName)
            MyBase.New(UnitType.Count)
            Me.m_UnitName = unitName
        End Sub

        Public ReadOnly Property UnitName() As CountUnitName
            Get
                Return m_UnitName
            End Get
        End Property

        Protected Overrides Function GetHashCodeInternal() As Integer
            ' Instances with the same name always get the same hash, which agrees with
            ' EqualsInternal.
            Return UnitType Xor UnitName
        End Function

        Protected Overrides Function EqualsInternal(ByVal other As UnitDefinitionBase) As Boolean
            Dim result As Boolean
            ' Any other type, or Nothing, gives False.
            If TypeOf other Is CountUnit Then
                result = UnitName = DirectCast(other, CountUnit).UnitName
            Else
                result = False
            End If
            Return result
        End Function

        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' other must be a non-null CountUnit, because DirectCast throws for any other type.
            Return UnitName.CompareTo(DirectCast(other, CountUnit).UnitName)
        End Function

        ''' <inheritdoc />
        Public Overrides ReadOnly Property UnitSymbol() As String
            Get
                Dim unitSymbolResult As String
                ' Only Piece has a symbol; Unknown and every other name give "ND".
                Select Case UnitName
                    Case CountUnitName.Piece
                        unitSymbolResult = "pcs"
                    Case Else
                        unitSymbolResult = "ND"
                End Select
                Return unitSymbolResult
            End Get
        End Property

        Friend Overrides Function UnitNameId() As Integer
            ' Returns the numeric value of the enum.
            Return m_UnitName
        End Function

        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return (UnitName = CountUnitName.Unknown)
            End Get
        End Property

        ''' <inheritdoc />
        <EditorBrowsableAttribute(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim displayValue As String
                ' Exceptions are caught so that the debugger shows their message; a Piece unit
                ' reads "Count: Piece | Symbol: pcs".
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
