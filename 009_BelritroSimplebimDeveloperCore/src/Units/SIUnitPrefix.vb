Namespace Units
''' <summary>
''' An enum member of a SI unit prefix
''' </summary>
Public Enum SIUnitPrefix
    ''' <summary>
    ''' Unknown unit prefix
    ''' </summary>
    Unknown = 0

    ''' <summary>
    ''' No prefix
    ''' </summary>
    None = 1

    ''' <summary>
    ''' Name: tera, Symbol: T, Factor: 10^12
    ''' </summary>
    Tera = 2

    ''' <summary>
    ''' Name: giga, Symbol: G, Factor: 10^9
    ''' </summary>
    Giga = 3

    ''' <summary>
    ''' Name: mega, Symbol: M, Factor: 10^6
    ''' </summary>
    Mega = 4

    ''' <summary>
    ''' Name: kilo, Symbol: k, Factor: 10^3
    ''' </summary>
    Kilo = 5

    ''' <summary>
    ''' Name: hecto, Symbol: h, Factor: 10^2
    ''' </summary>
    Hecto = 6

    ''' <summary>
    ''' Name: deka, Symbol: da, Factor: 10^1
    ''' </summary>
    Deka = 7

    ''' <summary>
    ''' Name: deci, Symbol: d, Factor: 10^-1 
    ''' </summary>
    Deci = 8

    ''' <summary>
    ''' Name: centi, Symbol: c, Factor: 10^-2
    ''' </summary>
    Centi = 9

    ''' <summary>
    ''' Name: milli, Symbol: m, Factor: 10^-3 
    ''' </summary>
    Milli = 10
End Enum
End Namespace
