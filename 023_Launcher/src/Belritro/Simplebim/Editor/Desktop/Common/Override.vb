' Written for the launcher from its callers (no part holds it): the branding values the launcher
' reads from its version record and hands to the desktop.
Namespace Belritro.Simplebim.Editor.Desktop.Common

    Public NotInheritable Class Override

        Public Shared Property SupportUrl As String

        Public Shared Property TutorialVideosUrl As String

        Public Shared Property SupportEmail As String

        Public Shared Property ApplicationImage As Image

        Public Shared Property MagicButtonImage As Image

        Public Shared Property IntroductionImage As Image

    End Class

End Namespace
