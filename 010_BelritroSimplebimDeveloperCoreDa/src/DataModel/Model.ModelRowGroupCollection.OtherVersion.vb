Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel

	''' <summary>
	''' Holds every row group of one model, indexed by instance id and, as a second index, by
	''' classification key. Groups with no classification are filed under ClassificationKey(0),
	''' which is also the key GetUnclassifiedGroups reads. Both indexes must be updated together
	''' when groups are registered or unregistered.
	''' </summary>
	Public Class ModelRowGroupCollection
		Implements IEnumerable(Of RowGroupBase)

		''' <summary>
		''' Reads one group record. The fields must be read in exactly this order: cube index, guid,
		''' name, classification, stream index, external flag, optional identity metadata, metadata
		''' collection, a type tag with its type-specific body, optional property definitions and
		''' optional property values. Skipping any read would misalign every record that follows.
		''' </summary>
		Friend Sub DeserializeRowGroup(ByVal sr As StreamSectionReader, preserveGuids As Boolean, ByVal deserialized_to_index_translation As Dictionary(Of RowGroupBase, Integer))
			Dim newGroup As RowGroupBase = Nothing
			Dim CubeLink As Cube = _Model.Cube

			'(completed) row group: cube reference
			Dim cubeRowGroupIndex As Integer = sr.ReadInt32()

			'row group: guid
			Dim serializedGuid As String = sr.ReadGuid

			'row group: name
			Dim name As String = sr.ReadString

			'row cube link
			Dim cubeClassification As ClassificationBase = CubeLink.DeserializeClassification(sr, preserveGuids)

			'(completed) row group:  stream index for row
			Dim deserialized_index As Integer = sr.ReadInt32()

			'is external
			Dim is_external As Boolean = sr.ReadBoolean

			'metadata
			Dim metadata As New IdentityCollection()
			' The metadata block is present only when this flag is true. The count that follows is
			' how many identities to read, and a count of 0 reads none.
			If sr.ReadBoolean Then
				Dim metadataCount As Integer = sr.ReadInt32()
				For i As Integer = 1 To metadataCount
					Dim mii As IdentityBase = CubeLink.DeserializeIdentity(sr, preserveGuids)
					metadata.Add(mii)
				Next
			End If

			sr.PeekTag()

			'metadata collection
			Dim mdc As New MetadataCollection(sr, False)

			'row group type end tag
			Select Case CType(sr.PeekTag(), Cube.SerializationTags)
				Case Cube.SerializationTags.ManualRowGroup
					'row group type geading tag
					sr.AcceptTag()

					'create new manual row group
					newGroup = New ManualRowGroup(Me, name, cubeClassification, Me._Model)

					'rows
					Dim rowCount As Integer = sr.ReadInteger()
					' A manual group stores its row count followed by that many serialized rows,
					' which are added in a single call.
					Dim rows As New Query.RowCollection()
					For i As Integer = 1 To rowCount
						rows.Add(CubeLink.DeserializeRow(sr, preserveGuids, Me._Model))
					Next
					CType(newGroup, ManualRowGroup).AddRows(rows)
				Case Cube.SerializationTags.RuleBasedRowGroup
					'row group type geading tag
					sr.AcceptTag(Cube.SerializationTags.RuleBasedRowGroup.ToString)

					'create new rule based row group
					newGroup = New RuleBasedRowGroup(Me, name, cubeClassification, Me._Model)

					'query
					Dim query_components As New List(Of Tuple(Of Boolean, ModelRowQuery))
					Dim negated_bool_components_exist As Boolean = False
					Dim positive_bool_components_exist As Boolean = False

					Dim querycomponents_count As Integer = sr.ReadInteger()

					Dim query_component_negation As Boolean
					Dim query_component_instance As ModelRowQuery

					' The negation flag of the first component is read but never counted. Only the
					' flags of the second and later components decide the branch logic.
					For qo As Integer = 1 To querycomponents_count
						query_component_negation = sr.ReadBoolean()

						'second component will establish truth about the bool subcategory
						If qo > 1 Then
							If query_component_negation = True Then
								negated_bool_components_exist = True
							Else
								positive_bool_components_exist = True
							End If
						End If

						'query component
						query_component_instance = New ModelRowQuery(sr, preserveGuids, Me._Model)

						query_components.Add(New Tuple(Of Boolean, ModelRowQuery)(query_component_negation, query_component_instance))
					Next

					'set query based on settings
					If querycomponents_count = 1 Then
						CType(newGroup, RuleBasedRowGroup).Rule = query_components.First.Item2
					Else
						'the querybrancholgoic settings as with a second query are only relevant if not all prior queries were of the same bool subcategory
						'however those cases can safely be made to conform to the subsequent element from the list
						Dim qbl As QueryBranchLogic

						' Worked examples, listing each component's negation flag: flags (any,
						' True, True) give AND, and (any, False, False) give OR. A mixed list such
						' as (any, True, False) takes the second component's flag, Item(1), so it
						' gives AND.
						If negated_bool_components_exist And (Not positive_bool_components_exist) Then
							qbl = QueryBranchLogic.AND
						ElseIf (Not negated_bool_components_exist) And positive_bool_components_exist Then
							qbl = QueryBranchLogic.OR
						Else
							' Item(1) is the second component, because the list is zero-based.
							If query_components.Item(1).Item1 Then
								qbl = QueryBranchLogic.AND
							Else
								qbl = QueryBranchLogic.OR
							End If
						End If

						' Every component, the first one included, is added to the branch in
						' stream order. The negation flags are used only to choose the branch
						' logic.
						CType(newGroup, RuleBasedRowGroup).Rule = New ModelRowQueryBranch(qbl, Me._Model)

						For Each qci As Tuple(Of Boolean, ModelRowQuery) In query_components
							CType(CType(newGroup, RuleBasedRowGroup).Rule, ModelRowQueryBranch).AddQueryItem(qci.Item2)
						Next
					End If

				' In this format a single rule follows the group tag. That rule is either a leaf
				' query or a branch, and the peeked tag decides which.
				Case Cube.SerializationTags.RuleBasedRowGroupRule
					'row group type geading tag
					sr.AcceptTag(Cube.SerializationTags.RuleBasedRowGroup.ToString)

					'create new rule based row group
					newGroup = New RuleBasedRowGroup(Me, name, cubeClassification, Me._Model)
					Select Case CType(sr.PeekTag, Cube.SerializationTags)
						Case Cube.SerializationTags.RuleBasedRowQuery
							'leaf
							sr.AcceptTag(Cube.SerializationTags.RuleBasedRowQuery.ToString)

							CType(newGroup, RuleBasedRowGroup).Rule = New ModelRowQuery(sr, preserveGuids, Me._Model)
						Case Cube.SerializationTags.RuleBasedRowQueryBranch
							'root

							sr.AcceptTag(Cube.SerializationTags.RuleBasedRowQueryBranch.ToString)

							CType(newGroup, RuleBasedRowGroup).Rule = New ModelRowQueryBranch(sr, preserveGuids, Me._Model)
						Case Else
							sr.ReportUnexpectedTag("Unexpected token:" & CType(sr.PeekTag, Cube.SerializationTags).ToString)
					End Select
				Case Cube.SerializationTags.ContainerRowGroups
					'row group type geading tag
					sr.AcceptTag(Cube.SerializationTags.ContainerRowGroups.ToString)

					'create new container row group
					newGroup = New ContainerRowGroup(Me, name, cubeClassification, Me._Model)
				Case Cube.SerializationTags.UngroupedRowGroup
					'row group type geading tag
					sr.AcceptTag(Cube.SerializationTags.UngroupedRowGroup.ToString)

					'create new container row group
					newGroup = New UngroupedRowGroup(Me, name, cubeClassification)
				Case Else
					' For an unknown type tag the reader skips ahead and newGroup stays Nothing.
					' The remaining sections are still read, so the stream stays aligned.
					sr.SyncTo()
			End Select

			' An index of -1 means the group has no stream index to record for later translation.
			If deserialized_index <> -1 AndAlso newGroup IsNot Nothing Then
				deserialized_to_index_translation.Add(newGroup, deserialized_index)
			End If

			' The serialized guid and metadata are restored before the cube mapping and the
			' registration, so both of those use the restored instance id.
			If newGroup IsNot Nothing Then
				newGroup.RestoreFromSerialization(mdc, serializedGuid, metadata, is_external)
				'The old row group collection does not cover this case because on beforehand it does not know the guid
				CubeLink.MapRowGroup(cubeRowGroupIndex, newGroup.RowGroupInstanceId)

				Me.InternalRegisterRowGroup(newGroup)
			End If

			'row group propertydefinitions
			If sr.ReadBoolean Then
				Dim objectCount As Integer = sr.ReadInt32()
				' Definitions are read even when no group was created, so the stream position
				' stays correct. They are then discarded.
				For i As Integer = 1 To objectCount
					Dim prd As New RowGroupPropertyDefinition(sr, preserveGuids, CubeLink)
					If newGroup IsNot Nothing Then
						newGroup.GroupProperties.Add(prd)
					End If
				Next
			End If

			'GroupPropertyCollection
			If sr.ReadBoolean Then
				Dim objectCount As Integer = sr.ReadInt32()
				For i As Integer = 1 To objectCount
					Dim gpekey As IdentityBase = CubeLink.DeserializeIdentity(sr, preserveGuids)
					Dim existingProperty As RowGroupProperty = newGroup.GroupProperties(gpekey)
					Dim existingDefinitionValid As Boolean
					Dim gpvalue As CellValueBase

					Dim gpDataType As ColumnType
					Dim gpAggregationType As AggregationType

					' With no existing property for the key, the data type and aggregation chosen
					' here only decide how to read the value. The value is then discarded, because
					' existingDefinitionValid is False.
					If existingProperty Is Nothing Then
						'no property, then deserialize with settings merely from key

						existingDefinitionValid = False
						Select Case gpekey.SourceKey
							'note: only data type and aggregation mode really matter as these are the only ones that will be merged into a cellvalue
							Case Model.RowGroupPropertyDefinitionCollection.XCoordinate.SourceKey
								gpDataType = ColumnType.String
								gpAggregationType = AggregationType.Single
							Case Model.RowGroupPropertyDefinitionCollection.YCoordinate.SourceKey
								gpDataType = ColumnType.String
								gpAggregationType = AggregationType.Single
							Case Model.RowGroupPropertyDefinitionCollection.ZCoordinate.SourceKey
								gpDataType = ColumnType.String
								gpAggregationType = AggregationType.Single
							Case Model.RowGroupPropertyDefinitionCollection.PaintKey.SourceKey
								gpDataType = ColumnType.Reference
								gpAggregationType = AggregationType.List
							Case Model.RowGroupPropertyDefinitionCollection.ThresholdKey.SourceKey
								gpDataType = ColumnType.Reference
								gpAggregationType = AggregationType.Single
							' An unknown key is read as a single string so the stream can move
							' past it, and a warning is reported.
							Case Else
								Application.ReportWarning("Serialized group property value cannot be matched to known properties because:" & gpekey.ToString & " is an unknown groupingproperty.")

								gpDataType = ColumnType.String
								gpAggregationType = AggregationType.Single
						End Select
					Else
						'existing property, then try to deserialize to current property's value (so that a copy does not have to be returned if indeed valid)

						existingDefinitionValid = True
						gpDataType = existingProperty.Definition.DataType
						gpAggregationType = existingProperty.Definition.AggregationType
					End If

					' The value is always read, whether or not it is kept, so the next record
					' starts at the right place.
					gpvalue = CellValueBase.Deserialize(sr, gpDataType, gpAggregationType, False)

					If newGroup IsNot Nothing Then
						If existingDefinitionValid Then
							newGroup.GroupProperties.TrySetValue(gpekey, gpvalue)
						End If
					End If
				Next
			End If
		End Sub

End Class

End Namespace
