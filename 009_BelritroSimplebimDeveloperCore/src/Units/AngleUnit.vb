' Describes an angle unit by an AngleUnitName value on top of SimpleUnit with the fixed unit type
' Angle. Equality, hashing, ordering and the integer id all come from that name alone, so two
' instances with the same name behave as the same unit. UnitSymbol maps the name to a short label.
' DebuggerDisplayValue joins the type, name and symbol into one string for the debugger.
Imports System.ComponentModel

Namespace Units

    ''' <summary>
    ''' Angle Unit class.
    ''' </summary>
    <DebuggerDisplay("{DebuggerDisplayValue}")>
    Partial Public NotInheritable Class AngleUnit
        Inherits SimpleUnit

        Private ReadOnly _unitName As AngleUnitName

        ''' <summary>
        ''' The parameterless form creates an Unknown unit, so IsUnitNameUnknown returns True for
        ''' it.
        ''' </summary>
        Public Sub New()
            Me.New(AngleUnitName.Unknown)
        End Sub

        Public Sub New(unitName As AngleUnitName)
            MyBase.New(UnitType.Angle)
            Me._unitName = unitName
        End Sub

        Public ReadOnly Property UnitName As AngleUnitName
            Get
                Return _unitName
            End Get
        End Property

#Region "Base class overrides"

        Protected Overrides Function GetHashCodeInternal() As Integer
            ' The unit type is always Angle, so equal names give equal hashes, which matches
            ' EqualsInternal.
            Return CInt(Me.UnitType) Xor CInt(UnitName)
        End Function

        Protected Overrides Function EqualsInternal(other As UnitDefinitionBase) As Boolean
            ' The TypeOf check returns False for Nothing and for other unit kinds before the cast
            ' is reached.
            Return TypeOf other Is AngleUnit AndAlso UnitName = DirectCast(other, AngleUnit).UnitName
        End Function

        Protected Overrides Function CompareToInternal(other As UnitDefinitionBase) As Integer
            ' DirectCast throws InvalidCastException if other is not an AngleUnit, because no type
            ' check is made here.
            Return UnitName.CompareTo(DirectCast(other, AngleUnit).UnitName)
        End Function

        Friend Overrides Function UnitNameId() As Integer
            Return CInt(_unitName)
        End Function

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property UnitSymbol As String
            Get
                Dim s As String

                ' Any name other than Degree or Radian, including Unknown, falls to the Else
                ' branch and gets "Unknown".
                Select Case UnitName
                    Case AngleUnitName.Degree
                        s = "Deg."
                    Case AngleUnitName.Radian
                        s = "Rad."
                    Case Else
                        s = "Unknown"
                End Select

                Return s
            End Get
        End Property
        Public Overrides ReadOnly Property IsUnitNameUnknown As Boolean
            Get
                Return UnitName = AngleUnitName.Unknown
            End Get
        End Property
        ''' <summary>
        ''' This property is intended to be only for debugging purposes.
        ''' It will show a message irrespective of the Thread which calls this property.
        ''' </summary>
        ''' <returns></returns>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides ReadOnly Property DebuggerDisplayValue As String
            Get
                Dim s As String

                ' The debugger evaluates this property, so any exception is caught and its message
                ' is shown in place of the text.
                Try
                    s = String.Concat(Me.UnitType.ToString(), " - ", UnitName.ToString(), " - ", UnitSymbol)
                Catch ex As Exception
                    s = ex.Message
                End Try

                Return s
            End Get
        End Property

#End Region

    End Class

End Namespace
