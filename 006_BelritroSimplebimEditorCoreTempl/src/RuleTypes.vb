' Written for the build: types the rule classes name and no file holds. IdentityRule keeps a list
' of IdentityPart that nothing reads yet; RowFilterRuleBase (namespace Global.RowFilterRules)
' inherits TemplateRules.RuleItemBase and calls none of its members.
Friend Class IdentityPart
End Class

Namespace Global.TemplateRules
    Friend MustInherit Class RuleItemBase
    End Class
End Namespace
