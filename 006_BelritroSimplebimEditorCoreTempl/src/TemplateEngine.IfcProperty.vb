Imports RowFilterRules

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Enumerates five property value kinds; the brackets escape the VB keywords Boolean, Integer
    ''' and String.
    ''' </summary>
    Public Enum IfcProperty
        SIUnit
        [Boolean]
        Numeric
        [Integer]
        [String]
    End Enum

End Class
