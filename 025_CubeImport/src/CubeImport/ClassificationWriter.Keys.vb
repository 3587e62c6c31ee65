Namespace CubeImport
Partial Friend Class ClassificationWriter

    ''' <summary>
    ''' A property or reference element by the property set or column it was read under and its
    ''' instance handle. Two keys with the same set and handle are equal.
    ''' </summary>
    Friend Structure ElementKey
        Friend ReadOnly Owner As String
        Friend ReadOnly Instance As Long

        Friend Sub New(ByVal owner As String, ByVal instance As Long)
            Me.Owner = owner
            Me.Instance = instance
        End Sub
    End Structure

    ''' <summary>
    ''' An attribute written to a row: its identity key, the set (group) it was read under,
    ''' value text, category, detail (type path or unit text), type name and origin. Two entries
    ''' with the same texts are equal, so a list holds each once.
    ''' </summary>
    Friend Structure AttributeIdentity
        Friend IdentityKey1 As String
        Friend IdentityKey2 As String
        Friend Detail As String
        Friend Value As String
        Friend Category As String
        Friend TypeName As String
        Friend Origin As String
    End Structure

End Class
End Namespace
