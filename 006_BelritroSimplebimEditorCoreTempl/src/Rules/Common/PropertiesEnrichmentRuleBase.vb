' Abstract layer over TemplateRuleBase that adds no members of its own.
Imports JalroNia.Core.DataCube.Elements


Namespace Rules.Common

    Friend MustInherit Class PropertiesEnrichmentRuleBase
        Inherits TemplateRuleBase

        Protected Sub New()
        End Sub

    End Class

End Namespace
