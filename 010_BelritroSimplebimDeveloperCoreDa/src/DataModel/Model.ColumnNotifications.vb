Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModel
Partial Public NotInheritable Class Model
	Implements IDisposable
	Implements IWithAppearance3D
	Implements IWithAppearance2D
	Implements IComparable(Of Model)


	''' <summary>
	''' Each Internal event is raised by its notification method on every call, before the public
	''' counterpart, and receives the same args object that is raised publicly or recorded.
	''' </summary>
	Friend Event InternalTableClassificationRemoved As TableClassificationRemovedInternalEventHandler
	Friend Event InternalColumnAdded As ColumnAddedInternalEventHandler
	Friend Event InternalColumnRemoved As ColumnRemovedInternalEventHandler
	Friend Event InternalColumnIdentityAdded As ColumnIdentityAddedInternalEventHandler
	Friend Event InternalColumnIdentityRemoved As ColumnIdentityRemovedInternalEventHandler
	Friend Event InternalColumnClassificationAdded As ColumnClassificationAddedInternalEventHandler
	Friend Event InternalColumnClassificationRemoved As ColumnClassificationRemovedInternalEventHandler
	Friend Event InternalColumnConverted As ColumnConvertedInternalEventHandler
	Friend Event InternalRowAdded As RowAddedInternalEventHandler

#Region " Add/remove handling for the TableClassficationRemoved-event "

	''' <summary>
	''' The index is resolved to a classification once, so views and both kinds of listener get the
	''' same object.
	''' </summary>
	Friend Sub OnTableClassificationRemoved(ByVal table As Table, ByVal index As Integer)
		' The index must be valid for the cube's classification collection. It is resolved before
		' the args are built and before any view changes, so an invalid index fails with nothing
		' changed.
		Dim classification As ClassificationBase = Cube.Classifications.Item(index)

		Dim e As New TableClassificationRemovedEventArgs(table, classification)

		' Views are updated before any event fires, so listeners that query a view already see the
		' change.
		For i As Integer = 0 To _modelViews.Count - 1
			' The loop bound is evaluated once, so a view added by a handler during the loop is
			' not visited.
			_modelViews(i).HandleTableClassificationChanged(table, classification)
		Next

		' Internal listeners are raised on every call, whatever the two flags hold.
		RaiseEvent InternalTableClassificationRemoved(Me, e)

		' Public listeners are raised only while _eventsSuspended is False. With both flags True the
		' args are stored in _collectedEvents instead. With only _eventsSuspended True the public notification is
		' neither raised nor stored. The other notification methods follow this same rule.
		If _eventsSuspended Then
			If _collectingEvents Then
				' Recorded args keep call order. _collectedEvents is used without a check, so it
				' must exist whenever both flags are True.
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent TableClassificationRemoved(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnAdded-event "

	''' <summary>
	''' The args are built first, then every view is updated, then the internal event is raised, and
	''' finally the public event is raised or recorded.
	''' </summary>
	Friend Sub OnColumnAdded(ByVal column As ColumnBase)

		Dim e As New ColumnAddedEventArgs(column)

		For i As Integer = 0 To _modelViews.Count - 1
			_modelViews(i).HandleColumnBaseAdded(column)
		Next

		RaiseEvent InternalColumnAdded(Me, e)

		If _eventsSuspended Then
			If _collectingEvents Then
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent ColumnAdded(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnRemoved-event "

	''' <summary>
	''' Views and listeners get only the table and column keys, so no column object is needed once
	''' the column is gone.
	''' </summary>
	Friend Sub OnColumnRemoved(ByVal tableKey As TableKey, ByVal columnKey As ColumnKey)

		Dim e As New ColumnRemovedEventArgs(tableKey, columnKey)

		For i As Integer = 0 To _modelViews.Count - 1
			_modelViews(i).HandleColumnBaseKeyRemoved(tableKey, columnKey)
		Next

		RaiseEvent InternalColumnRemoved(Me, e)

		If _eventsSuspended Then
			If _collectingEvents Then
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent ColumnRemoved(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnIdentityAdded-event "

	Friend Sub OnColumnIdentityAdded(ByVal column As ColumnBase, ByVal identity As IdentityBase)

		Dim e As New ColumnIdentityAddedEventArgs(column, identity)

		For i As Integer = 0 To _modelViews.Count - 1
			' Views learn of an added identity through the type-changed handler, given the new
			' identity.
			_modelViews(i).HandleColumnBaseTypeChanged(column, identity)
		Next

		RaiseEvent InternalColumnIdentityAdded(Me, e)

		If _eventsSuspended Then
			If _collectingEvents Then
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent ColumnIdentityAdded(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnIdentityRemoved-event "

	Friend Sub OnColumnIdentityRemoved(ByVal column As ColumnBase, ByVal identity As IdentityBase)

		Dim e As New ColumnIdentityRemovedEventArgs(column, identity)

		For i As Integer = 0 To _modelViews.Count - 1
			' Removal reuses the same view handler as the add path but passes Nothing instead of
			' the identity. Views therefore see removal as a change to no identity.
			_modelViews(i).HandleColumnBaseTypeChanged(column, Nothing)
		Next

		RaiseEvent InternalColumnIdentityRemoved(Me, e)

		If _eventsSuspended Then
			If _collectingEvents Then
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent ColumnIdentityRemoved(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnClassificationAdded-event "

	Friend Sub OnColumnClassificationAdded(ByVal column As ColumnBase, ByVal classification As ClassificationBase)

		Dim e As New ColumnClassificationAddedEventArgs(column, classification)

		For i As Integer = 0 To _modelViews.Count - 1
			' Add and remove both call this same view handler with the same arguments, so the view
			' handler itself receives no sign of which change happened.
			_modelViews(i).HandleColumnBaseClassificationChanged(column, classification)
		Next

		RaiseEvent InternalColumnClassificationAdded(Me, e)

		If _eventsSuspended Then
			If _collectingEvents Then
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent ColumnClassificationAdded(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnClassificationRemoved-event "

	Friend Sub OnColumnClassificationRemoved(ByVal column As ColumnBase, ByVal classification As ClassificationBase)

		Dim e As New ColumnClassificationRemovedEventArgs(column, classification)

		For i As Integer = 0 To _modelViews.Count - 1
			' Same handler and arguments as the add path. Only the event raised afterwards tells
			' listeners that this was a removal.
			_modelViews(i).HandleColumnBaseClassificationChanged(column, classification)
		Next

		RaiseEvent InternalColumnClassificationRemoved(Me, e)

		If _eventsSuspended Then
			If _collectingEvents Then
				_collectedEvents.Add(e)
			End If
		Else
			RaiseEvent ColumnClassificationRemoved(Me, e)
		End If
	End Sub

#End Region

#Region " Add/remove handling for the ColumnConverted-event "


#End Region

#Region " Add/remove handling for the RowAdded-event "


#End Region

End Class
End Namespace
