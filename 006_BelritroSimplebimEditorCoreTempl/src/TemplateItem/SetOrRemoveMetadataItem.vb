Namespace TemplateItem
    Public Class SetOrRemoveMetadataItem
        Inherits CubeItemBase

        ''' <summary>
        ''' These three stay settable after construction, and IsValid reads their current values
        ''' each time it is evaluated.
        ''' </summary>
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

        ''' <summary>
        ''' This item is built once, in the constructor, and the property cannot be replaced
        ''' afterwards.
        ''' </summary>
        Public ReadOnly Property MetadataItem As MetadataItem

        Public Sub New(action As TemplateItemAction, target As MetadataTarget, targetKeyOrName As String, key As String, value As String)
            Me.Action = action
            Me.Target = target
            Me.TargetKeyOrName = targetKeyOrName
            ' The key goes to the constructor and is also assigned through With, so Key equals key
            ' afterwards whatever the constructor did with it.
            _MetadataItem = New MetadataItem(key) With {.Key = key, .Value = value}
        End Sub
    End Class
End Namespace
