' Written for part 010: the obfuscator's run-time start-up call that TriangleSources.MeshTriangleSource makes from its
' constructor, defined nowhere. Nothing in the part says what it does, so it does nothing.
Namespace Global.ExecutionHost
    Friend NotInheritable Class Bootstrapper

        Friend Shared Sub gTjYAaFzQhZVn()
        End Sub

    End Class
End Namespace
