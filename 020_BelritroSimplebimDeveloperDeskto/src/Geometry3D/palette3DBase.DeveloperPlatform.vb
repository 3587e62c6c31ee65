#If _SIMPLEBIMPLATFORM_ = "DEVELOPER" Then
Imports Belritro.Simplebim.Core.Application
Imports Belritro.Simplebim.Core.DataCube
Imports Belritro.Simplebim.Core.DC
Imports Belritro.Simplebim.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Common

Namespace Geometry3D

  Partial Public MustInherit Class palette3DBase
    Inherits UserControl
    Implements IWithRibbonTab
    Implements IWithModuleConfiguration



  End Class
End Namespace
#End If
