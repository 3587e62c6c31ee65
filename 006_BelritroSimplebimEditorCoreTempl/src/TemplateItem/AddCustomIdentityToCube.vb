' Builds a cube identity whose metadata arrives as plain strings; the base constructor sets the
' shared fields, then the list is filled.
Namespace TemplateItem
    Public Class AddCustomIdentityToCube
        Inherits AddIdentityToCubeBase

        Public Sub New(identitySourceKey As String,
                       identityKey As String,
                       name As String, description As String, reference As String,
                       metadata As List(Of String))
            MyBase.New(identitySourceKey, identityKey, name, description, reference)

            ' Each string becomes one MetadataItem; an empty list leaves Metadata empty, and a
            ' Nothing list throws.
            For Each item In metadata
                Me.Metadata.Add(New MetadataItem(item))
            Next
        End Sub
    End Class
End Namespace
