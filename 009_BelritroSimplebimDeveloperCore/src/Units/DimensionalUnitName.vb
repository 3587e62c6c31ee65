Namespace Units
''' <summary>
''' The supported linear dimensional names
''' </summary>
''' <remarks></remarks>
Public Enum DimensionalUnitName
    ''' <summary>
    ''' Unknown dimensional unit name
    ''' </summary>
    ''' <remarks></remarks>
    Unknown = 0

    ''' <summary>
    ''' The metre (100 Centimetres/1000 Millimetres)
    ''' </summary>
    ''' <remarks></remarks>
    Metre

    ''' <summary>
    ''' 100th part of Metres
    ''' </summary>
    ''' <remarks></remarks>
    Centimetre

    ''' <summary>
    ''' 1000th part of Metres
    ''' </summary>
    ''' <remarks></remarks>
    Millimetre

    ''' <summary>
    ''' 2.54 centimetres
    ''' </summary>
    ''' <remarks></remarks>
    Inch

    ''' <summary>
    ''' 12 Inches
    ''' </summary>
    ''' <remarks></remarks>
    Foot

    ''' <summary>
    ''' 3 Feet
    ''' </summary>
    ''' <remarks></remarks>
    Yard

    ' The unit part 013 names.
    Decimeter
    ' The volume names part 025's reference-geometry unit reader names.
    CubicFeet
    CubicMeter
    CubicInches
End Enum
End Namespace
