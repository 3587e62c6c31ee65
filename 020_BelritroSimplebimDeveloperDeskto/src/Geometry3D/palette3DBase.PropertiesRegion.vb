Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D

Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithModuleConfiguration, IWithRibbonTab


#Region "Properties"

#End Region


End Class

End Namespace
