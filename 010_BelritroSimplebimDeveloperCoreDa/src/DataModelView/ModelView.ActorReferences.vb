Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Infragistics.Win.UltraWinCalcManager.FormulaLexer
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView
	Partial Public MustInherit Class ModelView
		Implements IDisposable
		Implements IWithAppearance3D
		Implements IWithAppearance2D
		Implements IComparable(Of ModelView)

#Region "Public Methods"

		''' <summary>
		''' Gets a collection of all rows which are referencing the supplied 'Actor' key values.
		''' </summary>
		''' <param name="actorKeyValues">The actor key values for which he referencing rows are looked for.</param>
		''' <returns>A collection of rows which reference the supplied actor key values</returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsReferencingActors(ByVal actorKeyValues As System.Collections.Generic.IEnumerable(Of Integer)) As RowViewCollection
			' Rows are resolved against the whole model first; the filtering step that follows
			' drops those hidden by active filters, so the result can be smaller than the model's
			' own answer.
			CheckDisposed()
			Dim refs As ReferenceValueList = Model.GetRowsReferencingActors(actorKeyValues)
			' Check also if there exists an overriding (relevant) filter. If yes, do not return the
			' row which has been removed by the filter.
			Return GetFilteredInRowCollection(refs)
		End Function

		''' <summary>
		''' Gets a collection of all rows which are referencing the supplied 'Actor3D' keys.
		''' </summary>
		''' <param name="keys">The 'Actor3D' keys for which the referencing rows are looked for.</param>
		''' <returns>A collection of rows which reference the supplied 'Actor3D' keys</returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsReferencingActors3D(ByVal keys As Actor3DKeyCollection) As RowViewCollection
			CheckDisposed()
			' CType converts the model's result to a ReferenceValueList, and the call fails at run
			' time if the returned object cannot be converted.
			Dim refs As ReferenceValueList = Model.GetRowsReferencingActors3D(keys)
			Return GetFilteredInRowCollection(refs)
		End Function

		''' <summary>
		''' Gets a collection of all rows which are referencing the supplied 'Actor2D' keys.
		''' </summary>
		''' <param name="keys">The 'Actor2D' keys for which the referencing rows are looked for.</param>
		''' <returns>A collection of rows which reference the supplied 'Actor2D' keys</returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsReferencingActors2D(ByVal keys As Actor2DKeyCollection) As RowViewCollection
			CheckDisposed()
			' CType converts the model's result to a ReferenceValueList, and the call fails at run
			' time if the returned object cannot be converted.
			Dim refs As ReferenceValueList = Model.GetRowsReferencingActors2D(keys)
			Return GetFilteredInRowCollection(refs)
		End Function

		''' <summary>
		''' Gets a collection of all actor key values referenced by the given row.
		''' </summary>
		''' <param name="row">The reference row for which the actor key values are looked for</param>
		''' <returns>A collection of key values which are referenced by the actor</returns>
		Public Function GetActorsReferencedByRow(ByVal row As RowView) As ActorKeyValueCollection
			Dim result As ActorKeyValueCollection
			Dim actors3D As Actor3DKeyCollection
			Dim actors2D As Actor2DKeyCollection
			CheckDisposed()
			' An invalid row yields an empty collection rather than Nothing, so callers can merge
			' or iterate the result without a null check.
			result = New ActorKeyValueCollection
			If (Not row.IsDisposed) Then
				' The 3D and 2D keys are gathered in separate typed collections, because each Add
				' method accepts only its own key type. Each is then merged into the combined
				' result.
				actors3D = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection
				AddActors3DReferencedByRow(row, actors3D)
				result.Merge(actors3D)
				actors2D = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
				AddActors2DReferencedByRow(row, actors2D)
				result.Merge(actors2D)
			End If
			Return result
		End Function

		''' <summary>
		''' Gets a collection of 'Actor3D' keys referenced by the given row.
		''' </summary>
		''' <param name="row">The reference row for which the 'Actor3D' keys are respectively looked for</param>
		''' <returns>
		''' A collection of 'Actor3D' keys which are referenced by the row.
		''' </returns>
		Public Function GetActors3DReferencedByRow(ByVal row As RowView) As Actor3DKeyCollection
			Dim result As Actor3DKeyCollection
			CheckDisposed()
			' An invalid row yields an empty collection rather than Nothing.
			result = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection
			If (Not row.IsDisposed) Then
				AddActors3DReferencedByRow(row, result)
			End If
			Return result
		End Function

		''' <summary>
		''' Gets a collection of 'Actor2D' keys referenced by the given row.
		''' </summary>
		''' <param name="row">The reference row for which the 'Actor2D' keys are respectively looked for</param>
		''' <returns>
		''' A collection of 'Actor2D' keys which are referenced by the row.
		''' </returns>
		Public Function GetActors2DReferencedByRow(ByVal row As RowView) As Actor2DKeyCollection
			Dim result As Actor2DKeyCollection
			CheckDisposed()
			result = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
			If (Not row.IsDisposed) Then
				AddActors2DReferencedByRow(row, result)
			End If
			Return result
		End Function

		''' <summary>
		''' Gets a collection of all actor key values referenced by the given rows.
		''' </summary>
		''' <returns>A collection of key values which are referenced by the actors of the rows.</returns>
		Public Function GetActorsReferencedByRows(ByVal rows As RowViewCollection) As ActorKeyValueCollection
			Dim result As ActorKeyValueCollection
			Dim actors3D As Actor3DKeyCollection
			Dim actors2D As Actor2DKeyCollection
			CheckDisposed()
			result = New ActorKeyValueCollection
			' Invalid rows are skipped silently. An empty input, or one holding only invalid rows,
			' returns an empty collection.
			For Each row As RowView In rows
				If (Not row.IsDisposed) Then
					' Fresh typed collections are created for every row, and each one is merged
					' into the result before moving on.
					actors3D = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection
					AddActors3DReferencedByRow(row, actors3D)
					result.Merge(actors3D)
					actors2D = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
					AddActors2DReferencedByRow(row, actors2D)
					result.Merge(actors2D)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Gets a collection of 'Actor3D' key values referenced by the given rows.
		''' </summary>
		''' <returns>A collection of 'Actor3D' key values which are referenced by the actors of the rows.</returns>
		Public Function GetActors3DReferencedByRows(ByVal rows As RowViewCollection) As Actor3DKeyCollection
			Dim result As Actor3DKeyCollection
			CheckDisposed()
			' Keys from all valid rows accumulate in this single collection, which is passed to
			' each Add call.
			result = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor3DKeyCollection
			For Each row As RowView In rows
				If (Not row.IsDisposed) Then
					AddActors3DReferencedByRow(row, result)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Gets a collection of 'Actor2D' key values referenced by the given rows.
		''' </summary>
		''' <returns>A collection of 'Actor2D' key values which are referenced by the actors of the rows.</returns>
		Public Function GetActors2DReferencedByRows(ByVal rows As RowViewCollection) As Actor2DKeyCollection
			Dim result As Actor2DKeyCollection
			CheckDisposed()
			result = New Belritro.Simplebim.Developer.Core.DataCube.Query.Actor2DKeyCollection
			For Each row As RowView In rows
				If (Not row.IsDisposed) Then
					AddActors2DReferencedByRow(row, result)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Adds the 'Actor3D' keys referenced by the given row to the supplied collection.
		''' </summary>
		Protected Overridable Sub AddActors3DReferencedByRow(ByVal item As RowView, ByVal actors As Actor3DKeyCollection)
			' A row that does not reference 3D geometry adds nothing. Overrides decide for
			' themselves what a row contributes.
			If item.ModelRow.HasActors3D Then
				For Each key As Actor3DKey In item.ModelRow.ReferenceGeometry3D.ActorKeys
					actors.Add(key)
				Next
			End If
		End Sub

		''' <summary>
		''' Adds the 'Actor2D' keys referenced by the given row to the supplied collection.
		''' </summary>
		Protected Overridable Sub AddActors2DReferencedByRow(ByVal item As RowView, ByVal actors As Actor2DKeyCollection)
			' A row that does not reference 2D geometry adds nothing. Overrides decide for
			' themselves what a row contributes.
			If item.ModelRow.HasActors2D Then
				For Each key As Actor2DKey In item.ModelRow.ReferenceGeometry2D.ActorKeys
					actors.Add(key)
				Next
			End If
		End Sub

		''' <summary>
		''' Gets a collection of rows referring to the 'Actor3D' of the given row of source table.
		''' </summary>
		''' <param name="row">The reference row for which the rows of resp. actors are looked for</param>
		''' <returns>
		''' A collection of rows which reference the 'Actor3D' of the row.
		''' </returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsForActor3DReferencedByRow(ByVal row As RowView) As RowViewCollection
			Dim result As RowViewCollection
			CheckDisposed()
			' An invalid row yields an empty collection rather than Nothing.
			result = New RowViewCollection
			If (Not row.IsDisposed) Then
				AddRowsOfActors3DReferencedByRow(row, result)
			End If
			Return result
		End Function

		''' <summary>
		''' Gets a collection of rows referring to the 'Actor2D' of the given row of source table.
		''' </summary>
		''' <param name="row">The reference row for which the rows of resp. actors are looked for</param>
		''' <returns>
		''' A collection of rows which reference the 'Actor2D' of the row.
		''' </returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsForActor2DReferencedByRow(ByVal row As RowView) As RowViewCollection
			Dim result As RowViewCollection
			CheckDisposed()
			result = New RowViewCollection
			If (Not row.IsDisposed) Then
				AddRowsOfActors2DReferencedByRow(row, result)
			End If
			Return result
		End Function

		''' <summary>
		''' Gets a collection of rows referring to the 'Actor3D' of the given rows of source table.
		''' </summary>
		''' <param name="rows">The reference rows for which the rows of resp. actors are looked for</param>
		''' <returns>
		''' A collection of rows which reference one of the given rows.
		''' </returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsForActors3DReferencedByRows(ByVal rows As RowViewCollection) As RowViewCollection
			Dim result As RowViewCollection
			CheckDisposed()
			' Rows from all valid inputs accumulate in this single collection, which is passed to
			' each Add call.
			result = New RowViewCollection
			For Each row As RowView In rows
				If (Not row.IsDisposed) Then
					AddRowsOfActors3DReferencedByRow(row, result)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Gets a collection of rows referring to the 'Actor2D' of the given rows of source table.
		''' </summary>
		''' <param name="rows">The reference rows for which the rows of resp. actors are looked for</param>
		''' <returns>
		''' A collection of rows which reference one of the given rows.
		''' </returns>
		''' <remarks>
		''' The resulting collection of rows contains only the rows which are 'in scope' currently, i.e. not hidden by 
		''' filters. This means that in case of active filters, a different set of rows may be retrieved compared to the
		''' data model view. 
		''' </remarks>
		Public Function GetRowsForActors2DReferencedByRows(ByVal rows As RowViewCollection) As RowViewCollection
			Dim result As RowViewCollection
			CheckDisposed()
			result = New RowViewCollection
			For Each row As RowView In rows
				If (Not row.IsDisposed) Then
					AddRowsOfActors2DReferencedByRow(row, result)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Adds the rows in the view of target table of 'Actor3D' reference of the given row to the given
		''' collection of rows.
		''' </summary>
		''' <remarks>
		''' In principle, a foreign key mapping could map multiple rows of target table to a row of the source table.
		''' ---> Therefore a collection of rows is passed and returned.
		''' ---> However, currently (Jan. 2015) a foreign key always maps to 1 row in the target table (or results 
		''' in no foreign key row if set to NULL).
		''' </remarks>
		Protected Overridable Sub AddRowsOfActors3DReferencedByRow(ByVal item As RowView, ByVal rows As RowViewCollection)
			' In this base implementation, the given row itself is added when it references 3D
			' geometry. Overrides may add other rows instead.
			If item.ModelRow.HasActors3D Then
				rows.Add(item)
			End If
		End Sub

		''' <summary>
		''' Adds the rows in the view of target table of 'Actor2D' reference of the given row to the given
		''' collection of rows.
		''' </summary>
		''' <remarks>
		''' In principle, a foreign key mapping could map multiple rows of target table to a row of the source table.
		''' ---> Therefore a collection of rows is passed and returned.
		''' ---> However, currently (Jan. 2015) a foreign key always maps to 1 row in the target table (or results 
		''' in no foreign key row if set to NULL).
		''' </remarks>
		Protected Overridable Sub AddRowsOfActors2DReferencedByRow(ByVal item As RowView, ByVal rows As RowViewCollection)
			' In this base implementation, the given row itself is added when it references 2D
			' geometry. Overrides may add other rows instead.
			If item.ModelRow.HasActors2D Then
				rows.Add(item)
			End If
		End Sub

		''' <summary>
		''' Returns a collection of row buckets, where the
		'''    bucket key is the key of a table and the bucket contains the rows of that table grouped in a 
		'''    RowViewBucket.
		''' </summary>
		Public Function GetRowBucketsByTable(ByVal item As IEnumerable(Of ReferenceValue)) As RowViewBucketCollection
			Dim result As RowViewBucketCollection
			Dim tables As Dictionary(Of TableKey, TableView)
			Dim table As TableView
			Dim row As RowView
			Dim bucket As RowViewBucket
			' The variable is set before it is passed ByRef to TryGetValue. TryGetValue overwrites
			' it on every call.
			table = Nothing
			CheckDisposed()
			result = New RowViewBucketCollection
			tables = Me.TablesByKey
			For Each itm As Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues.ReferenceValue In item
				' References to a table that is not part of this view are skipped without creating
				' a bucket.
				If tables.TryGetValue(itm.TableKey, table) Then
					' The bucket is created before the row lookup. A table whose referenced rows
					' are all filtered out therefore still appears, with an empty bucket.
					If Not result.Contains(itm.TableKey) Then
						result.Add(table.Key, New RowViewBucket(table.Name))
					End If
					bucket = result.Item(itm.TableKey)
					' Only rows currently filtered in are looked up here. A Nothing result leaves
					' the reference out.
					row = table.FilteredInRows(itm.RowKeyValue)
					If row IsNot Nothing Then
						' Several references to the same row put it into the bucket only once.
						If Not bucket.Contains(row.Key) Then
							bucket.Add(row)
						End If
					End If
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Returns a collection of row buckets, where the
		'''    bucket key is the key of a table and the bucket contains the rows of that table grouped in a 
		'''    RowViewBucket.
		''' </summary>
		Public Function GetRowBucketsByTable(ByVal item As IEnumerable(Of RowView)) As RowViewBucketCollection
			Dim tableKey As Belritro.Simplebim.Developer.Core.DataCube.Identification.TableKey
			Dim result As RowViewBucketCollection
			Dim bucket As RowViewBucket
			CheckDisposed()
			result = New RowViewBucketCollection
			For Each row As RowView In item
				' Unlike the overload taking reference values, this one applies no filter and no
				' check against the view's tables. Every row given is placed in the bucket of its
				' own table.
				tableKey = row.Table.Key
				If Not result.Contains(tableKey) Then
					result.Add(tableKey, New RowViewBucket(row.Table.Name))
				End If
				bucket = result.Item(tableKey)
				' A row given more than once is added to its bucket only once.
				If Not bucket.Contains(row.Key) Then
					bucket.Add(row)
				End If
			Next
			Return result
		End Function

		''' <summary>
		''' Adds the given classification to the supplied collection of rows of this model.
		''' </summary>
		''' <returns>
		''' True, if at least on row was classified, false otherwise.
		''' </returns>
		''' <remarks>
		''' Does not reload the respective tables. 
		''' </remarks>
		Public Function AddRowClassifications(ByVal classification As Identification.ClassificationBase, ByVal rows As RowViewCollection) As Boolean
			CheckDisposed()
			' This returns True only when at least one row actually received the classification.
			' Rows for which AddClassification returns False do not count.
			Return (AddRowClassifications_Internal(classification, rows).Count > 0)
		End Function

		Friend Function AddRowClassifications_Internal(ByVal classification As Identification.ClassificationBase, ByVal rows As IEnumerable(Of RowView)) As RowViewCollection
			Dim result As RowViewCollection
			CheckDisposed()
			' The request hook receives the full input before any row is changed. Because rows is
			' enumerated again afterwards, it must be a sequence that can be enumerated more than
			' once.
			AddRowViewClassificationRequested(classification, rows)
			result = New RowViewCollection
			For Each row As RowView In rows
				' Only rows whose table reports a change are collected. These are the rows passed
				' to the notification and returned to the caller.
				If row.Table.RowClassifications.addRow(classification, row) Then
					result.Add(row)
				End If
			Next
			' The notification is raised only when something changed, and it carries only the
			' changed rows.
			If result.Count > 0 Then
				OnRowClassificationAdded(classification, result)
			End If
			Return result
		End Function


		Friend Function RemoveRowClassifications_Internal(ByVal classification As Identification.ClassificationBase, ByVal rows As IEnumerable(Of RowView)) As RowViewCollection
			Dim result As RowViewCollection
			result = New RowViewCollection
			' The request hook receives the full input before any row is changed. Because rows is
			' enumerated again afterwards, it must be a sequence that can be enumerated more than
			' once.
			RemoveRowViewClassificationRequested(classification, rows)
			For Each row As RowView In rows
				' Only rows whose table reports a removal are collected and reported.
				If row.Table.RowClassifications.removeClassificationFromRow(classification, row) Then
					result.Add(row)
				End If
			Next
			' The notification is raised only when something changed, and it carries only the
			' changed rows.
			If result.Count > 0 Then
				OnRowClassificationRemoved(classification, result)
			End If
			Return result
		End Function



#End Region

#Region "End Methods Section of other code"

#End Region

	End Class

End Namespace
