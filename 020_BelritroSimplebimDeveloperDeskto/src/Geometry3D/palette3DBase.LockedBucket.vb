Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
	Inherits UserControl

	''' <summary>
	''' Id of the bucket last taken as selected, 0 until first set. UpdateSelectedBucket compares
	''' the engine's selected id with it, clears the highlight of the bucket it names, then stores
	''' the new id.
	''' </summary>
	Private locked_idBucket As Integer




End Class
End Namespace
