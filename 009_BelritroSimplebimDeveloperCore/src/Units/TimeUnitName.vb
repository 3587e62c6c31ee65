Namespace Units

''' <summary>
''' The supported time unit names.
''' </summary>
''' <remarks></remarks>
Public Enum TimeUnitName
    ''' <summary>
    ''' Unknown time unit name.
    ''' </summary>
    Unknown = 0
    ''' <summary>
    ''' The standard SI unit of time.
    ''' </summary>
    Second = 1
    ''' <summary>
    ''' 1/60th of an hour.
    ''' </summary>
    Minute = 2
    ''' <summary>
    ''' 1/24th of a day.
    ''' </summary>
    Hour = 3
    ''' <summary>
    ''' 1/365th part of a year.
    ''' </summary>
    Day = 4
    ''' <summary>
    ''' 1/52th part of a year.
    ''' </summary>
    Week = 5
    ''' <summary>
    ''' 1/12th of a year.
    ''' </summary>
    Month = 6
    ''' <summary>
    ''' 12 months.
    ''' </summary>
    Year = 7
End Enum
End Namespace
