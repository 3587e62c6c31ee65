' Written for the build: the symbol and debugger-text constants that LengthUnit and FrequencyUnit
' read, in the namespace their Imports name. The symbols are those of UnitSymbols.
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Global.Belritro.Simplebim.Developer.DebugInfo

    Friend Module UnitDebugNames

        Public Const UnknownLengthUnitSymbol As String = UnitSymbols.Unknown

        Public Const FOOT_SYMBOL As String = UnitSymbols.Foot
        Public Const INCH_SYMBOL As String = UnitSymbols.Inch
        Public Const YARD_SYMBOL As String = UnitSymbols.Yard
        Public Const METRE_SYMBOL As String = UnitSymbols.Metre
        Public Const MILLIMETRE_SYMBOL As String = UnitSymbols.MilliMetre
        Public Const CENTIMETRE_SYMBOL As String = UnitSymbols.CentiMetre

        Public Const HERTZ_SYMBOL As String = UnitSymbols.Hertz
        Public Const KILOHERTZ_SYMBOL As String = UnitSymbols.KiloHertz
        Public Const MEGAHERTZ_SYMBOL As String = UnitSymbols.MegaHertz
        Public Const GIGAHERTZ_SYMBOL As String = UnitSymbols.GigaHertz

        Public Const DEBUGNAME_BRACKET_OPEN As String = " ("
        Public Const DEBUGNAME_BRACKET_CLOSE As String = ") "

    End Module

End Namespace
