Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Units

Public Class FlattenHelper


	''' <summary>
	''' Transfers the data values of a column from the old to the new non creator layer table.
	''' </summary>
	Friend Shared Sub TransferColumnValue(oldtable As DataModel.Table, identityname As String, oldrow As DataModel.Row, newtable As DataModel.Table, tablecolumnname As String, newrow As DataModel.Row)

		Dim oldcolumn As DataModel.ColumnBase
		Dim newcolumn As DataModel.ColumnBase
		' No column is created here: when the identity name is missing or either column is
		' absent, the call does nothing.
		If identityname IsNot Nothing Then
			oldcolumn = oldtable.Columns(identityname)
			If oldcolumn IsNot Nothing Then
				newcolumn = newtable.Columns(tablecolumnname)
				If newcolumn IsNot Nothing Then
					' The flat identity is added to the new column before any value is copied,
					' so the column can be matched by that identity later.
					Dim newidentity = Identities.GetFlatIdentity(oldcolumn)
					If newidentity IsNot Nothing Then
						newcolumn.Identities.Add(newidentity)
					End If
					Dim oldcell = oldrow.Cells(oldcolumn.Key)
					' Only active cells are copied; otherwise the new row gets no cell for
					' this column.
					If oldcell.Status = CellStatus.Active Then newrow.Cells.Add(newcolumn.Key, oldcell.Value)
					' The unit override is copied only when the old measure column has one.
					' The new column is then assumed to be a MeasureValueColumn too.
					If oldcolumn.ColumnType = DataModel.Columns.ColumnType.MeasureValue AndAlso CType(oldcolumn, DataModel.Columns.MeasureValueColumn).HasUnitOverride Then CType(newcolumn, DataModel.Columns.MeasureValueColumn).SetUnitOverride(CType(oldcolumn, DataModel.Columns.MeasureValueColumn).Unit)

				End If
			End If

		End If
	End Sub

	''' <summary>
	''' Creates a new flat classification reference column.
	''' </summary>
	Friend Shared Sub SetupFlatClassificationReference(model As DataModel.Model, table As DataModel.Table, targettable As DataModel.Table, entityname As String, entitytype As String, attributename As String, attributetype As String, propertysetname As String, classificationreference As String, classificationcodevalue As String)
		Dim identity As DataCube.Identification.SemanticIdentity
		Dim typeidentity As DataCube.Identification.SemanticIdentity
		Dim newcolumn As DataModel.ColumnBase
		' Both identities are built up front so the instance identity can be preferred and the
		' type identity used as a fallback.
		identity = Identities.GetFlatClassificationReferenceIdentity(entityname, entitytype, attributename, attributetype, propertysetname, classificationcodevalue, classificationreference, model)
		typeidentity = Identities.GetFlatClassificationReferenceIdentityForType(entityname, entitytype, attributename, attributetype, propertysetname, classificationcodevalue, classificationreference, model)

		If table.Columns.Contains(identity.Key) Then
			newcolumn = targettable.Columns.Add(identity, DataModel.Columns.ColumnType.String)
		ElseIf table.Columns.Contains(typeidentity.Key) Then
			newcolumn = targettable.Columns.Add(typeidentity, DataModel.Columns.ColumnType.String)
		End If

	End Sub

	''' <summary>
	''' Sets up a flat material.
	''' </summary>
	Friend Shared Sub SetupFlatMaterial(model As DataModel.Model, table As DataModel.Table, targettable As DataModel.Table, entityname As String, entitytype As String, attributename As String)
		Dim identity As DataCube.Identification.SemanticIdentity
		Dim typeidentity As DataCube.Identification.SemanticIdentity
		Dim newcolumn As DataModel.ColumnBase
		identity = Identities.GetFlatMaterialIdentity(entityname, entitytype, attributename, model)
		typeidentity = Identities.GetFlatMaterialIdentityForType(entityname, entitytype, attributename, model)

		' As for classifications, the instance material wins over the type material, and no
		' column is added when neither exists.
		If table.Columns.Contains(identity.Key) Then
			newcolumn = targettable.Columns.Add(identity, DataModel.Columns.ColumnType.String)
		ElseIf table.Columns.Contains(typeidentity.Key) Then
			newcolumn = targettable.Columns.Add(typeidentity, DataModel.Columns.ColumnType.String)
		End If
	End Sub


	''' <summary>
	''' Transfer the core column values from the creator into the current core layer tables.
	''' </summary>
	Friend Shared Sub TransferValue(table As DataModel.Table, column As DataModel.ColumnBase, row As DataModel.Row, targettable As DataModel.Table, targetrow As DataModel.Row)
		Dim targetcolumn As DataModel.ColumnBase
		targetcolumn = Nothing

		' first check if we have a column for his column
		Dim targetcolumnidentity As DataCube.Identification.SemanticIdentity = Identities.GetFlatIdentity(column)
		' transfer as is next
		If targettable.Columns.Contains(targetcolumnidentity.Key) Then
			targetcolumn = targettable.Columns(targetcolumnidentity.Key)
		Else
			Select Case column.ColumnType
				' Reference columns get no target column here.
				Case DataModel.Columns.ColumnType.Reference
					' references are not transferred as values
				Case DataModel.Columns.ColumnType.Boolean
					' The new column keeps the source aggregation type, so totals behave the
					' same in the flat table.
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.Boolean, column.AggregationType)
				Case DataModel.Columns.ColumnType.String
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.String, column.AggregationType)
				Case DataModel.Columns.ColumnType.MeasureValue
					' The measure column keeps the source unit type, so copied values stay in
					' the same unit.
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DirectCast(column, DataModel.Columns.MeasureValueColumnBase).UnitType, column.AggregationType)
				Case DataModel.Columns.ColumnType.ReferencedBy
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.ReferencedBy, column.AggregationType)
				Case DataModel.Columns.ColumnType.Integer
					targetcolumn = targettable.Columns.Add(targetcolumnidentity, DataModel.Columns.ColumnType.Integer, column.AggregationType)
			End Select
		End If

		' transfer all values by copying them ( they are all only 1 never multiples)
		Dim cell = row.Cells(column.Key)
		If targetcolumn IsNot Nothing AndAlso cell.Status = CellStatus.Active Then
			targetrow.Cells.Add(targetcolumn.Key, cell.Value)
		End If
	End Sub

	''' <summary> 
	''' Transfers the reference and the reverse reference.
	''' </summary>
	''' <param name="refervalue">the identity of the column on the referenced rows that receives the reverse reference</param>
	''' <param name="refer">the identity we cull the reference from</param>
	Friend Shared Sub TransferReference(ByRef table As DataModel.Table, ByRef row As DataModel.Row, ByRef targettable As DataModel.Table, ByRef targetrow As DataModel.Row, ByRef model As DataModel.Model, ByRef refervalue As DataCube.Identification.SemanticIdentity, ByRef refer As DataCube.Identification.SemanticIdentity)
		' transfer the key as is and add the target values to the reverse side

		Dim targetcolumn As DataModel.ColumnBase
		' the reference column of the source table
		targetcolumn = CType(table.Columns(refer.Key), DataModel.Columns.ReferencedByColumn)
		' The refer column must be a ReferencedByColumn, or the cast above throws; when the
		' source table has no such column, nothing is reversed.
		If targetcolumn Is Nothing Then
			Exit Sub
		End If

		' get values from reference 
		Dim targetrowkeys = CType(row.Cells(targetcolumn.Key).Value, DataModel.CellValues.ReferenceValueList)
		' An empty reference cell yields no list, so the row has nothing to reverse and no
		' referenced row is touched.
		If targetrowkeys Is Nothing Then Exit Sub

		' we simply reverse the reference on the referenced rows
		Dim targetcell As DataModel.Cell
		For Each referencevalue As DataModel.CellValues.ReferenceValue In targetrowkeys
			Dim targettablerow = model.Helper.GetTableRow(referencevalue)
			' Referenced rows that no longer resolve, or whose table lacks the refervalue
			' column, are skipped, so one stale reference does not stop the rest.
			If targettablerow Is Nothing Then Continue For
			Dim targettablecolumn = targettablerow.Table.Columns(refervalue.Key)
			If targettablecolumn Is Nothing Then Continue For
			targetcell = targettablerow.Cells(targettablecolumn.Key)

			' The target row is appended to the referenced row's existing list, keeping
			' earlier reverse references. The list is then written back into the same cell.
			Dim targetcellvalue As DataModel.CellValues.ReferenceValueList = targetcell.Value
			If targetcellvalue Is Nothing Then targetcellvalue = New DataModel.CellValues.ReferenceValueList()
			targetcellvalue.Add(targettable.Key, targetrow.Key)
			targettablerow.Cells.Add(targettablecolumn.Key, targetcellvalue)
		Next

	End Sub


	''' <summary>
	''' Looks up the IFC entity type of a column from its identities.
	''' </summary>
	Friend Shared Function GetIFCEntityTypeForIdentity(ByVal column As ColumnBase, ByVal model As DataModel.Model) As String
		For Each identity As Identification.IdentityBase In column.Identities
			' The IAI source takes precedence: when a column carries identities from both
			' sources, the IAI source key is returned.
			If CType(identity, DataCube.Identification.SemanticIdentity).Source.SourceKey = Identities.GetIAIIdenitificationSource(model).SourceKey Then
				Return identity.SourceKey
			End If
		Next

		' Only columns without an IAI identity fall back to the Belritro source.
		For Each identity As Identification.IdentityBase In column.Identities
			If CType(identity, DataCube.Identification.SemanticIdentity).Source.SourceKey = Libraries.DC.Identities.GetBelritroIdenitificationSource(model).SourceKey Then
				Return identity.SourceKey
			End If
		Next


		' Nothing means no identity of either source was found, and callers get no entity
		' type.
		Return Nothing
	End Function


End Class
