Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Desktop.Players
Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits Form

#Region "Private members"

#End Region

End Class
End Namespace
