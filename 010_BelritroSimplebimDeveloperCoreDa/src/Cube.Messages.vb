' Written for the build: the helpers Cube.Collections.vb calls and nothing defines. Msg.GetMessage(n) is a hidden-string
' helper: it gives a stable stand-in text made from the number, not the hidden text. CubeMetadataStandard
' holds the metadata key of the Address property, named after it.

Friend Module Msg

    Friend Function GetMessage(ByVal id As Integer) As String
        Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
    End Function

End Module

Friend NotInheritable Class CubeMetadataStandard

    Friend Const CreatedByAddress As String = "CreatedByAddress"

End Class
