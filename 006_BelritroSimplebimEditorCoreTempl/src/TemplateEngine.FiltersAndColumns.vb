' Helpers for the template engine. They resolve an identity string against the tables a row group
' uses, build include and exclude filter queries on one table, convert measure values between
' units, check that a property is on a table and holds a single value, and reduce filtered rows to
' element rows. TryGetIdentity relies on DoesIdentityApplyToTableViews. The conversion overloads
' with a column or a column type all end in the four-argument form. FilterIncludeExcludeRows
' starts the recursive DC:CONTAINS walk in AddElementsForNonSpatialClosure.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine
	''' <summary>
	''' Resolves in three passes, and the first hit wins. Pass one looks the string up as a key,
	''' with a loose check. Pass two matches by name and requires the identity to be the default of
	''' the column in every table. Pass three matches by name with the loose check. Because pass two
	''' comes before pass three, an identity that is the column default beats another identity with
	''' the same name that merely resolves to a column.
	''' </summary>
	Private Function TryGetIdentity(ByVal currentModelView As ModelView, ByVal valueString As String, ByVal contextRowGroup As RowViewGroup, ByRef identity As IdentityBase) As Boolean
		Dim identity2 As IdentityBase = Nothing
		Dim inScopeTableView As TableView = Nothing
		Dim relevantTableViews As TableViewCollection = Nothing
		' Rule-based groups take their tables from the rule. A rule table that has no in-scope
		' view in the current model view is skipped.
		If contextRowGroup.GroupType = RowGroupType.RuleBased Then
			relevantTableViews = New TableViewCollection()
			Dim groupTables As TableReadOnlyCollection = DirectCast(contextRowGroup.ModelGroup, RuleBasedRowGroup).TablesUsedByRule
			For Each modelTable As Table In groupTables
				If currentModelView.InScopeTables.TryGetTable(modelTable, inScopeTableView) Then
					relevantTableViews.Add(inScopeTableView)
				End If
			Next
		Else
			' Other groups take their tables from their in-scope rows. An empty group leaves the
			' collection as Nothing, so the method returns False.
			Dim rowViews As RowViewReadOnlyCollection = contextRowGroup.InScopeRows
			If rowViews.Count > 0 Then
				relevantTableViews = rowViews.GetApplicableTableViews()
			End If
		End If
		' With no tables to test, the method gives no match and leaves the ByRef identity
		' untouched.
		If relevantTableViews Is Nothing OrElse relevantTableViews.Count = 0 Then
			Return False
		End If
		If currentModelView.Cube.Identities.TryGetValue(valueString, identity2) AndAlso DoesIdentityApplyToTableViews(identity2, relevantTableViews, False) Then
			identity = identity2
			Return True
		End If
		' The name comparison ignores case and culture. In the order the cube enumerates them, the
		' first identity that passes is returned.
		For Each identity2 In currentModelView.Cube.Identities
			If String.Equals(identity2.Name, valueString, StringComparison.InvariantCultureIgnoreCase) AndAlso DoesIdentityApplyToTableViews(identity2, relevantTableViews, True) Then
				identity = identity2
				Return True
			End If
		Next
		For Each identity2 In currentModelView.Cube.Identities
			If String.Equals(identity2.Name, valueString, StringComparison.InvariantCultureIgnoreCase) AndAlso DoesIdentityApplyToTableViews(identity2, relevantTableViews, False) Then
				identity = identity2
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Every table view must resolve the identity to an in-scope column. With exactMatch set, that
	''' column's default identity must also be this identity. For example, with two tables where
	''' only one has the column, the result is False. An empty collection returns True, which is why
	''' the caller rejects empty collections first.
	''' </summary>
	Private Function DoesIdentityApplyToTableViews(ByVal identity As IdentityBase, ByVal tableViews As TableViewCollection, ByVal exactMatch As Boolean) As Boolean
		Dim result As Boolean = True
		Dim matchedColumn As ColumnView = Nothing
		For Each candidateTableView As TableView In tableViews
			If Not candidateTableView.InScopeColumns.TryGetColumn(identity, matchedColumn) Then
				Return False
			End If
			If exactMatch Then
				If Not matchedColumn.DefaultIdentity = identity Then
					Return False
				End If
			End If
		Next
		Return result
	End Function

	''' <summary>
	''' The query combines two items with the query's own semantics: rows of the source table, and a
	''' string comparison on the filter column's source identity. If the query is invalid, the
	''' result is an empty collection and nothing runs. The flag chooses between running over the
	''' whole model and running over the in-scope part of the view.
	''' </summary>
	Private Function GetRowViewsForIncludeFilterItem(ByVal sourceTableView As TableView, ByVal filterColumnView As ColumnView, ByVal filterOperator As StringOperator, ByVal matchCase As Boolean, ByVal filterString As String, ByVal runQueryForWholeModel As Boolean) As RowViewCollection
		Dim result As RowViewCollection
		Dim modelQuery As ModelRowQuery = New ModelRowQuery(sourceTableView.ModelTable.Model)
		Dim tableInstanceQueryItem As TableInstanceQueryItem = New TableInstanceQueryItem(sourceTableView.ModelTable)
		Dim stringValueQueryItem As Query.StringValueQueryItem = New Query.StringValueQueryItem({filterColumnView.ModelColumn.SourceIdentity}, filterOperator, matchCase, filterString)
		modelQuery.AddQueryItem(tableInstanceQueryItem)
		modelQuery.AddQueryItem(stringValueQueryItem)
		If Not modelQuery.IsValid Then
			result = New RowViewCollection()
		ElseIf runQueryForWholeModel Then
			result = sourceTableView.ModelView.RunQuery(modelQuery)
		Else
			result = sourceTableView.ModelView.RunQueryInScope(modelQuery)
		End If
		Return result
	End Function

	Private Function GetRowViewsForExcludeFilterItem(ByVal sourceTableView As TableView, ByVal filterColumnView As ColumnView, ByVal textFilterValue As LogicalType, ByVal runQueryForWholeModel As Boolean) As RowViewCollection
		Dim booleanValueQueryItem As BooleanValueQueryItem
		Dim result As RowViewCollection
		Dim modelQuery As ModelRowQuery = New ModelRowQuery(sourceTableView.ModelTable.Model)
		Dim tableInstanceQueryItem As TableInstanceQueryItem = New TableInstanceQueryItem(sourceTableView.ModelTable)
		modelQuery.AddQueryItem(tableInstanceQueryItem)
		' False selects rows whose value equals False, and True selects rows whose value equals
		' True. Any other logical value selects rows whose value is not equal to True.
		Select Case textFilterValue
			Case LogicalType.False
				booleanValueQueryItem = New BooleanValueQueryItem(filterColumnView.ModelColumn.SourceIdentity, LogicalOperator.EqualsOperator, False)
			Case LogicalType.True
				booleanValueQueryItem = New BooleanValueQueryItem(filterColumnView.ModelColumn.SourceIdentity, LogicalOperator.EqualsOperator, True)
			Case Else
				booleanValueQueryItem = New BooleanValueQueryItem(filterColumnView.ModelColumn.SourceIdentity, LogicalOperator.NotEqualsOperator, True)
		End Select
		modelQuery.AddQueryItem(booleanValueQueryItem)
		If Not modelQuery.IsValid Then
			result = New RowViewCollection()
		ElseIf runQueryForWholeModel Then
			result = sourceTableView.ModelView.RunQuery(modelQuery)
		Else
			result = sourceTableView.ModelView.RunQueryInScope(modelQuery)
		End If
		Return result
	End Function

	''' <summary>
	''' The message is only written to debug output, and an empty or Nothing message is ignored.
	''' Callers go on afterwards.
	''' </summary>
	Private Sub HandleMissingTemplate(ByVal errorMessage As String)
		If Not String.IsNullOrEmpty(errorMessage) Then
			Debug.WriteLine(errorMessage)
		End If
	End Sub

	''' <summary>
	''' The value comes back unchanged when it is Nothing, when the mapping has no entry for the
	''' target's unit type, or when the mapped unit is the target unit. Otherwise the value goes
	''' through ConvertMeasureValue with the mapped unit first and the target unit second. For
	''' example, a length of 1500 with a mapped unit equal to the target stays 1500.
	''' </summary>
	Private Function GetUnitConvertedValue(ByVal measureValue As Double?, ByVal targetUnit As UnitDefinitionBase, ByVal unitTypeUnitMapping As Dictionary(Of UnitType, UnitDefinitionBase)) As Double?
		Dim result As Double? = measureValue
		If result.HasValue AndAlso unitTypeUnitMapping.ContainsKey(targetUnit.UnitType) Then
			Dim mappedUnit As UnitDefinitionBase = unitTypeUnitMapping(targetUnit.UnitType)
			If Not targetUnit = mappedUnit Then
				result = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(result.Value, mappedUnit, targetUnit)
			End If
		End If
		Return result
	End Function

	''' <summary>
	''' Returns Nothing for a missing value, since the local Double? starts empty. The value comes
	''' back unchanged when either unit is missing or the two unit types differ. Only with both
	''' units present and of the same type is it converted, with the default unit as the first unit
	''' argument.
	''' </summary>
	Friend Function GetUnitConvertedValue(ByVal measureValue As Double?, ByVal currentUnit As UnitDefinitionBase, ByVal defaultUnit As UnitDefinitionBase) As Double?
		Dim value As Double?
		If Not measureValue.HasValue Then
			Return value
		End If
		If currentUnit Is Nothing OrElse defaultUnit Is Nothing Then
			Return measureValue
		End If
		If currentUnit.UnitType <> defaultUnit.UnitType Then
			Return measureValue
		End If
		Return Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(measureValue.Value, defaultUnit, currentUnit)
	End Function

	''' <summary>
	''' Only measure columns supply a unit. Every other column passes Nothing. That is safe only
	''' because the four-argument overload checks the column type before it reads the unit's
	''' UnitType, and AndAlso stops there for non-measure types.
	''' </summary>
	Friend Function GetUnitConvertedValue(ByVal measureValue As Double?, ByVal columnDefinition As ColumnBase, ByVal unitTypeUnitMapping As Dictionary(Of UnitType, UnitDefinitionBase)) As Double?
		If TypeOf columnDefinition Is MeasureValueColumnBase Then
			Return GetUnitConvertedValue(measureValue, columnDefinition.ColumnType, DirectCast(columnDefinition, MeasureValueColumnBase).Unit, unitTypeUnitMapping)
		End If
		Return GetUnitConvertedValue(measureValue, columnDefinition.ColumnType, Nothing, unitTypeUnitMapping)
	End Function

	''' <summary>
	''' Conversion needs all three: a value, a MeasureValue column type, and a mapping entry for the
	''' column unit's type. If the mapped unit is the column unit, no conversion happens.
	''' </summary>
	Friend Function GetUnitConvertedValue(ByVal measureValue As Double?, ByVal valueColumnType As ColumnType, ByVal columnUnit As UnitDefinitionBase, ByVal unitTypeUnitMapping As Dictionary(Of UnitType, UnitDefinitionBase)) As Double?
		Dim result As Double? = measureValue
		If result.HasValue AndAlso valueColumnType = ColumnType.MeasureValue AndAlso unitTypeUnitMapping.ContainsKey(columnUnit.UnitType) Then
			Dim mappedUnit As UnitDefinitionBase = unitTypeUnitMapping(columnUnit.UnitType)
			If Not columnUnit = mappedUnit Then
				result = Belritro.Simplebim.Developer.Core.Application.UnitUtility.ConvertMeasureValue(result.Value, mappedUnit, columnUnit)
			End If
		End If
		Return result
	End Function

	''' <summary>
	''' The checks run in this order: the property exists, it is text, and it holds a single value.
	''' The first failure is reported against the template item and gives False. The column is found
	''' but not returned.
	''' </summary>
	Private Function TryFindTextColumn(ByVal sourceTable As Table, ByVal identity As IdentityBase, ByVal templateItem As TemplateItemBase) As Boolean
		Dim foundColumn As ColumnBase = Nothing
		If Not sourceTable.TryGetColumn(identity, foundColumn) Then
			ReportAppError(String.Format("The property {0} was not found on object {1}", identity.Name, sourceTable.Name), templateItem)
			Return False
		End If
		If foundColumn.ColumnType <> ColumnType.String Then
			ReportAppError(String.Format("The property {0} of object {1} is not a text property", foundColumn.Name, sourceTable.Name), templateItem)
			Return False
		End If
		If foundColumn.AggregationType <> AggregationType.Single Then
			ReportAppError(String.Format("The property {0} of object {1} is a list property, must be a single value property", foundColumn.Name, sourceTable.Name), templateItem)
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Same as the text check but for any column type, and the found column is returned through
	''' installCol. installCol can already be set when the single-value check fails, so callers
	''' should trust it only when the result is True.
	''' </summary>
	Private Function TryFindColumn(ByVal sourceTable As Table, ByVal identity As IdentityBase, ByVal templateItem As TemplateItemBase, ByRef installCol As ColumnBase) As Boolean
		If Not sourceTable.TryGetColumn(identity, installCol) Then
			ReportAppError(String.Format("The property {0} was not found on object {1}", identity.Name, sourceTable.Name), templateItem)
			Return False
		End If
		If installCol.AggregationType <> AggregationType.Single Then
			ReportAppError(String.Format("The property {0} of object {1} is a list property, must be a single value property", installCol.Name, sourceTable.Name), templateItem)
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Checks only that the property exists and is single-valued, and reports the first failure
	''' against the template item.
	''' </summary>
	Private Function TryFindSingleValueColumn(ByVal sourceTable As Table, ByVal identity As IdentityBase, ByVal templateItem As TemplateItemBase) As Boolean
		Dim foundColumn As ColumnBase = Nothing
		If Not sourceTable.TryGetColumn(identity, foundColumn) Then
			ReportAppError(String.Format("The property {0} was not found on object {1}", identity.Name, sourceTable.Name), templateItem)
			Return False
		End If
		If foundColumn.AggregationType = AggregationType.Single Then
			Return True
		End If
		ReportAppError(String.Format("The property {0} of object {1} is a list property, must be a single value property", foundColumn.Name, sourceTable.Name), templateItem)
		Return False
	End Function

	''' <summary>
	''' Element rows are kept as they are. Non-spatial container rows are replaced by the in-scope
	''' rows they contain, at any depth. Spatial containers and all other rows are dropped.
	''' </summary>
	Private Function FilterIncludeExcludeRows(ByVal rowViews As RowViewReadOnlyCollection, ByVal engine As IncludeExcludeEngine) As RowViewCollection
		Dim result As RowViewCollection = New RowViewCollection()
		For Each current As RowView In rowViews
			If engine.IsElementRow(current) Then
				result.Add(current)
				Continue For
			End If
			If engine.IsContainerRow(current) AndAlso Not engine.IsSpatialContainerRow(current) Then
				AddElementsForNonSpatialClosure(current, False, engine, result)
			End If
		Next
		Return result
	End Function

	Private Sub AddElementsForNonSpatialClosure(ByVal containerRow As RowView, ByVal calledRecursively As Boolean, ByVal engine As IncludeExcludeEngine, ByVal rowCollection As RowViewCollection)
		Dim rowView2 As RowView = Nothing
		' Without a DC:CONTAINS column among the in-scope columns, the row contributes nothing.
		Dim valueColumn As ColumnView = containerRow.Table.InScopeColumns("DC:CONTAINS")
		If valueColumn Is Nothing Then
			Return
		End If
		Dim containsCell As Cell = containerRow.Cells(valueColumn.Key)
		If Not containsCell.HasValue Then
			Return
		End If
		' The cell holds a list of references. A reference whose row is not in scope is skipped
		' and not walked into.
		For Each current As ReferenceValue In DirectCast(containsCell.Value, ReferenceValueList)
			If Not containerRow.Table.ModelView.TryGetInScopeRow(current, rowView2) Then
				Continue For
			End If
			' At the top level, a row is added only if the container is non-spatial, which
			' FilterIncludeExcludeRows already ensures. Nested rows are added whether or not they
			' are spatial.
			If calledRecursively Then
				rowCollection.Add(rowView2)
			ElseIf Not engine.IsSpatialContainerRow(containerRow) Then
				rowCollection.Add(rowView2)
			End If
			' Each contained row is walked in turn, so rows inside nested containers are collected
			' too, even below spatial containers.
			AddElementsForNonSpatialClosure(rowView2, True, engine, rowCollection)
		Next
	End Sub
End Class
