Namespace Query
    ''' <summary>
    ''' Defines a Query Item which queries against a measured value.
    ''' </summary>
    Public Class MeasureValueQueryItem
        Inherits ValueQueryItem

        ''' <summary>
        ''' Gets the Numeric operator of the value query item.
        ''' </summary>
        Public ReadOnly Property [Operator] As NumericOperator
            Get
                Return Me._operator
            End Get
        End Property
        Private _operator As NumericOperator
        ''' <summary>
        ''' Gets the compare value of the value query item.
        ''' </summary>
        Public ReadOnly Property Value As Double
            Get
                Return Me._value
            End Get
        End Property
        Private _value As Double
        ''' <summary>
        ''' Gets the rounded compare value of the value query item.
        ''' </summary>
        Public ReadOnly Property RoundedValue As Double
            Get
                Return Me._roundedValue
            End Get
        End Property
        Private _roundedValue As Double
        ''' <summary>
        ''' Gets the ceiling compare value of the value query item.
        ''' </summary>
        Public ReadOnly Property CeilingValue As Double
            Get
                Return Me._ceilingValue
            End Get
        End Property
        Private _ceilingValue As Double
        ''' <summary>
        ''' Gets the rounded ceiling compare value of the value query item.
        ''' </summary>
        Public ReadOnly Property RoundedCeilingValue As Double
            Get
                Return Me._roundedCeilingValue
            End Get
        End Property
        Private _roundedCeilingValue As Double
        ''' <summary>
        ''' Gets the floor compare value of the value query item.
        ''' </summary>
        Public ReadOnly Property FloorValue As Double
            Get
                Return Me._floorValue
            End Get
        End Property
        Private _floorValue As Double
        ''' <summary>
        ''' Gets the rounded floor compare value of the value query item.
        ''' </summary>
        Public ReadOnly Property RoundedFloorValue As Double
            Get
                Return Me._roundedFloorValue
            End Get
        End Property
        Private _roundedFloorValue As Double
        ''' <summary>
        ''' Gets a boolean whether the query contains a rounding condition.
        ''' </summary>
        Public ReadOnly Property HasRounding As Boolean
            Get
                ' Depends only on whether decimals was supplied, so decimals 0 counts as rounding
                ' to whole numbers.
                Return Me._decimals.HasValue
            End Get
        End Property
        ''' <summary>
        ''' Gets the decimals for the measure values rounding condition.
        ''' If the query item has no rounding condition, <value>-1</value> is returned.
        ''' </summary>
        Public ReadOnly Property Decimals As Integer
            Get
                If Me._decimals.HasValue Then
                    Return Me._decimals.Value
                Else
                    ' -1 marks the absence of rounding because 0 is a valid decimal count.
                    Return -1
                End If
            End Get
        End Property
        Private _decimals As Nullable(Of Integer)

        ''' <summary>
        ''' Gets a boolean whether the query contains a tolerance band condition.
        ''' </summary>
        Public ReadOnly Property HasTolerance As Boolean
            Get
                ' Strictly greater than zero, so both zero and the negative value the constructors
                ' document for "no tolerance" report False.
                Return Me._tolerance > 0
            End Get
        End Property
        ''' <summary>
        ''' Gets the tolerance for the measure values tolerance condition.
        ''' </summary>
        Public ReadOnly Property Tolerance As Double
            Get
                Return Me._tolerance
            End Get
        End Property
        Private _tolerance As Double
        ''' <summary>
        ''' Gets the unit of the value query item.
        ''' </summary>
        Public ReadOnly Property Unit As Units.UnitDefinitionBase
            Get
                Return Me._unit
            End Get
        End Property
        Private _unit As Units.UnitDefinitionBase

        ''' <summary>
        ''' Creates a new instance of the <see cref="MeasureValueQueryItem"/> for objects without any identity information.
        ''' </summary>
        ''' <param name="operator">The numeric operator of the query item</param>
        ''' <param name="value">The compare value of the query expression</param>
        ''' <param name="decimals">Specifies the amount of decimals to round the values to. Additional decimal digits are rounded off. If no rounding is required, specify Nothing.</param>
        ''' <param name="tolerance">The absolute value by which the query value can be exceeded. If no tolerance is required, specify a negative value.</param>
        ''' <param name="unit">The unit for the value query item</param>
        Public Sub New(ByVal [operator] As NumericOperator, ByVal value As Double, ByVal decimals As Integer?, ByVal tolerance As Double, ByVal unit As Units.UnitDefinitionBase)
            MyBase.New()

            Me._operator = [operator]
            Me._value = value
            Me._decimals = decimals
            Me._tolerance = tolerance
            Me._unit = unit
            ' Must run last, because it reads the value, tolerance and decimals fields. The fields
            ' are set only in the constructors, so the derived values never go stale.
            Me.UpdateInternals()
        End Sub
        ''' <summary>
        ''' Creates a new instance of the <see cref="MeasureValueQueryItem"/> for objects which belong to a specific type or table.
        ''' </summary>
        ''' <param name="columnIdentity">The identity of the item which is queried for</param>
        ''' <param name="operator">The numeric operator of the query item</param>
        ''' <param name="value">The compare value of the query expression</param>
        ''' <param name="decimals">Specifies the amount of decimals to round the values to. Additional decimal digits are rounded off. If no rounding is required, specify Nothing.</param>
        ''' <param name="tolerance">The absolute value by which the query value can be exceeded. If no tolerance is required, specify a negative value.</param>
        ''' <param name="unit">The unit for the value query item</param>
        Public Sub New(ByVal columnIdentity As Identification.IdentityBase, ByVal [operator] As NumericOperator, ByVal value As Double, ByVal decimals As Integer?, ByVal tolerance As Double, ByVal unit As Units.UnitDefinitionBase)
            MyBase.New(columnIdentity)

            Me._operator = [operator]
            Me._value = value
            Me._decimals = decimals
            Me._tolerance = tolerance
            Me._unit = unit
            ' As in the other constructors, the bounds are derived only after every field is
            ' assigned.
            Me.UpdateInternals()
        End Sub
        ''' <summary>
        ''' Creates a new instance of the <see cref="MeasureValueQueryItem"/> for objects which belong to a specific type or table.
        ''' </summary>
        ''' <param name="columnIdentities">The identities of the item which is queried for</param>
        ''' <param name="operator">The numeric operator of the query item</param>
        ''' <param name="value">The compare value of the query expression</param>
        ''' <param name="decimals">Specifies the amount of decimals to round the values to. Additional decimal digits are rounded off. If no rounding is required, specify Nothing.</param>
        ''' <param name="tolerance">The absolute value by which the query value can be exceeded. If no tolerance is required, specify a negative value.</param>
        ''' <param name="unit">The unit for the value query item</param>
        Public Sub New(ByVal columnIdentities As IEnumerable(Of Identification.IdentityBase), ByVal [operator] As NumericOperator, ByVal value As Double, ByVal decimals As Integer?, ByVal tolerance As Double, ByVal unit As Units.UnitDefinitionBase)
            MyBase.New(columnIdentities)

            Me._operator = [operator]
            Me._value = value
            Me._decimals = decimals
            Me._tolerance = tolerance
            Me._unit = unit
            ' As in the other constructors, the bounds are derived only after every field is
            ' assigned.
            Me.UpdateInternals()
        End Sub

        ''' <summary>
        ''' Updates internal variables.
        ''' </summary>
        Private Sub UpdateInternals()
            ' The tolerance band is the value plus and minus the tolerance, computed before any
            ' rounding. For value 2.5 and tolerance 0.1 the ceiling is 2.6 and the floor 2.4; with
            ' tolerance 0 both bounds equal the value.
            Me._ceilingValue = Me._value + Me._tolerance
            Me._floorValue = Me._value - Me._tolerance
            ' Rounding applies to each bound after the tolerance is added, not to the tolerance
            ' itself. For value 1.0, tolerance 0.25 and decimals 1, the ceiling 1.25 rounds to 1.2
            ' and the floor 0.75 rounds to 0.8.
            If Me._decimals.HasValue Then
                ' ToEven sends exact midpoints to the even digit, so at zero decimals 2.5 rounds
                ' to 2 and 3.5 to 4. Math.Round throws ArgumentOutOfRangeException for decimals
                ' below 0 or above 15, so such a value makes the constructor fail.
                Me._roundedValue = Math.Round(Me._value, Me._decimals.Value, MidpointRounding.ToEven)
                Me._roundedCeilingValue = Math.Round(Me._ceilingValue, Me._decimals.Value, MidpointRounding.ToEven)
                Me._roundedFloorValue = Math.Round(Me._floorValue, Me._decimals.Value, MidpointRounding.ToEven)
            Else
                ' Without rounding the rounded fields mirror the unrounded ones, so callers can
                ' read the Rounded properties whether or not HasRounding is set.
                Me._roundedValue = Me._value
                Me._roundedCeilingValue = Me._ceilingValue
                Me._roundedFloorValue = Me._floorValue
            End If
        End Sub

        ''' <summary>
        ''' Gets the type of value, the value query item is evaluating.
        ''' </summary>
        Public Overrides ReadOnly Property ValueType As DataModel.Columns.ColumnType
            Get
                Return DataModel.Columns.ColumnType.MeasureValue
            End Get
        End Property
    End Class
End Namespace
