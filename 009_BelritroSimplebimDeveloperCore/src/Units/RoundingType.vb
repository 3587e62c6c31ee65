Namespace Units
''' <summary>
''' Represents the different ways to round a unit value
''' </summary>
''' <remarks></remarks>
Public Enum RoundingType
    ''' <summary>
    ''' When rounding the value, round to the nearest decimal units
    ''' </summary>
    ''' <remarks></remarks>
    [Decimal] = 1

    ''' <summary>
    ''' When rounding the value, round to the nearest fractional value. 
    ''' For example, instead of rounding a Metre value of 1.4345 to 1.4 or 1.4345, ie to the nearest decimal, round it to 1.25 or 1.5, ie. the nearest 1/4th of 1.
    ''' </summary>
    ''' <remarks></remarks>
    Fraction = 2
End Enum
End Namespace
