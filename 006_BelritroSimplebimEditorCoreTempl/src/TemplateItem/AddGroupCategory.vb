Namespace TemplateItem
''' <summary>
''' Template item that adds a new object category to a group.
''' Group is owner of object category.
''' Object may be assigned to multiple groups, accordingly an object category name may occur multiple times.
''' </summary>
Public Class AddGroupCategory
    Inherits ModelSchemaItemBase

    ''' <summary>
    ''' Required by IsValid. Only the key must be non-blank, because the same category name may
    ''' appear under several groups.
    ''' </summary>
    Public ReadOnly Property Key As String
    Public ReadOnly Property Name As String
    ''' <summary>
    ''' Optional: IsValid does not check it.
    ''' </summary>
    Public ReadOnly Property ParentNameOrKey As String

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' A key or name that is only whitespace makes the item invalid.
            Return Not String.IsNullOrWhiteSpace(Key) AndAlso Not String.IsNullOrWhiteSpace(Name)
        End Get
    End Property


    Public Sub New(key As String, name As String, parentNameOrKey As String)
        _Key = key
        _Name = name
        _ParentNameOrKey = parentNameOrKey
    End Sub
End Class
End Namespace
