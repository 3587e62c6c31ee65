' Imports IFC instances from the engine model into data cube tables, then turns the recorded
' instance references into reference cells. ImportAllTables walks the entity extent of each kept
' table and passes each instance to ImportInstance. ImportInstance filters the instance, sends a
' few tables to dedicated loaders, and otherwise creates a row, records it in RowsByLine under its
' P21 line, and loads a cell for each column. CollectReference and CollectReferenceInto queue
' CellKeyIndex items and may import referenced instances on demand. LinkReferences has to run
' after all imports, because it resolves the queued line numbers through RowsByLine and then
' clears those shared collections.
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports CubeImport
Imports CellIndexing

Namespace IfcDataImport
	Partial Friend Class DataCubeImporter
		Implements IWithProgressReporting

		''' <summary>
		''' Returns False when the instance is skipped or fails the attribute check, and True when
		''' it was already imported or has just been loaded; callers read False as a failed mapping
		''' or as a reason not to queue a reference.
		''' </summary>
		Private Function ImportInstance(ByVal instance As Long, ByVal sourceTable As Table) As Boolean
			Dim lineNumber As Long
			Dim instanceRow As Row = Nothing
			Dim actorKey As New ActorKey
			If Me.IsReferencedInstance(instance) Then Return False
			' An instance whose P21 line already has a row returns True at once, so repeated
			' references from other cells reuse that row instead of adding a duplicate.
			If Me.RowsByLine.ContainsKey(IfcEngine.internalGetP21Line(instance)) Then Return True
			' The relevance check applies only to tables that lack the first identity and carry
			' either the inheritance classification or the second identity; other tables import
			' every instance.
			If Not sourceTable.Identities.Contains(CStr(IFC2x3.Identities.GetEntityIdentityKey(StringResources.GetString(41010)))) Then
				If sourceTable.Classifications.Contains(Me._inheritanceClassificationKey) OrElse sourceTable.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey(StringResources.GetString(41048))) Then
					If Not Me.IsRelevantInstance(instance) Then Return False
				End If
			End If
			If Not Me.ImportTableAttributes(instance, sourceTable) Then Return False
			' These special tables go to dedicated loaders and return early, so this method does
			' not record their instances in RowsByLine.
			If sourceTable.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey(StringResources.GetString(41090))) Then
				Me.LoadEntityRows(instance)
				Me.ObjectCount += 1
				Return True
			End If
			If sourceTable.Key = Me.MainTable.Key Then
				Me.LoadRowAttributes(instance)
				Me.ObjectCount += 1
				Return True
			End If
			If sourceTable.Key = Me._pointTable.Key Then
				Me.LoadMeasurePoints(instance)
				Me.ObjectCount += 1
				Return True
			End If
			If sourceTable.Key = Me.GeometryTable.Key Then
				Me.LoadGeometry(instance)
				Me.ObjectCount += 1
				Return True
			End If
			lineNumber = IfcEngine.internalGetP21Line(instance)
			If Me.RowsByLine.ContainsKey(lineNumber) Then
				' The error text joins the table name, the instance handle and the local id with
				' two resource strings between them.
				Dim parts(4) As String
				parts(0) = sourceTable.SourceIdentity.Name
				parts(1) = StringResources.GetString(41124)
				parts(2) = instance.ToString
				parts(3) = StringResources.GetString(41168)
				parts(4) = IfcEngine.engiGetInstanceLocalId(instance).ToString
				ReportError(String.Concat(parts))
			Else
				' Row selection: a dirty importer always takes a default row. Otherwise,
				' inheritance or default-label tables try to build geometry first, so that
				' AddOrFindRow can reuse the row that matches the resulting actor key. When
				' geometry fails, or for any other table, a default row is added.
				If Me._isDirty Then
					instanceRow = Me.AddDefaultRow(sourceTable)
				ElseIf sourceTable.Classifications.Contains(Me._inheritanceClassificationKey) Or sourceTable.Identities.Contains(Me._defaultLabel) Then
					If ClassificationWriter.BuildGeometryForInstance(instance, actorKey, Me._model, Me._modelHandle, Me._coordinateBuffer, Me._indexBuffer, Me._useExtendedIds, CInt(Me._triangulationMode)) Then
						instanceRow = Me.AddOrFindRow(sourceTable, actorKey)
					Else
						instanceRow = Me.AddDefaultRow(sourceTable)
					End If
				Else
					instanceRow = Me.AddDefaultRow(sourceTable)
				End If
				' The row is registered before its cells load, so a reference chain that leads
				' back to this instance during LoadCell stops at the RowsByLine check.
				Me.RowsByLine.Add(lineNumber, instanceRow)
			End If
			For Each column As ColumnBase In instanceRow.Table.Columns
				Me.LoadCell(instance, instanceRow, column)
			Next
			Me.ObjectCount += 1
			Return True
		End Function

		Private Sub ImportAllTables(ByVal tables As Dictionary(Of String, Table))
			Dim entityName As String
			Dim index As Long
			Dim element As Long
			Dim extent As Long
			Dim memberCount As Long
			Dim currentTable As Table
			Dim completed As Integer
			Dim typeObjectTable As Table
			Me._attributeAliases = New Dictionary(Of String, String)
			Me._inverseKeys = New Dictionary(Of String, Boolean)
			Me._inverseKeys = IFC2x3.Tables.GetEnumerationAttributeDictionary()
			Me._nextRowIndex = 0
			Me._rowCount = 0
			Me.BuildReferenceUnits()
			RaiseEvent ProgressSectionStarted(Me._model.Tables.Count, 30)
			' When inverses are built, tables whose source key is not in _entitiesWithInverses
			' have AllowReferencedBy turned off.
			If Me._buildInverses Then
				For Each currentTable In Me._model.Tables
					If Not Me._entitiesWithInverses.ContainsKey(currentTable.SourceIdentity.SourceKey) Then
						currentTable.AllowReferencedBy = False
					End If
				Next
			End If
			typeObjectTable = Me._model.Tables.Item(IFC2x3.Identities.GetEntityIdentityKey("IFCTYPEOBJECT"))
			' Adds a string column under the CODE identity to the type object table and keeps it
			' in _keyColumn for later use.
			Me._keyColumn = typeObjectTable.Columns.Add(CType(DC.Identities.GetIdentity("CODE", Me._model), IdentityBase), ColumnType.String)
			For Each currentTable In Me._model.Tables
				If Me.ShouldKeepTable(currentTable) Then
					index = 0
					extent = 0
					entityName = currentTable.Name
					RaiseEvent ProgressInfoChanged(String.Format("Searching for shared representations for " & "{0}" & " ...", entityName))
					' The extent is looked up by the upper-cased table name, and members are read
					' by index from 0 to memberCount - 1.
					extent = IfcEngine.sdaiGetEntityExtentBN(Me._modelHandle, entityName.ToUpper)
					memberCount = IfcEngine.sdaiGetMemberCount(extent)
					If memberCount > 0 Then
						Do Until index >= memberCount
							element = 0
							IfcEngine.engiGetAggrElement(extent, index, IfcEngine.sdaiINSTANCE, element)
							' ResolveTable picks the table for the element's actual type, which
							' may differ from currentTable. Null elements are skipped without a
							' warning.
							If element <> 0 AndAlso Not Me.ImportInstance(element, Me.ResolveTable(element)) Then
								ReportWarning("Failed to map: #" & IfcEngine.engiGetInstanceLocalId(element).ToString)
							End If
							index += 1
						Loop
					End If
				End If
				' A progress step is counted for every model table, skipped ones included, so the
				' total matches the count passed to ProgressSectionStarted.
				ReportInformation(Me._nextRowIndex.ToString)
				completed += 1
				RaiseEvent TaskStepsCompleted(completed)
			Next
			Me._attributeAliases.Clear()
		End Sub

		Private Sub LinkReferences()
			Dim completed As Integer
			Dim total As Long
			' One progress step per queued item across both lists.
			total = Me._pendingItems.Count + Me._retryItems.Count
			RaiseEvent ProgressSectionStarted(CInt(total), 40)
			' Retry items carry several seen line numbers and become a single list cell. Lines
			' without a row are dropped, so three seen ids with two imported rows give a list of
			' two references.
			For Each item As CellKeyIndex In Me._retryItems
				Dim references As New ReferenceValueList(item.GetSeenIds.Keys.Count)
				For Each lineNumber As Integer In item.GetSeenIds.Keys
					If Me.RowsByLine.ContainsKey(lineNumber) Then
						Dim reference As New ReferenceValue(Me.RowsByLine(lineNumber).Table.Key, Me.RowsByLine(lineNumber).Key)
						references.Add(reference)
					End If
				Next
				Me._model.Tables.Item(item.GetTableKey).Rows(item.GetRowKey).Cells.Add(item.GetColumnKey, references)
				completed += 1
				RaiseEvent TaskStepsCompleted(completed)
			Next
			' A pending item becomes a single reference cell, and only when its line has a row.
			' Otherwise no cell is added.
			For Each pending As CellKeyIndex In Me._pendingItems
				If Me.RowsByLine.ContainsKey(pending.GetCurrentId) Then
					Dim reference As New ReferenceValue(Me.RowsByLine(pending.GetCurrentId).Table.Key, Me.RowsByLine(pending.GetCurrentId).Key)
					Me._model.Tables.Item(pending.GetTableKey).Rows(pending.GetRowKey).Cells.Add(pending.GetColumnKey, reference)
				End If
				completed += 1
				RaiseEvent TaskStepsCompleted(completed)
			Next
			' Clearing RowsByLine here means references queued after this call cannot be resolved.
			Me._pendingItems.Clear()
			Me._retryItems.Clear()
			Me.RowsByLine.Clear()
		End Sub

		''' <summary>
		''' Relevant instances are only queued, since the main pass imports them. Other instances
		''' are imported now unless IsReferenceCandidate blocks them, and are queued only when that
		''' import succeeds. With addReference False, the import still happens.
		''' </summary>
		Private Sub CollectReference(ByVal sourceRow As Row, ByVal instance As Long, ByVal column As ColumnBase, ByVal addReference As Boolean)
			If Not Me.IsRelevantInstance(instance) Then
				If Me.IsReferenceCandidate(sourceRow, instance) Then Return
				If Me.ImportInstance(instance, Me.ResolveTable(instance)) Then
					If addReference Then
						Dim item As New CellKeyIndex(column.Key, sourceRow.Key, sourceRow.Table.Key)
						item.SetCurrentId(IfcEngine.internalGetP21Line(instance))
						Me._pendingItems.Add(item)
					End If
				End If
				Return
			End If
			If Not addReference Then Return
			Dim pending As New CellKeyIndex(column.Key, sourceRow.Key, sourceRow.Table.Key)
			pending.SetCurrentId(IfcEngine.internalGetP21Line(instance))
			Me._pendingItems.Add(pending)
		End Sub

		''' <summary>
		''' Relevant instances are added to the item's seen-id list. Other instances are imported on
		''' demand, and their line replaces the item's current id instead.
		''' </summary>
		Private Sub CollectReferenceInto(ByVal sourceRow As Row, ByVal instance As Long, ByVal column As ColumnBase, ByRef item As CellKeyIndex, ByVal register As Boolean)
			If Me.IsRelevantInstance(instance) Then
				If register Then
					item.RegisterId(IfcEngine.internalGetP21Line(instance))
				End If
				Return
			End If
			If Me.IsReferenceCandidate(sourceRow, instance) Then Return
			If Me.ImportInstance(instance, Me.ResolveTable(instance)) Then
				If register Then
					item.SetCurrentId(IfcEngine.internalGetP21Line(instance))
				End If
			End If
		End Sub

		''' <summary>
		''' True only when the source row's table has one of the two listed identities and the
		''' referenced instance's table has the third. Callers then neither import nor link that
		''' instance.
		''' </summary>
		Private Function IsReferenceCandidate(ByVal sourceRow As Row, ByVal instance As Long) As Boolean
			If sourceRow.Table.Identities.Contains(CStr(IFC2x3.Identities.GetEntityIdentityKey(StringResources.GetString(41338)))) OrElse sourceRow.Table.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IFCTYPEOBJECT")) Then
				If Me.ResolveTable(instance).Identities.Contains(CStr(IFC2x3.Identities.GetEntityIdentityKey(StringResources.GetString(41444)))) Then Return True
			End If
			Return False
		End Function

		''' <summary>
		''' For a single reference: null or referenced instances give False, person targets give
		''' True, and irrelevant targets in a target-classified table give False. A list gives True
		''' at its first usable element, and an empty list gives False. Any other aggregation type
		''' gives False.
		''' </summary>
		Private Function IsReferencingColumn(ByRef instance As Long, ByVal column As ColumnBase) As Boolean
			Dim element As Long
			Dim aggregate As Long
			Dim memberCount As Long = 0
			Select Case column.AggregationType
				Case AggregationType.Single
					IfcEngine.sdaiGetAttrBN(instance, column.Name, IfcEngine.sdaiINSTANCE, element)
					If element = 0 Then
						Return False
					ElseIf Me.IsReferencedInstance(element) Then
						Return False
					End If
					Dim referencedTable As Table = Me.ResolveTable(element)
					If referencedTable.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IFCPERSON")) Then Return True
					If Not Me.IsRelevantInstance(element) AndAlso Me.HasTargetClassification(referencedTable) Then Return False
					Return True
				Case AggregationType.List
					Dim index As Long = 0
					IfcEngine.sdaiGetAttrBN(instance, column.Name, IfcEngine.sdaiAGGR, aggregate)
					memberCount = IfcEngine.sdaiGetMemberCount(aggregate)
					Do Until index >= memberCount
						IfcEngine.engiGetAggrElement(aggregate, index, IfcEngine.sdaiINSTANCE, element)
						If element <> 0 Then
							If Me.IsRelevantInstance(element) OrElse Not Me.HasTargetClassification(Me.ResolveTable(element)) Then
								If Not Me.IsReferencedInstance(element) Then Return True
							End If
						End If
						index += 1
					Loop
			End Select
			Return False
		End Function

		''' <summary>
		''' Tables without the hierarchy classification always pass. Type object tables need their
		''' RDB_ column to reference something, and other tables need both the TYP_ and ID_ columns
		''' to do so. Column names come from the lookup of the table's source identity name.
		''' </summary>
		Private Function ImportTableAttributes(ByVal instance As Long, ByVal sourceTable As Table) As Boolean
			Dim relatingColumn As ColumnBase
			Dim typeColumn As ColumnBase
			If Not sourceTable.Classifications.Contains(Me._modelHierarchyKey) Then Return True
			If sourceTable.Identities.Contains(IFC2x3.Identities.GetEntityIdentityKey("IFCTYPEOBJECT")) Then
				relatingColumn = sourceTable.Columns(String.Concat("RDB_", Me._relatingLookup(sourceTable.Identities.SourceIdentity.Name)))
				If Me.IsReferencingColumn(instance, relatingColumn) Then Return True
				Return False
			End If
			typeColumn = sourceTable.Columns(String.Concat("TYP_", Me._relatingLookup(sourceTable.Identities.SourceIdentity.Name)))
			Dim idColumn As ColumnBase = sourceTable.Columns(String.Concat("ID_", Me._relatedLookup(sourceTable.Identities.SourceIdentity.Name)))
			If Me.IsReferencingColumn(instance, typeColumn) AndAlso Me.IsReferencingColumn(instance, idColumn) Then Return True
			Return False
		End Function
	End Class
End Namespace
