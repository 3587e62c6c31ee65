Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab, IWithModuleConfiguration



    End Class

End Namespace
