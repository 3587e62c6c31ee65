Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.Dialog
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Run

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
	Inherits UserControl

	''' <summary>
	''' Row set of the current hover; Nothing when the row was found directly by actor.
	''' </summary>
	Dim currentColection As DataModelView.RowViewCollection
	Private pickBucketManager As BucketManager
	''' <summary>
	''' A dragged wrapper whose SourceID equals this is refused.
	''' </summary>
	Private IDactor As Guid
	Private IDPick As Integer
	Dim currentHiliteRow As DataModelView.RowView
	''' <summary>
	''' Actor count of the last highlighted set; a repeat hover over four already highlighted actors
	''' stops early.
	''' </summary>
	Dim lastHilitedActorKVC As Integer





End Class
End Namespace
