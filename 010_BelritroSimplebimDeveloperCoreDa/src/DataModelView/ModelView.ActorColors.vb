' Answers 3D appearance and membership queries for actors through one dictionary that maps each
' ActorKey to the RowView supplying its appearance. The color and transparency lookups defer to
' that row's own appearance, while FilterActors only tests which keys the dictionary holds.
' RemoveActorColors prunes entries by model row, so later queries stop finding those actors.
Option Strict On
Option Explicit On
Option Infer Off
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataFilter
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Model
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Decimator
Imports System.Drawing

Namespace DataModelView

	Partial Public MustInherit Class ModelView
		Implements IDisposable, IComparable(Of ModelView), IWithAppearance3D
		Private _inScopeTableClassifications As TableViewClassificationCollection

		Private _tableViewHashMap As Dictionary(Of Integer, Integer)
		Private _rowViewHashMap As Dictionary(Of Integer, Integer)

		''' <summary>
		''' Shared by every method here; an actor missing from this map counts as outside the view
		''' and has no color or transparency.
		''' </summary>
		Private _actorColorHash As Dictionary(Of ActorKey, RowView)

		Private _resetActorHash As Boolean
		Private _resetRowViewHash As Boolean
		Private _modelViewChangedEventArgs As ModelViewChangeEventArgs
#Region "Public methods"
		''' <summary>
		''' False covers two cases: no row for the actor, or a row without a 3D color; when the
		''' actor is unknown, color is left as passed in.
		''' </summary>
		Public Overridable Function TryGetActorColor(ByVal actorKey As ActorKey, ByRef color As System.Drawing.Color) As Boolean
			CheckDisposed()
			Dim foundRow As RowView = Nothing
			If _actorColorHash.TryGetValue(actorKey, foundRow) Then
				Return foundRow.TryGetAppearance3DColor(color)
			End If
			Return False
		End Function

		''' <summary>
		''' Follows the same rule as TryGetActorColor, with transparency instead of color.
		''' </summary>
		Public Overridable Function TryGetActorTransparency(ByVal actorKey As ActorKey, ByRef transparency As Transparency) As Boolean
			CheckDisposed()
			Dim foundRow As RowView = Nothing
			If _actorColorHash.TryGetValue(actorKey, foundRow) Then
				Return foundRow.TryGetAppearance3DTransparency(transparency)
			End If
			Return False
		End Function
#Disable Warning BC42301
		''' <summary>
		''' Filters a collection of <see cref="ActorKey"></see> and provides only those actors present in current modelview.
		''' </summary>
		Public Function FilterActors(actors As ActorKeyCollection) As ActorKeyCollection
			CheckDisposed()
			Dim result As New ActorKeyCollection
			Dim actor As ActorKey
			' Input order is kept, and an empty input gives an empty collection.
			For Each actor In actors
				If _actorColorHash.ContainsKey(actor) Then
					result.Add(actor)
				End If
			Next
			Return result
		End Function

		Friend Sub RemoveActorColors(ByVal row As RowView)
			' Keys are gathered first because removing from a Dictionary while enumerating it
			' throws InvalidOperationException.
			Dim removedActors As New List(Of ActorKey)
			Dim pair As KeyValuePair(Of ActorKey, RowView)
			For Each pair In _actorColorHash
				' Matching on ModelRow rather than the RowView instance removes every actor whose
				' row wraps the same model row; Object.Equals also treats two Nothing model rows
				' as equal.
				If Object.Equals(pair.Value.ModelRow, row.ModelRow) Then
					removedActors.Add(pair.Key)
				End If
			Next
			Dim actor As ActorKey
			For Each actor In removedActors
				_actorColorHash.Remove(actor)
			Next
		End Sub


#End Region



	End Class
End Namespace
