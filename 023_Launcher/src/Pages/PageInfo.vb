Namespace Pages
''' <summary>
''' Holds page data. Title and description have public setters and the thumbnail has a Friend
''' setter, while tags and related pages have getters only.
''' </summary>
Friend Class PageInfo
    Private _title As String
    Private _thumbnail As Image
    Private _description As String
    Private _tags As List(Of String)
    Private _relatedPages As List(Of String)

    Public Function GetTitle() As String
        Return _title
    End Function

    Public Sub SetTitle(ByVal value As String)
        _title = value
    End Sub

    Friend Function GetThumbnail() As Image
        Return _thumbnail
    End Function

    ''' <summary>
    ''' Stores the reference that is passed in, so the same Image object is shared with the caller.
    ''' </summary>
    Friend Sub SetThumbnail(ByVal value As Image)
        _thumbnail = value
    End Sub

    ''' <summary>
    ''' Returns the stored list itself, not a copy, so a caller's changes to it change this object's
    ''' list.
    ''' </summary>
    Friend Function GetTags() As List(Of String)
        Return _tags
    End Function

    ''' <summary>
    ''' Returns the list by reference, as GetTags does.
    ''' </summary>
    Friend Function GetRelatedPages() As List(Of String)
        Return _relatedPages
    End Function

    Public Function GetDescription() As String
        Return _description
    End Function

    Public Sub SetDescription(ByVal value As String)
        _description = value
    End Sub

End Class
End Namespace
