Namespace TemplateItem

    '-- Base class for data item if non atomic and ref. resolution.
    Public MustInherit Class ModelItemBase

        Inherits TemplateItemBase

        ''' <summary>
        ''' Protected constructor, so only derived model item classes create instances.
        ''' </summary>
        Protected Sub New()

        End Sub

    End Class

End Namespace
