Namespace TemplateItem
''' <summary>
''' Abstract base class for query items that evaluate property values against extracted properties
''' </summary>
Public MustInherit Class PropertyValueQueryItemBase
    Inherits ObjectQueryItemBase

    Sub New(identityKeysOrNames As IEnumerable(Of String))
        MyBase.New()
        ' Copies the keys, so later changes to the caller's sequence do not affect this item. A
        ' null sequence throws.
        _identityKeysOrNames = New List(Of String)(identityKeysOrNames)
    End Sub

    ''' <summary>
    ''' Gets the filtered attribute keys or names - raw values
    ''' </summary>
    Public Property IdentityKeysOrNames As List(Of String)


End Class
End Namespace
