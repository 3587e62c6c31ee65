' Written for part 010: the language text Actor3DTransformation.ToString formats with (Core.Language.LNG_TXT033).
' No language table is in the repository: plain wording made from its name, with the seven placeholders the
' caller fills (ID, X, Y, Z, Xn, Yn, Zn).
Namespace Global.Belritro.Simplebim.Developer.Core
    Friend NotInheritable Class Language
        Friend Const LNG_TXT033 As String = "LNG_TXT033 {0}: {1}, {2}, {3} ({4}, {5}, {6})"
    End Class
End Namespace
