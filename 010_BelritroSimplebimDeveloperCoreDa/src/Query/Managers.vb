Namespace Query.Managers

    ''' <summary>
    ''' Written for the build from its one caller, ExpressionEngine: the helper that looks up
    ''' hidden message texts by number. The hidden texts are not decoded; each number gives a
    ''' stable stand-in text in the project's GUID shape.
    ''' </summary>
    Friend NotInheritable Class ResourceManager

        Friend Shared Function GetResourceKeyString(id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

End Namespace
