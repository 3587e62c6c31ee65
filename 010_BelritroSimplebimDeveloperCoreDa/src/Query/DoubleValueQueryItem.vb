Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Query
''' <summary>
''' Matches numbers against Value with an operator, optional rounding and a tolerance. All fields
''' are set only during construction, so the floor, ceiling and rounded forms are derived once
''' there.
''' </summary>
Public Class DoubleValueQueryItem
    Inherits ValueQueryItem

#Region " Pre Computed Fields "

    ''' <summary>
    ''' A value that is rounded to the number of decimals.
    ''' </summary>
    Private _roundedValue As Double

    ''' <summary>
    ''' A value that is computed by subtracting the tolerance of value,
    ''' and rounded to the number of decimals.
    ''' </summary>
    Private _roundedFloorValue As Double

    ''' <summary>
    ''' A value that is computed by subtracting the tolerance of value.
    ''' </summary>
    Private _floorValue As Double

    ''' <summary>
    ''' A value that is computed by adding the tolerance of value,
    ''' and rounded to the number of decimals.
    ''' </summary>
    Private _roundedCeilingValue As Double

    ''' <summary>
    ''' A value that is computed by adding the tolerance of value.
    ''' </summary>
    Private _ceilingValue As Double

#End Region

#Region " Fields "

    ''' <summary>
    ''' The <see cref="NumericOperator"/> to be used for comparison of values.
    ''' </summary>
    Private _operator As NumericOperator

    ''' <summary>
    ''' The value to be compared.
    ''' </summary>
    Private _value As Double

    ''' <summary>
    ''' The number of decimals the compared values shall be rounded to.
    ''' </summary>
    Private _decimals As Integer?

    ''' <summary>
    ''' The tolerance of <see cref="_value"></see>.
    ''' </summary>
    Private _tolerance As Double

#End Region

#Region " Constructor "

#Region " New(NumericOperator, Double, Integer?, Double) "
    ''' <summary>
    ''' Creates a new instance of <see cref="DoubleValueQueryItem"/> 
    ''' with the specified <paramref name="operator"/>, <paramref name="value"/>, <paramref name="decimals"/> and <paramref name="tolerance"/>.
    ''' </summary>
    ''' <param name="operator">The <see cref="NumericOperator"/> used to compare the values.</param>
    ''' <param name="value">The value to be compared.</param>
    ''' <param name="decimals">The number of decimals that are used to round the values to be compared.</param>
    ''' <param name="tolerance">The tolerance of value to be accepted.</param>
    Public Sub New(ByVal [operator] As NumericOperator,
                   ByVal value As Double,
                   ByVal decimals As Integer?,
                   ByVal tolerance As Double)

        Me._operator = [operator]
        Me._value = value
        Me._decimals = decimals
        ' All four inputs must be set before ComputePreComputedFields runs, because it reads every
        ' one of them.
        Me._tolerance = tolerance

        '* Compute the pre-computed fields.
        Me.ComputePreComputedFields()

    End Sub
#End Region

#Region " New(IdentityBase, NumericOperator, Double, Integer?, Double) "
    ''' <summary>
    ''' Creates a new instance of a <see cref="DoubleValueQueryItem" /> with the specified column
    ''' identity and <paramref name="operator"/>, <paramref name="value"/>, <paramref name="decimals"/> and <paramref name="tolerance"/>.
    ''' </summary>
    ''' <param name="columnIdentity">The column pre-identified to be used while compared.</param>
    ''' <param name="operator">The <see cref="NumericOperator"/> used to compare the values.</param>
    ''' <param name="value">The value to be compared.</param>
    ''' <param name="decimals">The number of decimals that are used to round the values to be compared.</param>
    ''' <param name="tolerance">The tolerance of <paramref name="value"/> to be accepted.</param>
    Public Sub New(ByVal columnIdentity As Identification.IdentityBase,
                   ByVal [operator] As NumericOperator,
                   ByVal value As Double,
                   ByVal decimals As Integer?,
                   ByVal tolerance As Double)

        ' The base takes the column identity; the rest is set as in the constructor without one.
        MyBase.New(columnIdentity)

        Me._operator = [operator]
        Me._value = value
        Me._decimals = decimals
        Me._tolerance = tolerance

        '* Compute the pre-computed fields.
        Me.ComputePreComputedFields()

    End Sub
#End Region

#Region " New(IEnumerable(Of IdentityBase), NumericOperator, Double, Integer?, Double) "
    ''' <summary>
    ''' Creates a new instance of a <see cref="DoubleValueQueryItem" /> with the specified column
    ''' identities and <paramref name="operator"/>, <paramref name="value"/>, <paramref name="decimals"/> and <paramref name="tolerance"/>.
    ''' </summary>
    ''' <param name="columnIdentities">The column pre-identified to be used while compared.</param>
    ''' <param name="operator">The <see cref="NumericOperator">operator</see> used to compare the values.</param>
    ''' <param name="value">The value to be compared.</param>
    Public Sub New(ByVal columnIdentities As IEnumerable(Of Identification.IdentityBase),
                   ByVal [operator] As NumericOperator,
                   ByVal value As Double,
                   ByVal decimals As Integer?,
                   ByVal tolerance As Double)

        MyBase.New(columnIdentities)

        Me._operator = [operator]
        Me._value = value
        Me._decimals = decimals
        Me._tolerance = tolerance

        '* Compute the pre-computed fields.
        Me.ComputePreComputedFields()

    End Sub
#End Region

#Region " ComputePreComputedFields "
    ''' <summary>
    ''' Computes the ceiling and floor values from the value and the tolerance,
    ''' and rounds them when a number of decimals is set.
    ''' </summary>
    Private Sub ComputePreComputedFields()

        ' The tolerance is applied before rounding. Example: value 10, tolerance 0.25 and decimals
        ' 1 give a ceiling of 10.25 and a floor of 9.75, which round to 10.2 and 9.8. A negative
        ' tolerance puts the floor above the ceiling.
        Me._ceilingValue = Me._value + Me._tolerance
        Me._floorValue = Me._value - Me._tolerance

        If Me._decimals IsNot Nothing Then

            ' ToEven sends exact midpoints to the even digit, which is why 10.25 becomes 10.2 and
            ' not 10.3. System.Math.Round throws ArgumentOutOfRangeException when decimals lies outside 0
            ' to 15.
            Me._roundedValue = System.Math.Round(Me._value, Me._decimals.Value, MidpointRounding.ToEven)
            Me._roundedCeilingValue = System.Math.Round(Me._ceilingValue, Me._decimals.Value, MidpointRounding.ToEven)
            Me._roundedFloorValue = System.Math.Round(Me._floorValue, Me._decimals.Value, MidpointRounding.ToEven)

        Else

            ' Without decimals the rounded fields equal the raw ones, so callers can always read
            ' the rounded forms.
            Me._roundedValue = Me._value
            Me._roundedCeilingValue = Me._ceilingValue
            Me._roundedFloorValue = Me._floorValue

        End If

    End Sub
#End Region

#End Region

#Region " Serialization "

    Friend Overrides Sub AppendToStreamAsSubSection(section As StreamSectionWriter)

        Dim writer As StreamSectionWriter

        ' Section tag 39 and the field order below form the stream layout. A reader must take
        ' identities, operator byte, value, decimals and tolerance in this order. CByte throws
        ' OverflowException for an operator value above 255.
        writer = New StreamSectionWriter(CByte(39), section)

        '* Write the column identities.
        Me.AppendColumnIdentitiesToStream(writer)

        '* Write the operator.
        writer.WriteByte(CByte(Me._operator))

        '* Write the value as double.
        writer.WriteDouble(Me._value)

        '* Write the number of decimals, or -1 when the values are not rounded.
        If Me._decimals IsNot Nothing Then

            writer.WriteInt32(Me._decimals.Value)

        Else

            ' -1 marks no rounding. It cannot clash with a real count, because System.Math.Round rejects
            ' negative decimals at construction.
            writer.WriteInt32(-1)

        End If

        '* Write the tolerance.
        writer.WriteDouble(Me._tolerance)

        writer.Close()

    End Sub

#End Region

#Region " Public Properites "

    ''' <summary>
    ''' Gets the numeric <see cref="NumericOperator"/> to be used for comparison of values.
    ''' </summary>
    Public ReadOnly Property [Operator] As NumericOperator
        Get

            Return Me._operator

        End Get
    End Property

    ''' <summary>
    ''' Gets the value to be compared.
    ''' </summary>
    Public ReadOnly Property Value As Double
        Get

            Return Me._value

        End Get
    End Property

    ''' <summary>
    ''' Gets the value rounded using <see cref="Decimals"/> as number of decimals.
    ''' </summary>
    Public ReadOnly Property RoundedValue As Double
        Get

            Return Me._roundedValue

        End Get
    End Property

    ''' <summary>
    ''' Gets the value with <see cref="Tolerance"/> added.
    ''' </summary>
    Public ReadOnly Property CeilingValue As Double
        Get

            Return Me._ceilingValue

        End Get
    End Property

    ''' <summary>
    ''' Gets the value with <see cref="Tolerance"/> added, rounded using <see cref="Decimals"/>.
    ''' </summary>
    Public ReadOnly Property RoundedCeilingValue As Double
        Get

            Return Me._roundedCeilingValue

        End Get
    End Property

    ''' <summary>
    ''' Gets the value with <see cref="Tolerance"/> subtracted.
    ''' </summary>
    Public ReadOnly Property FloorValue As Double
        Get

            Return Me._floorValue

        End Get
    End Property

    ''' <summary>
    ''' Gets the value with <see cref="Tolerance"/> subtracted, rounded using <see cref="Decimals"/>.
    ''' </summary>
    Public ReadOnly Property RoundedFloorValue As Double
        Get

            Return Me._roundedFloorValue

        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the values being compared shall be
    ''' rounded or not.
    ''' </summary>
    Public ReadOnly Property HasRounding As Boolean
        Get

            ' Rounding depends on decimals being set, not on its value; zero decimals still rounds
            ' to whole numbers.
            Return Me._decimals IsNot Nothing

        End Get
    End Property

    ''' <summary>
    ''' Gets the number of decimals the compared values
    ''' shall be rounded to, or -1 when the values are not rounded.
    ''' </summary>
    Public ReadOnly Property Decimals As Integer
        Get

            ' Uses the same -1 sentinel as the stream, so callers check HasRounding before
            ' treating this as a count.
            If Me._decimals IsNot Nothing Then

                Return Me._decimals.Value

            Else

                Return -1

            End If

        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether a tolerance greater than zero is set.
    ''' </summary>
    Public ReadOnly Property HasTolerance As Boolean
        Get

            ' Only a positive tolerance counts. Zero or a negative tolerance reports False, though
            ' the floor and ceiling are still derived from it.
            Return Me._tolerance > 0.0#

        End Get
    End Property

    ''' <summary>
    ''' The tolerance of <see cref="_value"></see>.
    ''' </summary>
    Public ReadOnly Property Tolerance As Double
        Get

            Return Me._tolerance

        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="DataModel.Columns.ColumnType"/> of the query item.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType As DataModel.Columns.ColumnType
        Get

            Return DataModel.Columns.ColumnType.Double

        End Get
    End Property


#End Region

#Region " IEquality Implementation "

    Friend Overrides Function EqualsInternal(other As QueryItemBase) As Boolean

        Dim otherQueryItem As DoubleValueQueryItem

        If TypeOf other Is DoubleValueQueryItem Then

            otherQueryItem = DirectCast(other, DoubleValueQueryItem)

            ' Compares tolerance, operator, value and Decimals; column identities are not compared
            ' here. Decimals maps null to -1, so two unrounded items match. Doubles compare with
            ' =, so a NaN value or tolerance never matches, not even a clone. The derived fields
            ' need no check because they follow from these.
            If Me._tolerance = otherQueryItem._tolerance Then

                If Me._operator = otherQueryItem._operator Then

                    If Me._value = otherQueryItem._value Then

                        Return Me.Decimals = otherQueryItem.Decimals

                    Else

                        Return False

                    End If

                Else

                    Return False

                End If

            Else

                Return False

            End If

        Else

            Return False

        End If

    End Function

#End Region

#Region " Clone "

    Public Overrides Function Clone() As QueryItemBase

        ' Passing the nullable decimals keeps an unrounded item unrounded. The constructor
        ' recomputes the derived fields rather than copying them.
        Return New DoubleValueQueryItem(Me.ColumnIdentities,
                                        Me._operator,
                                        Me._value,
                                        Me._decimals,
                                        Me._tolerance)

    End Function

#End Region

End Class
End Namespace
