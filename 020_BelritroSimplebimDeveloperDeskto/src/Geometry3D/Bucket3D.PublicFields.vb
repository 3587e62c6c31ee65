Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Runtime.ColorSchemeBase

Namespace Geometry3D
Partial Public Class Bucket3D

#Region " Constituens "

	''' <summary>
	''' Renderer of the actors
	''' </summary>
	Private Renderer As I3DComponent

	''' <summary>
	''' Identitás objektum
	''' </summary>
	Private QualifiedIdentity As IdentityBase

	''' <summary>
	''' Classification item id
	''' </summary>
	Private ClassificationItemId As String

	''' <summary>
	''' ClassificationBase
	''' </summary>
	Private ThisClassification As ClassificationBase

	''' <summary>
	''' Actor keys of this bucket
	''' </summary>
	Private PartialCollectionPerPropertyValue As ActorKeyValueCollection

	''' <summary>
	''' Actor keys rendered by this bucket
	''' </summary>
	Private RenderedActorKeyValueCollection As ActorKeyValueCollection

	''' <summary>
	''' Mother project actors
	''' </summary>
	Private MotherActorKeyValueCollection As ActorKeyValueCollection

	''' <summary>
	''' Sourceref link conflicts
	''' </summary>
	Private LinkConflictKeyValueCollection As ActorKeyValueCollection

	''' <summary>
	''' Performance rewinder
	''' </summary>
	Private PerformanceRewinder As Rewinder

	''' <summary>
	''' bounding box's center point
	''' </summary>
	Private CenterPoint As Vector3

	Private IsDrawn As Boolean




#End Region

End Class
End Namespace
