' Keeps two separate string lists per instance and hands them out by reference, alongside two
' shared helpers that return fixed Boolean constants.
Namespace App.StringLists
Friend MustInherit Class StringListHolder
    Private itemsList As New List(Of String)
    Private namesList As New List(Of String)


    ''' <summary>
    ''' Returns the field's own list rather than a copy, so callers that add or remove items change
    ''' this holder's contents directly.
    ''' </summary>
    Friend Function GetItems() As List(Of String)
        Return itemsList
    End Function

    Friend Function GetNames() As List(Of String)
        Return namesList
    End Function

    Friend Shared Function AlwaysTrue() As Boolean
        Return True
    End Function

    Friend Shared Function AlwaysFalse() As Boolean
        Return False
    End Function
End Class
End Namespace
