' Missing from the first commit: the hidden quarter and half-year labels TimelineViewCreationFilter
' writes into the column headers. The texts stay hidden (see Localization.KeyLookup).
Namespace Belritro.Simplebim.Editor.Addon.CMovie

    Friend NotInheritable Class Language

        Friend Shared Function GetString(id As Integer) As String
            Return Localization.KeyLookup.GetString(id)
        End Function

    End Class

End Namespace
