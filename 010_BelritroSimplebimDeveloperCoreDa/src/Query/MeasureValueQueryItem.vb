#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

#End Region

Namespace Query

    ''' <summary>
    ''' Represents a measure value query item.
    ''' </summary>
    Partial Public Class MeasureValueQueryItem : Inherits ValueQueryItem

#Region " Constructors "

        ''' <summary>
        ''' New.
        ''' </summary>
        Public Sub New(ByVal [operator] As NumericOperator,
                       ByVal value As Double,
                       ByVal decimals As Integer?,
                       ByVal tolerance As Double,
                       ByVal unit As UnitDefinitionBase)

            ' Uses the base constructor without column identities.
            _operator = [operator]
            _value = value
            _decimals = decimals
            _tolerance = tolerance
            _unit = unit

            InitializeLimitValues()

        End Sub

        ''' <summary>
        ''' New.
        ''' </summary>
        Public Sub New(ByVal columnIdentity As IdentityBase,
                       ByVal [operator] As NumericOperator,
                       ByVal value As Double,
                       ByVal decimals As Integer?,
                       ByVal tolerance As Double,
                       ByVal unit As UnitDefinitionBase)

            MyBase.New(columnIdentity)

            _operator = [operator]
            _value = value
            _decimals = decimals
            _tolerance = tolerance
            _unit = unit

            InitializeLimitValues()

        End Sub

        ''' <summary>
        ''' New.
        ''' </summary>
        Public Sub New(ByVal columnIdentities As IEnumerable(Of IdentityBase),
                       ByVal [operator] As NumericOperator,
                       ByVal value As Double,
                       ByVal decimals As Integer?,
                       ByVal tolerance As Double,
                       ByVal unit As UnitDefinitionBase)

            MyBase.New(columnIdentities)

            _operator = [operator]
            _value = value
            _decimals = decimals
            _tolerance = tolerance
            _unit = unit

            InitializeLimitValues()

        End Sub

        ''' <summary>
        ''' Derives the band and rounded limits from the fields, so every constructor must set all
        ''' fields before calling it. Example: value 10, tolerance 0.5 and 0 decimals give ceiling
        ''' 10.5 and floor 9.5. Banker's rounding turns both of those into 10, so rounding can
        ''' collapse the band onto the value.
        ''' </summary>
        Private Sub InitializeLimitValues()

            ' A zero tolerance makes ceiling and floor both equal the value.
            _ceilingValue = Me._value + _tolerance

            _floorValue = Me._value - _tolerance

            ' Without decimals the rounded values equal the unrounded ones. Callers can then read
            ' the Rounded* properties whether or not rounding is set.
            If Not _decimals.HasValue Then

                _roundedValue = _value
                _roundedCeilingValue = _ceilingValue
                _roundedFloorValue = _floorValue

            Else

                ' System.Math.Round throws ArgumentOutOfRangeException unless decimals lies between 0 and
                ' 15, so construction fails outside that range.
                _roundedValue = System.Math.Round(_value, _decimals.Value, MidpointRounding.ToEven)
                _roundedCeilingValue = System.Math.Round(_ceilingValue, _decimals.Value, MidpointRounding.ToEven)
                _roundedFloorValue = System.Math.Round(_floorValue, _decimals.Value, MidpointRounding.ToEven)

            End If

        End Sub

#End Region

#Region " Properties "

        Private _operator As NumericOperator
        ''' <summary>
        ''' Gets measure operator.
        ''' </summary>
        Public ReadOnly Property [Operator] As NumericOperator
            Get
                Return _operator
            End Get
        End Property

        Private _value As Double
        ''' <summary>
        ''' Gets measure value.
        ''' </summary>
        Public ReadOnly Property Value As Double
            Get
                Return _value
            End Get
        End Property

        Private _roundedValue As Double
        ''' <summary>
        ''' Gets measure value rounded off to the given decimal digits.
        ''' </summary>
        Public ReadOnly Property RoundedValue As Double
            Get
                Return _roundedValue
            End Get
        End Property


        Private _ceilingValue As Double
        ''' <summary>
        ''' Gets value plus tolerance (ceiling value).
        ''' </summary>
        Public ReadOnly Property CeilingValue As Double
            Get
                Return _ceilingValue
            End Get
        End Property

        Private _roundedCeilingValue As Double
        ''' <summary>
        ''' Gets ceiling value rounded off to the given decimal digits.
        ''' </summary>
        Public ReadOnly Property RoundedCeilingValue As Double
            Get
                Return _roundedCeilingValue
            End Get
        End Property


        Private _floorValue As Double
        ''' <summary>
        ''' Gets value minus tolerance (floor value).
        ''' </summary>
        Public ReadOnly Property FloorValue As Double
            Get
                Return _floorValue
            End Get
        End Property

        Private _roundedFloorValue As Double
        ''' <summary>
        ''' Gets floor value rounded off to the given decimal digits.
        ''' </summary>
        Public ReadOnly Property RoundedFloorValue As Double
            Get
                Return _roundedFloorValue
            End Get
        End Property

        Private _decimals As Integer?
        ''' <summary>
        ''' Gets whether the measure has defined decimal digits or not.
        ''' </summary>
        Public ReadOnly Property HasRounding As Boolean
            Get
                Return _decimals.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of decimals of measure.
        ''' </summary>
        Public ReadOnly Property Decimals As Integer
            Get
                ' Returns -1 when no decimals are set. Equality relies on this, so an absent
                ' rounding only matches another absent rounding.
                If Not HasRounding Then Return -1 Else Return _decimals.Value
            End Get
        End Property

        Private _tolerance As Double
        ''' <summary>
        ''' Gets boolean value indicating whether tolerance is defined for the given measure value.
        ''' </summary>
        Public ReadOnly Property HasTolerance As Boolean
            Get
                ' A tolerance of zero or below reports no tolerance, even though the limits are
                ' still computed from it.
                Return _tolerance > 0
            End Get
        End Property

        ''' <summary>
        ''' Gets measure value tolerance.
        ''' </summary>
        Public ReadOnly Property Tolerance As Double
            Get
                Return _tolerance
            End Get
        End Property

        Private _unit As UnitDefinitionBase
        ''' <summary>
        ''' Gets boolean value indicating whether the measure has defined unit or not.
        ''' </summary>
        Public ReadOnly Property HasUnit As Boolean
            Get
                Return Nothing IsNot _unit
            End Get
        End Property

        ''' <summary>
        ''' Gets query item unit.
        ''' </summary>
        Public ReadOnly Property Unit As UnitDefinitionBase
            Get
                Return _unit
            End Get
        End Property

        ''' <summary>
        ''' Gets query item value type.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As ColumnType
            Get
                Return ColumnType.MeasureValue
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Writes the item in the layout of the numeric item (section 39).
        ''' </summary>
        Friend Overrides Sub AppendToStreamAsSubSection(section As Serialization.StreamSectionWriter)
            Dim writer As New Serialization.StreamSectionWriter(CByte(39), section)
            Me.AppendColumnIdentitiesToStream(writer)
            writer.WriteByte(CByte(_operator))
            writer.WriteDouble(_value)
            writer.WriteInt32(If(_decimals.HasValue, _decimals.Value, -1))
            writer.WriteDouble(_tolerance)
            writer.Close()
        End Sub

        ''' <summary>
        ''' Checks equality with another query item.
        ''' </summary>
        ''' <param name="other">
        ''' Other query item.
        ''' </param>
        Friend Overrides Function EqualsInternal(ByVal other As QueryItemBase) As Boolean

            If Not TypeOf other Is MeasureValueQueryItem Then Return False

            Dim otherMeasureQueryItem As MeasureValueQueryItem =
                DirectCast(other, MeasureValueQueryItem)

            ' Derived rounded and limit values are not compared, because they follow from the
            ' operator, value, tolerance and decimals compared here.
            If _operator <> otherMeasureQueryItem._operator Then Return False
            ' Doubles are compared exactly, so values differing only in the last bits are unequal.
            If _value <> otherMeasureQueryItem._value Then Return False
            If _tolerance <> otherMeasureQueryItem._tolerance Then Return False

            If Decimals <> otherMeasureQueryItem.Decimals Then Return False

            ' Checking presence first means a unit on only one side returns False before the units
            ' themselves are compared.
            If Not HasUnit = otherMeasureQueryItem.HasUnit Then Return False

            ' Relies on the unit type's own = operator.
            If HasUnit Then Return _unit = otherMeasureQueryItem._unit

            Return True

        End Function

        ''' <summary>
        ''' Clones query item.
        ''' </summary>
        Public Overrides Function Clone() As QueryItemBase

            ' Passes the nullable decimals rather than Decimals, so a clone without rounding stays
            ' without rounding instead of getting -1. The constructor recomputes the limit values.
            Return New MeasureValueQueryItem(ColumnIdentities, _operator, _value, _decimals, _tolerance, _unit)

        End Function

#End Region

    End Class

End Namespace
