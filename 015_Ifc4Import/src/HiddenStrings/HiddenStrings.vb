' Stand-ins for the hidden-string helpers that part 015 calls and that no file declares:
' FeatureFlags.StringLookup (CubeImporter, DataCubeAccessors, GeometryLoader, also reached as
' StringLookup through Imports FeatureFlags) and ResourceStrings.StringTable (IFCCubifier.vb,
' CellHelpers, the GeometryPipeline classes, also reached as StringTable through
' Imports ResourceStrings, and GetStringResource). The hidden texts are not decoded: each number gives a stable stand-in
' text made from it, and each flag helper answers False.
Namespace FeatureFlags

    Friend NotInheritable Class StringLookup

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

        Friend Shared Function GetFlag(ByVal id As Integer) As Boolean
            Return False
        End Function

        Friend Shared Function IsEnabled(ByVal id As Integer) As Boolean
            Return False
        End Function

        Friend Shared Function IsFlagSet(ByVal id As Integer) As Boolean
            Return False
        End Function

    End Class

End Namespace

Namespace ResourceStrings

    Friend NotInheritable Class StringTable

        Private Sub New()
        End Sub

        Friend Shared Function GetString(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class

    ''' <summary>Called unqualified (GetStringResource) by the GeometryPipeline classes, typed as Object.</summary>
    Friend Module StringResources

        Friend Function GetStringResource(ByVal id As Integer) As Object
            Return StringTable.GetString(id)
        End Function

    End Module

End Namespace
