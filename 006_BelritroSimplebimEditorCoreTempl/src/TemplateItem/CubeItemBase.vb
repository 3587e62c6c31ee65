' Empty abstract layer over TemplateItemBase that derived items inherit unchanged.
Namespace TemplateItem
Public MustInherit Class CubeItemBase
    Inherits TemplateItemBase

End Class
End Namespace
