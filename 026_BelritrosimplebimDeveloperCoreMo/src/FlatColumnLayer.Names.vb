' Missing from the first commit: the two DC classification keys FlatColumnLayer.Process loads, each
' its own name. Nested, so that inside the layer they are found before the IFC2x3 Classifications
' the project imports.
Partial Public NotInheritable Class FlatColumnLayer

    Private NotInheritable Class Classifications
        Public Const FlatColumn As String = "FlatColumn"
        Public Const MvdIdentity As String = "MvdIdentity"
    End Class

End Class
