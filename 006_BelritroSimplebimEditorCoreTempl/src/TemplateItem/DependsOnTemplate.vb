' Names the one template, by key or name, that this item depends on, and counts as valid only when
' that key or name is non-empty.
Namespace TemplateItem
Public Class DependsOnTemplate
    Inherits Template.TemplateItem.ModelDataItemBase

    Public Property keyOrName As String

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            Return Not String.IsNullOrEmpty(keyOrName)
        End Get
    End Property

    Public Sub New(keyOrName As String)
        Me.keyOrName = keyOrName
    End Sub
End Class
End Namespace
