' Exports one classified group of rows as an IFC group entity through IfcEngine SDAI calls, taking
' its entity type, predefined value, description and property layout from the classification's
' inherited metadata. WriteRowGroup creates the group instance and writes the properties that go
' straight onto it. It buckets property-set members by set name for WriteFieldPropertySet and
' turns multi-valued references into linked instances. The shared _instanceIds map ties row keys
' to instances already created, so a row reached from several places is created and filled by
' ProcessCell only once. Last, it links referenced objects through assignment entities and gathers
' member rows into one aggregation that points back to the group.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

	'''------------------------------------------------------------------------------------------------
	''' <summary> Writes a group of row views, its properties and its assignments to the IFC model. </summary>
	'''
	''' <param name="rowViewGroup">   Group of row views. </param>
	''' <param name="entityRowviews">   Collection of row views of entities in group. </param>
	''' <param name="applicationObjectsEntityOverride"> [in,out] Object overrides by applicable application class. </param>
	''' <param name="groupObjectsEntityOverride"> [in,out] Entity overrides for group object. </param>
	'''
	''' <returns> True if successful, false otherwise. </returns>
	'''------------------------------------------------------------------------------------------------
	Private Function WriteRowGroup(ByVal rowViewGroup As RowViewGroup, ByVal entityRowviews As RowViewCollection, ByRef applicationObjectsEntityOverride As Dictionary(Of ElementModels.ElementBase, List(Of Long)), ByRef groupObjectsEntityOverride As Dictionary(Of RowView, IdentitySet)) As Boolean

		Dim referencedClassification As MetadataReadonlyCollection = Nothing
		Dim groupObjectGuid As String = String.Empty
		Dim groupObjectDescription As String = String.Empty
		Dim entityName As String = String.Empty
		Dim isLocalReferenceSet As Boolean = False

		' Every metadata key read in this method is resolved against this inherited collection, so
		' a key set on a parent classification applies here too.
		referencedClassification = rowViewGroup.Classification.GetInheritedMetadata()
		referencedClassification.TryGetValue(StringLookup.StringTable.GetString(30258), groupObjectGuid)
		referencedClassification.TryGetValue(StringLookup.StringTable.GetString(30290), groupObjectDescription)

		' When neither value is present, the predefined value falls back to a fixed table string,
		' so the version checks below always have something to move.
		If String.IsNullOrEmpty(groupObjectGuid) AndAlso String.IsNullOrEmpty(groupObjectDescription) Then
			groupObjectGuid = StringLookup.StringTable.GetString(30324)
		End If

		' For each supported version, a classification without the version-specific key has its
		' predefined value demoted to a description, and a fixed table string takes its place;
		' other versions keep both values unchanged.
		Select Case _ifcVersion

			Case IfcVersion.IFC2X3

				If Not referencedClassification.Contains(StringLookup.StringTable.GetString(30348)) Then
					groupObjectDescription = groupObjectGuid
					groupObjectGuid = StringLookup.StringTable.GetString(30392)
				End If

			Case IfcVersion.IFC4

				If Not referencedClassification.Contains(StringLookup.StringTable.GetString(30418)) Then
					groupObjectDescription = groupObjectGuid
					groupObjectGuid = StringLookup.StringTable.GetString(30458)
				End If

		End Select

		' One specific pair of values collapses into a single predefined value with an empty
		' description, which later sends the write through the ElseIf branch instead of the
		' description branch.
		If groupObjectGuid = StringLookup.StringTable.GetString(30484) AndAlso groupObjectDescription = StringLookup.StringTable.GetString(30510) Then
			groupObjectGuid = StringLookup.StringTable.GetString(30534)
			groupObjectDescription = String.Empty
		End If

		' The IFC entity type to instantiate is read from metadata; without it the method warns
		' and returns False before any instance exists in the model.
		If Not referencedClassification.TryGetValue(StringLookup.StringTable.GetString(30558), entityName) Then
			Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(30582))
			Return False
		End If

		Dim groupObjectsIdentifierEntity As Long = 0L

		' A second version-specific key must be present as well; these checks only gate the export
		' and also exit before anything is created.
		Select Case _ifcVersion

			Case IfcVersion.IFC2X3

				If Not referencedClassification.Contains(StringLookup.StringTable.GetString(30706)) Then
					Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(30730))
					Return False
				End If

			Case IfcVersion.IFC4

				If Not referencedClassification.Contains(StringLookup.StringTable.GetString(30838)) Then
					Belritro.simplebim.Developer.Core.Application.ReportWarning(StringLookup.StringTable.GetString(30858))
					Return False
				End If

		End Select

		' The instance is created by entity name, and its name attribute is set from the group's
		' display name.
		groupObjectsIdentifierEntity = IfcEngine.sdaiCreateInstanceBN(_modelHandle, entityName)
		PutStringAttribute(groupObjectsIdentifierEntity, StringLookup.StringTable.GetString(30962), rowViewGroup.Name)

		' Both dictionaries map a property-set name to its member properties in encounter order;
		' the first list feeds parent-level sets, the second group-level sets.
		Dim parentPropertySets As New Dictionary(Of String, List(Of RowGroupProperty))
		Dim groupPropertySets As New Dictionary(Of String, List(Of RowGroupProperty))
		' Set when a property has already written the GlobalId, so that the fallback
		' AssignGlobalId call after the loop does not overwrite it.
		Dim isGlobalIdSet As Boolean = False

		' Convert properties of row.
		For Each groupProperty As RowGroupProperty In rowViewGroup.IncludedProperties()

			Dim identity As IdentityBase = groupProperty.Definition.Identity

			' Non-reference properties that carry the marker key are routed, by a case-insensitive
			' match on their external-reference value, into one of three paths: a direct attribute
			' write, the parent set bucket or the group set bucket. Values that match none of them
			' are ignored, and properties without a resolved value are skipped in every path.
			If groupProperty.Definition.DataType <> ColumnType.Reference AndAlso identity.Metadata.Contains(StringLookup.StringTable.GetString(30974)) Then

				Dim externalReference As String = String.Empty
				If identity.Metadata.TryGetValue(StringLookup.StringTable.GetString(31002), externalReference) Then

					If externalReference.Equals(StringLookup.StringTable.GetString(31018), StringComparison.OrdinalIgnoreCase) Then

						Dim groupName As String = String.Empty
						If identity.Metadata.TryGetValue(StringLookup.StringTable.GetString(31034), groupName) Then
							If groupProperty.HasResolvedValue Then
								WriteGroupProperty(groupName, groupProperty, groupObjectsIdentifierEntity, referencedClassification)
								' Only a string-typed property whose identity is GlobalIdentity
								' counts as supplying the GlobalId.
								If groupProperty.Definition.DataType = ColumnType.String AndAlso identity = GlobalIdentity Then
									isGlobalIdSet = True
								End If
							End If
						End If

					ElseIf externalReference.Equals(StringLookup.StringTable.GetString(31068), StringComparison.OrdinalIgnoreCase) Then

						Dim parentParentSetName As String = String.Empty
						If groupProperty.HasResolvedValue Then
							If identity.Metadata.TryGetValue(StringLookup.StringTable.GetString(31094), parentParentSetName) Then
								' Appends to the existing list for this set name, or starts a new
								' one on first sight.
								If parentPropertySets.ContainsKey(parentParentSetName) Then
									parentPropertySets(parentParentSetName).Add(groupProperty)
								Else
									Dim parentFieldProperyGroup As New List(Of RowGroupProperty)
									parentFieldProperyGroup.Add(groupProperty)
									parentPropertySets.Add(parentParentSetName, parentFieldProperyGroup)
								End If
							End If
						End If

					ElseIf externalReference.Equals(StringLookup.StringTable.GetString(31120), StringComparison.OrdinalIgnoreCase) Then

						Dim psetName As String = String.Empty
						If groupProperty.HasResolvedValue AndAlso identity.Metadata.TryGetValue(StringLookup.StringTable.GetString(31154), psetName) Then
							If groupPropertySets.ContainsKey(psetName) Then
								groupPropertySets(psetName).Add(groupProperty)
							Else
								Dim fieldProperyGroup As New List(Of RowGroupProperty)
								fieldProperyGroup.Add(groupProperty)
								groupPropertySets.Add(psetName, fieldProperyGroup)
							End If
						End If

					End If
				End If

			ElseIf groupProperty.HasValue AndAlso groupProperty.Definition.DataType = ColumnType.Reference AndAlso groupProperty.Definition.AggregationType = AggregationType.Multiple Then

				' Multi-valued reference properties become instance attributes on the group, but
				' only when the metadata path matches the expected value and an attribute name is
				' given.
				Dim objectIdentifierEntity As Long = 0L
				Dim referencedValues As ReferenceValue = Nothing

				referencedValues = CType(groupProperty.Value, ReferenceValue)

				Dim metadataPath As String = String.Empty

				If identity.Metadata.TryGetValue(StringLookup.StringTable.GetString(31196), metadataPath) AndAlso metadataPath = StringLookup.StringTable.GetString(31212) Then

					Dim ifcPropertyNameMetadata As String = String.Empty
					If identity.Metadata.TryGetValue(StringLookup.StringTable.GetString(31228), ifcPropertyNameMetadata) AndAlso groupProperty.HasResolvedValue Then

						' A row already in _instanceIds is reused; otherwise it is created,
						' registered under its key before its cells are processed, and then filled
						' column by column. If the row cannot be resolved, no attribute is
						' written.
						If Not _instanceIds.ContainsKey(referencedValues.RowKey.Value) Then

							Dim targetEntityRow As Row = Nothing

							If _model.Helper.TryGetTableRow(referencedValues, targetEntityRow) Then

								objectIdentifierEntity = CreateIfcInstance(_modelHandle, targetEntityRow)

								_instanceIds.Add(targetEntityRow.KeyValue, objectIdentifierEntity)

								' Add rest of attributes.
								For Each objectColumn As ColumnBase In targetEntityRow.Table.Columns
									ProcessCell(_modelHandle, objectIdentifierEntity, targetEntityRow, objectColumn)
								Next

								IfcEngine.sdaiPutAttrBN(groupObjectsIdentifierEntity, ifcPropertyNameMetadata, IfcEngine.sdaiINSTANCE, objectIdentifierEntity)

							End If

						Else

							IfcEngine.sdaiPutAttrBN(groupObjectsIdentifierEntity, ifcPropertyNameMetadata, IfcEngine.sdaiINSTANCE, _instanceIds(referencedValues.RowKey.Value))

						End If

						' A reference carrying LocalIdentity marks the group as already linked
						' locally, which suppresses the default owner-handle write after the loop.
						If groupProperty.Definition.Identity = LocalIdentity Then

							isLocalReferenceSet = True

						End If

					End If
				End If
			End If

		Next

		If Not isGlobalIdSet Then

			AssignGlobalId(groupObjectsIdentifierEntity)

		End If

		If Not isLocalReferenceSet Then

			IfcEngine.sdaiPutAttrBN(groupObjectsIdentifierEntity, StringLookup.StringTable.GetString(31262), IfcEngine.sdaiINSTANCE, _ownerHandle)

		End If

		' A non-empty description wins: it is written as a string together with a fixed enum
		' value. Otherwise a non-empty predefined value is written as the enum, and when both are
		' empty neither attribute is set.
		If Not String.IsNullOrEmpty(groupObjectDescription) Then

			PutStringAttribute(groupObjectsIdentifierEntity, StringLookup.StringTable.GetString(31290), groupObjectDescription)
			IfcEngine.sdaiPutAttrBN(groupObjectsIdentifierEntity, StringLookup.StringTable.GetString(31316), IfcEngine.sdaiENUM, GetUtf8Address(StringLookup.StringTable.GetString(31348)))

		ElseIf Not String.IsNullOrEmpty(groupObjectGuid) Then

			IfcEngine.sdaiPutAttrBN(groupObjectsIdentifierEntity, StringLookup.StringTable.GetString(31374), IfcEngine.sdaiENUM, GetPackedAddress(groupObjectGuid))

		End If

		' The same variable is passed to both calls, and parent-level sets are written before
		' group-level sets.
		Dim propertySetEntity As Long = 0L

		If parentPropertySets.Count > 0 Then
			WriteFieldPropertySet(groupObjectsIdentifierEntity, parentPropertySets, entityRowviews, propertySetEntity, groupObjectsEntityOverride)
		End If

		If groupPropertySets.Count > 0 Then
			WriteFieldPropertySet(groupObjectsIdentifierEntity, groupPropertySets, entityRowviews, propertySetEntity, groupObjectsEntityOverride)
		End If

		Dim referenceEntityIdentifier As Long = 0L
		' The ReferenceIdentity group property holds a list of references to other rows, and each
		' one that resolves may receive its own assignment to this group.
		Dim referencesProperty As RowGroupProperty = rowViewGroup.ModelGroup.GroupProperties(ReferenceIdentity)

		If referencesProperty IsNot Nothing AndAlso referencesProperty.HasValue Then

			Dim changeParameterReferences As ReferenceValueList = CType(referencesProperty.Value, ReferenceValueList)

			' Look for objects of interest.
			For Each referenceListValue As ReferenceValue In changeParameterReferences

				Dim referencedObject As Row = Nothing

				If _model.Helper.TryGetTableRow(referenceListValue, referencedObject) Then

					Dim tableIdentities As TableIdentityCollection = referencedObject.Table.Identities

					' Select Case True with empty bodies acts as a membership filter: a table with
					' any listed identity falls through to the code after End Select, and any
					' other table moves on to the next reference.
					Select Case True
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31406))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31468))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31520))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31566))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31610))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31646))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31696))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31768))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31826))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31890))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(31946))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(32014))
						Case tableIdentities.Contains(StringLookup.StringTable.GetString(32080))
						Case Else
							Continue For
					End Select

					' A referenced row gets its instance only once. When it is created here, every
					' column except those with the excluded identity is exported into it.
					If Not _instanceIds.TryGetValue(referencedObject.KeyValue, referenceEntityIdentifier) Then

						referenceEntityIdentifier = CreateIfcInstance(_modelHandle, referencedObject)
						_instanceIds.Add(referencedObject.KeyValue, referenceEntityIdentifier)

						' If not done yet, export the referenced product too.
						For Each column As ColumnBase In referencedObject.Table.Columns
							If column.Identities.Contains(StringLookup.StringTable.GetString(32162)) Then
								Continue For
							Else
								ProcessCell(_modelHandle, referenceEntityIdentifier, referencedObject, column)
							End If
						Next

					End If

					' One assignment entity is created per referenced object, each with its own
					' GlobalId, the owner, the referenced instance and a one-element aggregation
					' holding the group, so three matching references give three assignment
					' entities.
					Dim assignmentEntity As Long = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(32238))
					AssignGlobalId(assignmentEntity)
					IfcEngine.sdaiPutAttrBN(assignmentEntity, StringLookup.StringTable.GetString(32290), IfcEngine.sdaiINSTANCE, _ownerHandle)
					IfcEngine.sdaiPutAttrBN(assignmentEntity, StringLookup.StringTable.GetString(32318), IfcEngine.sdaiINSTANCE, referenceEntityIdentifier)
					Dim sdaiVariableGroupAggregation As Long = IfcEngine.sdaiCreateAggrBN(assignmentEntity, StringLookup.StringTable.GetString(32354))
					IfcEngine.sdaiAppend(sdaiVariableGroupAggregation, IfcEngine.sdaiINSTANCE, groupObjectsIdentifierEntity)

				End If
			Next
		End If

		' This single assignment gathers the group's member instances and is created even when no
		' members qualify.
		Dim groupAssignmentEntity As Long = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(32386))
		AssignGlobalId(groupAssignmentEntity)
		Dim groupedObjectsAggregation As Long = IfcEngine.sdaiCreateAggrBN(groupAssignmentEntity, StringLookup.StringTable.GetString(32428))

		For Each entityRowView As RowView In entityRowviews
			' Members with no instance in _instanceIds are left out without a warning; for
			' example, five row views of which three were exported earlier give an aggregation of
			' three, so members must be exported before this call to appear.
			If _instanceIds.ContainsKey(entityRowView.KeyValue) Then
				IfcEngine.sdaiAppend(groupedObjectsAggregation, IfcEngine.sdaiINSTANCE, _instanceIds(entityRowView.KeyValue))
			End If
		Next

		IfcEngine.sdaiPutAttrBN(groupAssignmentEntity, StringLookup.StringTable.GetString(32460), IfcEngine.sdaiINSTANCE, groupObjectsIdentifierEntity)

		' No step after the instance is created returns False, so reaching here means the group
		' and all its links have been written.
		Return True

	End Function

End Class
End Namespace
