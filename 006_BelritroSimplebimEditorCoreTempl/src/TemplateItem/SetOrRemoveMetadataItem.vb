Namespace TemplateItem
    Public Class SetOrRemoveMetadataItem
        Inherits CubeItemBase

        Public Property Action As TemplateItemAction
        Public Property Target As MetadataTarget
        Public Property TargetKeyOrName As String

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Or evaluates both sides, so MetadataItem.IsValid is read even when the key is
                ' empty.
                If String.IsNullOrEmpty(TargetKeyOrName) Or Not Me.MetadataItem.IsValid Then Return False
                Return True
            End Get
        End Property

        Public ReadOnly Property MetadataItem As MetadataItem
    End Class
End Namespace
