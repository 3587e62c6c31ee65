' Added for the importers that purge the cube's strings after an import (015 IFCCubifier.Module.vb, 025 Cubifier.vb).
' Cube.StringStore.vb (Stays out) holds the string-store version of this member.
Partial Public NotInheritable Class Cube

    ''' <summary>
    ''' Purges the cube's strings after an import. The built string table (Cube.StringsAndStreamKeys.vb) holds each text once, so it has no
    ''' duplicates, and its keys stay given out for the cube's life (string cells of memory-stream tables keep them), so
    ''' no entry of it may be dropped: nothing is removed.
    ''' </summary>
    Public Sub PurgeStrings()
        ThrowIfDisposed()
    End Sub

End Class
