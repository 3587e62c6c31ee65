' Written for the launcher from its callers (no part holds it): the palettes put first on the
' ribbon. Palette3D and Palette3DBuckets are the module GUIDs of part 019's 3D palettes
' (palette3DSingleCadFaster, Palette3DBucketsCadfaster); no part holds an object-trimmer palette,
' so Palette3DObjectTrimmer is the empty GUID and matches none.
Namespace Belritro.Simplebim.Editor.Desktop.Common

    Public NotInheritable Class Constants

        Public Const Palette3D As String = "97B90A12-3A91-419d-9553-482B11193FF2"
        Public Const Palette3DBuckets As String = "2743E0A8-8B8D-47ed-AB6F-E02786C4C316"
        Public Const Palette3DObjectTrimmer As String = "00000000-0000-0000-0000-000000000000"

    End Class

End Namespace
