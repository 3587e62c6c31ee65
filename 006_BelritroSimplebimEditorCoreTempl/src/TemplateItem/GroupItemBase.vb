' Declares an abstract TemplateItemBase subclass with no members of its own.
Namespace TemplateItem
    Public MustInherit Class GroupItemBase
        Inherits TemplateItemBase

    End Class
End Namespace
