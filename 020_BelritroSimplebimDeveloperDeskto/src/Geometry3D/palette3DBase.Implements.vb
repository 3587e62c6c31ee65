Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolTip

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab
    Implements IWithModuleConfiguration

End Class
End Namespace
