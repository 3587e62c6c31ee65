Namespace DataModel
' Written for part 006 (TemplateEngine.RowViewSettings.vb looks a template's object class up through it): the IFC4
' entity-name replacement switch. Nothing in the program turns it on, so names are looked up as
' written.
Public NotInheritable Class EntityNameReplacer

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when tables carry replaced IFC4 entity names; nothing sets it.
    ''' </summary>
    Public Shared Property ReplacesIFC4ObjectNames As Boolean

    ''' <summary>
    ''' The original entity name for a replaced one; with no replacement known, the name itself.
    ''' </summary>
    Public Shared Function GetOriginalByIFC4ValueNameSearchFriendly(name As String) As String
        Return name
    End Function

End Class
End Namespace
