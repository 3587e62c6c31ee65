Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Math.[Double]
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry

' Members of ActorHelper.OverlapAndShadow.vb that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace DataModel.Helpers
	Partial Public NotInheritable Class ActorHelper

		Private Function TryGetClippingPlanes(ByVal checkType As ClippingPlanesCheckType, ByVal box As AxisAlignedBoundingBox, ByVal tolerance As Double, ByRef clipX As Boolean, ByRef clipY As Boolean, ByRef clipZ As Boolean) As Boolean
			Dim itemWidthX As Double
			Dim itemWidthY As Double
			Dim actorWidthX As Double
			Dim actorWidthY As Double
			Dim itemHeight As Double
			Dim actorHeight As Double
			Dim itemLength As Double
			Dim actorLength As Double
			Dim direction As Vector3

			' With none, no flag is touched and the result depends only on the incoming flags.
			If checkType <> ClippingPlanesCheckType.none Then
				If checkType = ClippingPlanesCheckType.Z Then
					' Porovnávají se šířky objektu v osách X a Y s rozměry actoru
					itemWidthX = box.XMax - box.XMin
					itemWidthY = box.YMax - box.YMin
					actorWidthX = _actor.AABB.XMax - _actor.AABB.XMin
					actorWidthY = _actor.AABB.YMax - _actor.AABB.YMin
					' Clip when the item is thinner than the tolerance or spans the actor to
					' within it. Example: actor 10 wide, item 9.995, tolerance 0.01 gives a
					' difference of 0.005, so clip. An item wider than the actor gives a negative
					' difference and is clipped too.
					If itemWidthX < tolerance OrElse actorWidthX - itemWidthX < tolerance Then
						clipX = True
					End If
					If itemWidthY < tolerance OrElse actorWidthY - itemWidthY < tolerance Then
						clipY = True
					End If
				End If

				' longestXY and XY are handled identically.
				If checkType = ClippingPlanesCheckType.longestXY OrElse checkType = ClippingPlanesCheckType.XY Then
					' Porovnává se výška objektu s výškou actoru
					itemHeight = box.ZMax - box.ZMin
					actorHeight = _actor.AABB.ZMax - _actor.AABB.ZMin
					If itemHeight < tolerance OrElse actorHeight - itemHeight < tolerance Then
						clipZ = True
					End If

					' Porovnává se délka objektu v hlavní ose směru s délkou actoru
					direction = GetDirection(New Matrix4())
					itemLength = GetSortAxisLength(box, direction)
					actorLength = GetSortAxisLength(_actor.AABB, direction)
					If itemLength < tolerance OrElse actorLength - itemLength < tolerance Then
						' Ties go to Y, matching GetSortAxisLength, so the axis that was measured
						' is the axis that gets clipped.
						If System.Math.Abs(direction.X) > System.Math.Abs(direction.Y) Then
							clipX = True
						Else
							clipY = True
						End If
					End If
				End If
			End If

			' The flags are only ever set to True, never cleared, so callers must pass them in as
			' False; a flag already True on entry also makes this return True.
			Return clipX OrElse clipY OrElse clipZ
		End Function

End Class
End Namespace
