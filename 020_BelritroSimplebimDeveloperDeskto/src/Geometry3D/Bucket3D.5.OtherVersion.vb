Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Runtime.ColorSchemeBase

' Members of Bucket3D.5 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

	''' <summary>
	''' Returns False when there is no identity, no item id, or no id on the row; leading and
	''' trailing spaces are ignored when comparing.
	''' </summary>
	Public Function IsInMyCulling(row As RowView) As Boolean

		Dim ClassificationItemstr = String.Empty
		If QualifiedIdentity Is Nothing Then
			Return False
		End If
		If ClassificationItemId Is Nothing Then
			Return False
		End If
		If Not TryGetClassificationItemId(row, ClassificationItemstr) Then
			Return False
		End If
		If Not Trim(ClassificationItemstr) = Trim(ClassificationItemId) Then
			Return False
		End If
		Return True

	End Function

End Class
End Namespace
