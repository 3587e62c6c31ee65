Namespace TemplateItem
    ''' <summary>
    ''' Base class for template settings.
    ''' </summary>
    Public MustInherit Class SettingsItemBase
        Inherits TemplateItemBase

    End Class

End Namespace
