Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
