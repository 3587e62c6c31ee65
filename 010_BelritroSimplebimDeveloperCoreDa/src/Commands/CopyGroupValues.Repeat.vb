' Fills a target column from row groups: each row takes the name of its enclosing group of the
' reference classification, or one of that group's properties. The candidate groups are gathered
' first. Each of ActualRows is then matched to one group, and the value is optionally filtered by
' a regular expression. The value is written only when its data type and aggregation type fit the
' column. Replaced and newly filled rows are collected so that SetCellValues undo commands can
' restore them after CreateUndo.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports System.Text.RegularExpressions

Namespace Commands

	Public NotInheritable Class CopyGroupValues
		Inherits CopyValuesBase

#Region "Fields"
#End Region

#Region "Constructors"
		Public Sub New(table As Table,
					   rows As IEnumerable(Of Row),
					   propertyIdentityFrom As Identification.IdentityBase,
					   columnIdentityTo As Identification.IdentityBase,
					   refGroupClassification As Identification.ClassificationBase,
					   refGroupParentClassification As Identification.ClassificationBase,
					   refGroupParentName As String,
					   copyEmptyValues As Boolean,
					   overwriteNonEmptyValues As Boolean,
					   regularExpression As String)

			MyBase.New(table, rows, columnIdentityTo, copyEmptyValues, overwriteNonEmptyValues, regularExpression)

			m_PropertyIdentityFrom = propertyIdentityFrom
			m_RefGroupClassification = refGroupClassification
			m_RefGroupParentClassification = refGroupParentClassification
			m_RefGroupParentName = refGroupParentName

		End Sub
#End Region

#Region "Interface"
		Public ReadOnly Property PropertyIdentityFrom As Identification.IdentityBase
			Get
				Return m_PropertyIdentityFrom
			End Get
		End Property
		Private m_PropertyIdentityFrom As Identification.IdentityBase

		Public ReadOnly Property RefGroupClassification As Identification.ClassificationBase
			Get
				Return m_RefGroupClassification
			End Get
		End Property
		Private m_RefGroupClassification As Identification.ClassificationBase

		Public ReadOnly Property RefGroupParentClassification As Identification.ClassificationBase
			Get
				Return m_RefGroupParentClassification
			End Get
		End Property
		Private m_RefGroupParentClassification As Identification.ClassificationBase


		Public ReadOnly Property RefGroupParentName As String
			Get
				Return m_RefGroupParentName
			End Get
		End Property
		Private m_RefGroupParentName As String

		Friend Function DoExecute(args As ExecuteArgs) As Boolean
			Dim newValueRows As RowCollection = Nothing
			Dim rowGroups = New RowGroupCollection()
			Dim foundGroups As RowGroupReadOnlyCollection

			' With no parent name, the candidates are every group of the reference classification
			' plus all their descendants. With a name, only the descendants of the matching parent
			' groups are merged, not the parents themselves.
			If String.IsNullOrEmpty(Me.RefGroupParentName) Then
				foundGroups = DirectCast(Me.Model.Groups, ModelRowGroupCollection).GetGroupsByClassification(Me.RefGroupClassification, False)
				rowGroups.Merge(foundGroups)
			Else
				foundGroups = DirectCast(Me.Model.Groups, ModelRowGroupCollection).GetGroupsByClassificationAndName(Me.RefGroupParentClassification, Me.RefGroupParentName, False)
			End If

			For Each g In foundGroups
				rowGroups.Merge(g.ChildGroupsRecursive)
			Next

			'Nichts zu tun
			If rowGroups.Count = 0 Then
				' No candidate groups means the command returns True before PrepareExecute, so no
				' undo is created.
				Return True
			End If

			Me.PrepareExecute(args)

			Dim setValueCommand As SetCellValues
			Dim oldValueRows = New Dictionary(Of CellValueBase, RowCollection)()

			' Suche Gruppe ausgehend von Zeile
			For Each row In Me.ActualRows

				Dim cellValue As CellValueBase
				Dim cell As Cell
				Dim newValue As CellValueBase = Nothing
				Dim groupFound As RowGroupBase = Nothing

				' The first group in collection order that holds the row locally wins. That group
				' must either carry the reference classification itself or have an ancestor that
				' does; TryGetAncestorGroup writes that ancestor into groupFound.
				For Each rowGroup In rowGroups
					If rowGroup.HasLocalRows AndAlso rowGroup.LocalRows.Contains(row) Then
						If rowGroup.HasClassification AndAlso (rowGroup.Classification = Me.RefGroupClassification) Then
							groupFound = rowGroup
							Exit For
						ElseIf rowGroup.TryGetAncestorGroup(Me.RefGroupClassification, groupFound) Then
							Exit For
						End If
					End If
				Next

				If groupFound IsNot Nothing Then
					cell = row.Cells(Me.ColumnTo.Key)

					If cell.HasNonEmptyValue Then
						cellValue = cell.Value
					Else
						cellValue = Nothing
					End If

					' A cell holding an empty value counts as empty here, so it is always eligible
					' for filling.
					If (Me.OverwriteNonEmptyValues OrElse (cellValue Is Nothing)) Then

						newValue = Nothing
						' Without a source property, the group's name becomes the value; a group
						' lacking the property yields Nothing.
						If Me.PropertyIdentityFrom Is Nothing Then
							newValue = New StringValue(groupFound.Name)
						Else
							Dim groupProperty = groupFound.GroupProperties(Me.PropertyIdentityFrom)

							If groupProperty IsNot Nothing Then
								newValue = groupProperty.Value
							End If
						End If

						' Groups.Count includes the whole match as group 0. For "Level 03", the
						' pattern "\d+" gives "03" from the whole match, and "L\w+ (\d+)" gives
						' "03" from capture 1. Patterns with two or more captures, or no match,
						' discard the value.
						If (newValue IsNot Nothing) AndAlso Me.HasRegularExpression AndAlso (TypeOf newValue Is StringValue) Then
							Dim convAsString = DirectCast(newValue, StringValue).Value
							Dim matches = Regex.Match(convAsString, Me.RegularExpression)

							If matches.Success Then
								If matches.Groups.Count = 1 Then
									newValue = New StringValue(matches.Value)
								ElseIf matches.Groups.Count = 2 Then
									newValue = New StringValue(matches.Groups(1).Value)
								Else
									newValue = Nothing
								End If
							Else
								newValue = Nothing
							End If
						End If

						' A discarded or missing value clears the target only when CopyEmptyValues
						' is set and the cell had content; otherwise the row is left untouched.
						If newValue Is Nothing Then

							' Wert loeschen
							If (cellValue IsNot Nothing) AndAlso Me.CopyEmptyValues Then
								row.Cells.Remove(Me.ColumnTo.Key)

								' Rows are bucketed by their previous value so that one
								' SetCellValues per distinct old value can restore them all.
								If Not oldValueRows.ContainsKey(cellValue) Then
									oldValueRows.Add(cellValue, New RowCollection())
								End If

								oldValueRows(cellValue).Add(row)
							End If
						Else
							' Values whose type does not fit the column are skipped silently,
							' without any undo entry.
							If (Me.ColumnTo.ColumnType = newValue.DataType) AndAlso (Me.ColumnTo.AggregationType = newValue.AggregationType) Then
								row.Cells.Add(Me.ColumnTo.Key, newValue)
								If cellValue Is Nothing Then
									If newValueRows Is Nothing Then
										newValueRows = New RowCollection()
									End If
									newValueRows.Add(row)
								Else
									If Not oldValueRows.ContainsKey(cellValue) Then
										oldValueRows.Add(cellValue, New RowCollection())
									End If
									oldValueRows(cellValue).Add(row)
								End If
							End If
						End If
					End If
				End If
			Next

			' The undo commands are added only after every row is processed. Each one rewrites a
			' bucket of rows with its recorded old value.
			Me.CreateUndo()

			For Each oldValue In oldValueRows
				setValueCommand = New SetCellValues(Me.ColumnTo, oldValue.Value, oldValue.Key)
				Me.AddUndoCommand(setValueCommand)
			Next

			If newValueRows IsNot Nothing Then
				' Rows that were empty before are reset to Nothing by a single command.
				setValueCommand = New SetCellValues(Me.ColumnTo, newValueRows, DirectCast(Nothing, CellValueBase))
				Me.AddUndoCommand(setValueCommand)
			End If

			' Success is reported even when no row was changed.
			Return True
		End Function


#End Region

	End Class

End Namespace
