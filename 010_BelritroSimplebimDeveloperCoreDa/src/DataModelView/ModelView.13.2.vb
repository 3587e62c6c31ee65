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

		Private _actorColorHash As Dictionary(Of ActorKey, RowView)

		Private _resetActorHash As Boolean
		Private _resetRowViewHash As Boolean
		Private _modelViewChangedEventArgs As ModelViewChangeEventArgs
#Region "Public methods"
		Public Overridable Function TryGetActorColor(ByVal actorKey As ActorKey, ByRef color As System.Drawing.Color) As Boolean
			CheckDisposed()
			Dim foundRow As RowView = Nothing
			' An actor that no row in this view shows gives False, just as a row without a colour
			' does.
			If _actorColorHash.TryGetValue(actorKey, foundRow) Then
				Return foundRow.TryGetAppearance3DColor(color)
			End If
			Return False
		End Function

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
			For Each actor In actors
				' Only actors that some row in this view shows are kept, in the order given.
				If _actorColorHash.ContainsKey(actor) Then
					result.Add(actor)
				End If
			Next
			Return result
		End Function

		Friend Sub RemoveActorColors(ByVal row As RowView)
			Dim removedActors As New List(Of ActorKey)
			Dim pair As KeyValuePair(Of ActorKey, RowView)
			For Each pair In _actorColorHash
				' Matches on the underlying Row rather than the RowView instance, so every actor
				' shown through that row is dropped.
				If Object.Equals(pair.Value.Row, row.Row) Then
					removedActors.Add(pair.Key)
				End If
			Next
			' Keys are gathered first and removed afterwards, because removing from a Dictionary
			' while enumerating it throws InvalidOperationException.
			Dim actor As ActorKey
			For Each actor In removedActors
				_actorColorHash.Remove(actor)
			Next
		End Sub

		''' <summary>
		''' Removes an appearance override from rows Rows in current modelview.
		''' </summary>
		''' <param name="rows">RowView collection of rows that should change appearance.</param>
		Public Function RemoveRowViewsAppearance3DOverride(ByVal rows As IEnumerable(Of RowView)) As Integer
			' Passing Nothing as the appearance makes the shared loop clear overrides instead of
			' setting them.
			Return SetRowViewsAppearance3DOverride(Nothing, rows)
		End Function

		''' <summary>
		''' Sets an appearance override to rows Rows in current modelview.
		''' </summary>
		''' <param name="appearance">An <see cref="Appearance3D"></see> to be set as an appearance override to rows.</param>
		''' <param name="rows">RowView collection of rows that should change appearance to <paramref name="appearance">appearance</paramref>.</param>
		Public Function SetRowViewsAppearance3DOverride(ByVal appearance As Appearance3D, ByVal rows As IEnumerable(Of RowView)) As Integer
			CheckDisposed()
			Dim changedRows As New RowViewCollection
			Dim row As RowView
			For Each row In rows
				If appearance Is Nothing Then
					If row.HasAppearance3DOverride Then
						row.ClearAppearance3DOverride()
						changedRows.Add(row)
					End If
				Else
					If row.HasAppearance3DOverride Then
						' A row that already has this key is left alone and not counted. With
						' three rows where one already has the key, the call returns 2.
						If row.Appearance3DOverride.Key <> appearance.Key Then
							row.SetAppearance3DOverride(appearance.Key)
							changedRows.Add(row)
						End If
					Else
						row.SetAppearance3DOverride(appearance.Key)
						changedRows.Add(row)
					End If
				End If
			Next
			' Listeners are notified once per call, even when no row changed.
			OnRowViewClassificationChanged(appearance, changedRows)
			Return changedRows.Count
		End Function
		''' <summary>
		''' Returns a hashcode based on <see cref="InstanceGuid"></see>. It ensures uniqueness of the hashcode in the current object space.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			' Built on the same guid as Equals, so views that are equal always have equal hash
			' codes.
			Return _instanceGuid.GetHashCode
		End Function
		''' <summary>
		''' Equals current object against another object. Comparable is using <see cref="InstanceGuid" />'s <see cref="Guid.Equals" />.
		''' </summary>
		''' <param name="obj">The second object to be compared to.</param>
		''' <returns>Returns boolean.</returns>
		Public Overrides Function Equals(obj As Object) As Boolean
			If TypeOf obj Is ModelView Then
				Return _instanceGuid.Equals(DirectCast(obj, ModelView)._instanceGuid)
			Else
				Return False
			End If
		End Function
		''' <summary>
		''' Provides detection of sameness. Comparable is using <see cref="InstanceGuid" />'s <see cref="Guid.CompareTo" />.
		''' </summary>
		''' <param name="other">The second modelview to be compared to.</param>
		''' <returns>Returns 1,0,-1 depends if this instance is greater than, equal to, or less than <paramref name="other"></paramref></returns>
		Public Function CompareTo(other As ModelView) As Integer Implements IComparable(Of ModelView).CompareTo
			' other must not be Nothing, since its guid is read directly.
			Return _instanceGuid.CompareTo(other._instanceGuid)
		End Function
#End Region

		Protected Overridable Sub BeforeDispose()
			'for internal use
		End Sub

		Public ReadOnly Property IsDisposed As Boolean
			Get
				Return _isDisposed
			End Get
		End Property

		''' <summary>
		''' Repeated calls return here, so cleanup runs and Disposed is raised only once per
		''' instance.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			If IsDisposed Then Return

			'now we dispose everything
			BeforeDispose()

			If Not _filteredInGroups Is Nothing Then
				_filteredInGroups.Clear()
				_filteredInGroups = Nothing
			End If

			If Not _inScopeGroups Is Nothing Then
				_inScopeGroups.Clear()
				_inScopeGroups = Nothing
			End If

			If Not _inscopeTables Is Nothing Then
				_inscopeTables.Dispose()
				_inscopeTables = Nothing
			End If

			If Not _cube Is Nothing Then
				' Removes this view from the cube's list, so the cube no longer holds it after
				' disposal.
				_cube.ModelViews.Remove(Me)
				_cube = Nothing
			End If

			If Not _actorColorHash Is Nothing Then
				_actorColorHash.Clear()
				_actorColorHash = Nothing
			End If

			_appearance3D = Nothing
			_inScopeTableClassifications = Nothing
			_tableViewHashMap = Nothing
			_rowViewHashMap = Nothing
			_resetActorHash = True
			_resetRowViewHash = False
			_modelViewChangedEventArgs = Nothing

			' Set before the event, so Disposed handlers already see IsDisposed as True.
			_isDisposed = True
			RaiseEvent Disposed(Me, New EventArgs)
		End Sub
		Protected Sub CheckDisposed()
			' Public members call this first, so any use after Dispose throws instead of reaching
			' the cleared collections.
			If IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
		End Sub
	End Class
End Namespace
