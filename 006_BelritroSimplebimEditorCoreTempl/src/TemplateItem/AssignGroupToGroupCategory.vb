Namespace TemplateItem
''' <summary>
''' Templating items that assigns a specified qroup to a list of groups defined in the footprint
''' </summary>
Public Class AssignGroupToGroupCategory
    Inherits GroupItemBase


    Sub New(groupNames As List(Of String), groupCategoryKeyOrName As String)
        ' Stores the caller's list itself, not a copy, so later edits to that list show through
        ' here.
        _groupNames = groupNames
        Me.GroupCategoryKeyOrName = groupCategoryKeyOrName
    End Sub

    ''' <summary>
    ''' Gets a list of group to be used for racking
    ''' </summary>
    Public ReadOnly Property GroupNames As List(Of String)


    ''' <summary>
    ''' Gets or sets the keys or name of the group-category that racked groups will be assigned to
    ''' </summary>
    Public Property GroupCategoryKeyOrName As String

    Public Overrides ReadOnly Property IsValid As Boolean
        Get
            ' A null list counts the same as an empty one. Individual names are not checked, only
            ' that at least one exists.
            If _groupNames Is Nothing OrElse _groupNames.Count = 0 Then Return False
            If String.IsNullOrWhiteSpace(GroupCategoryKeyOrName) Then Return False

            Return True
        End Get
    End Property
End Class

End Namespace
