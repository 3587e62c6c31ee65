' Written for the launcher from its callers (no part holds the desktop-side Broker): the shared
' hand-over point of the main frame and the licence edition flags.
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Frame

Namespace Belritro.Simplebim.Editor.Desktop.Common

    Public NotInheritable Class Broker

        Public Shared Property Frame As DockFrame

        Public Shared Property IsUltra As Boolean

        Public Shared Property IsUltraLicense As Boolean

        Public Shared ReadOnly Property ModelPlayer As SingleModelPlayer
            Get
                Return Frame.ModelPlayer
            End Get
        End Property

    End Class

End Namespace
