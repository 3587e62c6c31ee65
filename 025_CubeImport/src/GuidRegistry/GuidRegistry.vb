' The GUID registry GeometryCubeBuilder.MakeUniqueGuid checks a new IFC GUID against; no such
' library is to be had, so it is written from its caller: the GUIDs registered so far.
Namespace GuidRegistry

    Friend Class GuidRegistry

        Private ReadOnly _guids As New HashSet(Of String)

        Public Sub Add(ByVal guid As String)
            _guids.Add(guid)
        End Sub

        Public Function Contains(ByVal guid As String) As Boolean
            Return _guids.Contains(guid)
        End Function

    End Class

End Namespace
