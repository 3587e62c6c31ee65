' Lists three metadata settings as an enum nested in TemplateEngine, with implicit values 0 to 2.
Imports RowFilterRules

Partial Public Class TemplateEngine
    Public Enum MetadataSetting
        Value2Metadata
        Length2Metadata
        Key2Metadata
    End Enum
End Class
