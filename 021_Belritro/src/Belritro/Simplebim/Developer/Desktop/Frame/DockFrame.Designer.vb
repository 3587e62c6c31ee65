Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Desktop.Common
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.Misc
Imports PaletteDocking
Imports App.RibbonState

Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits Form

End Class
End Namespace
