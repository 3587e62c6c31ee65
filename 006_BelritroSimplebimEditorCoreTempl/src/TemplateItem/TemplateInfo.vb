Namespace TemplateItem
    ''' <summary>
    ''' Information about the template.
    ''' </summary>
    Public Class TemplateInfo
        Inherits SettingsItemBase

        ''' <summary>
        ''' Key for the template information.
        ''' </summary>
        Public Property Key As TemplateSection.TemplateInfo.Keys

        ''' <summary>
        ''' Value of the template information.
        ''' </summary>
        Public Property Value As String

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Only the key is checked, and an empty or null Value is allowed. A number cast
                ' into Keys that is not a defined member makes the item invalid.
                Return [Enum].IsDefined(GetType(TemplateSection.TemplateInfo.Keys), Key)
            End Get
        End Property

        Public Sub New(key As TemplateSection.TemplateInfo.Keys, value As String)
            Me.Key = key
            Me.Value = value
        End Sub
    End Class

End Namespace
