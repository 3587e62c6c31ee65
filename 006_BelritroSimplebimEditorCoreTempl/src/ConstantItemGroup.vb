' Defines two item-group constants, fixed at 0 and 1, nested inside the TemplateEngine partial
' class.
Imports Simplebim.Core.Template

Partial Public Class TemplateEngine

    Public Enum ConstantItemGroup
        PredefinedWorkbook = 0
        PredefinedWorkSheet = 1
    End Enum

End Class
