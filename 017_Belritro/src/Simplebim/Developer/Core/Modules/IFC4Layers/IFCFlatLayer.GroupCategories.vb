' Builds flat row groups from the rows of tables that carry one inheritance-hierarchy
' classification: each row with references yields one group for each table its referenced rows
' belong to, holding those rows and carrying the row's own cell values as group properties.
' ProcessGroupCategories drives the work. It buckets each row's referenced rows by table and
' resolves a target classification per table pair through GetTargetRowGroupClassification. It then
' names, classifies and fills the group. The _nameIdentity field supplies each group's name and
' marks the column that is not copied as a property.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Core.DataCube.Configuration

Namespace simplebim.Developer.Core.Modules.IFC4Layers
Partial Public NotInheritable Class IFCFlatLayer
  Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration

  ''' <summary>
  ''' Identity read from each source row as its group name; columns carrying it are left out of the
  ''' copied group properties.
  ''' </summary>
  Private _nameIdentity As IdentityBase

  ''' <summary>
  ''' Adds a Boolean column to the table under the flat attribute identity of attributeName, tags it
  ''' with the given classification's key and returns the typed column.
  ''' </summary>
  Private Shared Function GenerateBooleanColumn(table As Table, columnName As String, description As String, attributeName As String, classification As ClassificationBase, model As Model) As BooleanColumn
    Dim identity As SemanticIdentity
    Dim column As BooleanColumn

    identity = IFC4.Identities.GetFlatAttributeIdentityForType(attributeName, model.Cube)
    column = DirectCast(table.Columns.Add(identity, ColumnType.Boolean), BooleanColumn)
    column.Classifications.Add(classification.Key)

    Return column
  End Function

  ''' <summary>
  ''' Tags the column with the classification DC.Classifications.GetExpressMandatoryClassification
  ''' returns for the column's cube; a Nothing column is ignored.
  ''' </summary>
  Private Shared Sub SetGroupPropertyPropertyDefinition(ByVal column As ColumnBase)
    If Not column Is Nothing Then
      Dim classifications As ColumnClassificationCollection = column.Classifications
      Dim cube As Cube = column.Cube
      classifications.Add(DC.Classifications.GetExpressMandatoryClassification(cube))
    End If
  End Sub

  ''' <summary>
  ''' For every qualifying table, turns each row into one or more flat ManualRowGroups, one for each
  ''' referenced table. The group category's ContainsUniqueRows is held False while that table's
  ''' groups are added and set True afterwards.
  ''' </summary>
  Private Sub ProcessGroupCategories(ByVal model As Model)

    Dim groupPropertyIdentity As SemanticIdentity = Nothing
    Dim groupCategoryRoot As ClassificationBase
    Dim groupName As String = String.Empty
    Dim typeColumnKeyIfc2x3 As String = String.Empty
    Dim valueListColumnKeyIfc2x3 As String = Nothing
    Dim fallbackReferenceColumnKey As String
    Dim typeColumnKey As String = String.Empty
    Dim valueListIdentity As IdentityBase
    Dim valueListColumnKey As String
    Dim referenceColumnKey As String
    Dim tableRows As RowCollection = Nothing
    Dim typeNameColumnName As String
    Dim valueList As ReferenceValueList = Nothing
    Dim groupTableClassification As ClassificationBase

    Dim groupClassification As ClassificationBase
    Dim typeName As String = String.Empty
    Dim typeColumn As ColumnBase
    Dim valueListColumn As ColumnBase
    Dim referencedRows As RowCollection
    Dim targetTable As Table
    Dim rowsByTable As Dictionary(Of Table, RowCollection)
    Dim referenceColumn As ColumnBase
    Dim typeNameColumn As ColumnBase = Nothing
    Dim rowGroup As ManualRowGroup
    Dim targetClassification As ClassificationBase = Nothing

    typeNameColumnName = String.Empty
    ' Only tables classified with this classification are scanned below.
    groupTableClassification = model.Cube.Classifications.Item(IFC4.Classifications.GetInheritanceHierarchyKey(CoreContext_idAttr))
    DC.Classifications.AddGroupCategoryClassification(model)
    ' Root of the classification tree that GetTargetRowGroupClassification searches for a matching
    ' source/target pair.
    groupCategoryRoot = IFC4.Classifications.AddToGroupCategoryClassification(model)

    typeNameColumnName = ColumnClassification_ConfigurationTableRowIdentifier

    referenceColumnKey = IFC4.Identities.GetJumpAttributeIdentityKey(CoreContext_approxLoc, CoreContext_approxLat_truncFirst)
    valueListColumnKey = IFC4.Identities.GetJumpAttributeIdentityKey(CoreContext_approxLng, CoreContext_approxLng_truncFirst)
    typeColumnKey = ColumnClassification_ConfigurationTableRowParameter
    fallbackReferenceColumnKey = CoreContext_approxLatLngRad

    ' The IFC2x3 counterpart of the type key is used only for tables that lack the IFC4 reference
    ' column.
    IFC4.Identities.TryGetIFC2x3Key(valueListColumnKey, valueListColumnKeyIfc2x3)
    IFC4.Identities.TryGetIFC2x3Key(typeColumnKey, typeColumnKeyIfc2x3)

    ' Identity under which a row's non-empty reference value list is stored on its group.
    valueListIdentity = IFC4.Identities.GetFlatAttributeIdentity(CoreContext_FacewrapType, model.Cube)

    For Each table As Table In model.Tables

      ' Declared inside the table loop, so the per-target cache below starts empty for each source
      ' table.
      Dim targetClassifications As Dictionary(Of Table, ClassificationBase)
      Dim groupCategory As RowGroupCategory
      Dim groupCategoryClassification As ClassificationBase

      ' Empty tables and tables without the hierarchy classification are skipped entirely.
      If table.Rows.Count > 0 AndAlso table.Classifications.Contains(groupTableClassification) Then

        targetClassifications = New Dictionary(Of Table, ClassificationBase)

        referenceColumn = table.Columns(referenceColumnKey)

        ' Without the IFC4 reference column, both the reference column and the type column switch
        ' to their fallback/IFC2x3 keys; otherwise the IFC4 type key is used.
        If referenceColumn Is Nothing Then
          referenceColumn = table.Columns(fallbackReferenceColumnKey)
          typeColumn = table.Columns(typeColumnKeyIfc2x3)
        Else
          typeColumn = table.Columns(typeColumnKey)
        End If

        typeNameColumn = Nothing

        table.TryGetColumnByName(typeNameColumnName, typeNameColumn)

        groupCategory = Nothing

        For Each row As Row In table.Rows

          ' A row without a readable name still gets a group, named with an empty string.
          If Not row.Helper.TryGetString(_nameIdentity, groupName) Then
            groupName = String.Empty
          End If

          referencedRows = New RowCollection()

          ' Rows with no referenced rows produce no group.
          If row.Helper.TryGetReferencedRows(referenceColumn, referencedRows) Then

            ' Buckets references by owning table, e.g. three referenced rows, two in table A and
            ' one in B, give two entries and thus two groups with the same name.
            rowsByTable = New Dictionary(Of Table, RowCollection)

            For Each referencedRow As Row In referencedRows

              If Not rowsByTable.TryGetValue(referencedRow.Table, tableRows) Then
                tableRows = New RowCollection()
                rowsByTable.Add(referencedRow.Table, tableRows)
              End If
              tableRows.Add(referencedRow)
            Next

            ' More than one target table triggers a warning, but every bucket is still turned into
            ' a group.
            If rowsByTable.Count > 1 Then
              Application.ReportWarning(String.Format(LocIfcFlatLayerIsNotSuitable, groupName))
            End If

            For Each pair As KeyValuePair(Of Table, RowCollection) In rowsByTable

              targetTable = pair.Key

              targetClassification = Nothing
              ' Resolves each target table at most once per source table; a failed lookup is
              ' cached as Nothing so the warning is not repeated and later rows skip that table.
              If Not targetClassifications.TryGetValue(targetTable, targetClassification) Then

                If Not GetTargetRowGroupClassification(table, targetTable, groupCategoryRoot, targetClassification) Then
                  Application.ReportWarning(String.Format(LocIfcFlatLayerCannotDetermineSkirtingType, table.Name, targetTable.Name))
                  targetClassifications.Add(targetTable, Nothing)
                Else
                  targetClassifications.Add(targetTable, targetClassification)
                End If
              End If

              If Not targetClassification Is Nothing Then
                ' The category comes from the first target table that resolves, and is reused for
                ' later target tables of the same source table.
                If groupCategory Is Nothing Then
                  groupCategoryClassification = model.Cube.Classifications.Item(IFC4.Classifications.GetGroupCategoryInstanceKey(targetTable.SourceIdentity.Name))
                  groupCategory = model.GroupCategories.Item(groupCategoryClassification)
                  groupCategory.ContainsUniqueRows = False
                End If
                typeName = String.Empty

                ' A type-name value equal to GeneralStrings.Kuststab (case-insensitive) is
                ' discarded so the type column decides instead.
                If Not typeNameColumn Is Nothing AndAlso row.Helper.TryGetString(typeNameColumn, typeName) AndAlso typeName.Equals(GeneralStrings.Kuststab, StringComparison.OrdinalIgnoreCase) Then
                  typeName = String.Empty
                End If

                ' If no type name remains and a type column exists, its value is used, with blank
                ' or whitespace replaced by CoreKuststykkeTypeLeer; without a type column the name
                ' may stay empty.
                If String.IsNullOrEmpty(typeName) AndAlso Not typeColumn Is Nothing Then
                  row.Helper.TryGetString(typeColumn, typeName)
                  If String.IsNullOrWhiteSpace(typeName) Then
                    typeName = CoreKuststykkeTypeLeer
                  End If
                End If

                ' The group's classification is derived from the target classification, the type
                ' name and the source and target table names.
                groupClassification = CreateSkirtingGroupCategoryClassification(targetClassification, typeName, table.SourceIdentity.Name, targetTable.SourceIdentity.Name, model)

                rowGroup = DirectCast(model.Groups.Add(groupName, RowGroupType.Flat, groupClassification), ManualRowGroup)

                rowGroup.AddRows(pair.Value)

                Dim mappedName As String
                Dim mappedProperties As New Dictionary(Of String, RowGroupProperty)
                mappedName = String.Empty
                ' Collects the group's existing properties marked distinct and mapped to a column
                ' name, keeping the first property per mapped name; string columns without a flat
                ' identity are routed to them below.
                For Each groupProperty As RowGroupProperty In rowGroup.GroupProperties
                  If groupProperty.Definition.Identity.Metadata.Contains(GeneralStrings.distinctMetadataProperty) _
                    AndAlso groupProperty.Definition.Identity.Metadata.TryGetValue(GeneralStrings.mappedToMetadataProperty, mappedName) Then
                    If Not mappedProperties.ContainsKey(mappedName) Then
                      mappedProperties.Add(mappedName, groupProperty)
                    End If
                  End If
                Next

                For Each column As ColumnBase In table.Columns

                  ' Name, type-name and type columns already feed the group's name and
                  ' classification, so they are not copied.
                  If column.Identities.Contains(_nameIdentity) OrElse column Is typeNameColumn OrElse column Is typeColumn Then
                    Continue For
                  End If

                  groupPropertyIdentity = Nothing

                  ' The IFC4 flat identity is tried first, then the IFC2x3 one.
                  If Not TryGetFlatIdentity(column, IFC4.IfcVersion.IFC4, groupPropertyIdentity) Then
                    TryGetFlatIdentity(column, IFC4.IfcVersion.IFC2x3, groupPropertyIdentity)
                  End If

                  If Not groupPropertyIdentity Is Nothing Then
                    ' When setting the value fails, the property is added, with the unit for
                    ' measure columns, and the set is retried.
                    If Not rowGroup.GroupProperties.TrySetValue(groupPropertyIdentity, row.Cells(column).Value) Then
                      If column.ColumnType = ColumnType.MeasureValue Then
                        AddMeasureGroupProperty(rowGroup.GroupProperties, groupPropertyIdentity, DirectCast(column, MeasureValueColumnBase).Unit, column.AggregationType)
                      Else
                        rowGroup.GroupProperties.Add(groupPropertyIdentity, column.ColumnType, column.AggregationType)
                      End If
                      rowGroup.GroupProperties.TrySetValue(groupPropertyIdentity, row.Cells(column).Value)
                    End If
                  Else
                    ' Columns without a flat identity are copied only if they are String columns
                    ' aggregated as First; all others are dropped. A mapped property takes the
                    ' value if one matches the column name, else a new property is keyed by the
                    ' column's source identity.
                    If column.ColumnType = ColumnType.String _
                    AndAlso column.AggregationType = AggregationType.First Then
                      If mappedProperties.ContainsKey(column.Name) Then
                        rowGroup.GroupProperties.TrySetValue(mappedProperties(column.Name).Definition.Identity, row.Cells.Item(column.Key).Value)
                      Else
                        rowGroup.GroupProperties.Add(column.SourceIdentity, column.ColumnType, column.AggregationType)
                        rowGroup.GroupProperties.TrySetValue(column.SourceIdentity, row.Cells.Item(column.Key).Value)
                      End If
                    End If
                  End If

                  ' Runs on every non-skipped column pass, setting the same list each time; an
                  ' empty or unreadable list leaves the property untouched.
                  valueListColumn = table.Columns.Item(valueListColumnKey)

                  If Not valueListColumn Is Nothing AndAlso row.Helper.TryGetReferenceValueList(valueListColumn, valueList) Then
                    If valueList.Count > 0 Then
                      rowGroup.GroupProperties.TrySetValue(valueListIdentity, valueList)
                    End If
                  End If
                Next

              End If
            Next
          End If
        Next

        ' Only tables that produced at least one group reach a category here.
        If Not groupCategory Is Nothing Then
          groupCategory.ContainsUniqueRows = True
        End If

      End If
    Next
  End Sub

  ''' <summary>
  ''' Depth-first, pre-order search of the classification tree, returning the first node whose
  ''' inherited metadata names an identity of the source table and an identity of the target table.
  ''' </summary>
  Private Function GetTargetRowGroupClassification(sourceTable As Table, targetTable As Table, classification As ClassificationBase, ByRef result As ClassificationBase) As Boolean
    Dim targetKey As String
    Dim metadata As MetadataReadonlyCollection
    Dim sourceKey As String

    sourceKey = String.Empty
    targetKey = String.Empty
    metadata = classification.GetInheritedMetadata()

    ' Both keys must be present in the metadata and each must be among the matching table's
    ' identities; a node with only one match is not accepted but its children are still searched.
    If metadata.TryGetValue(CoreContext_IfcExteriorOrInteriorSpace_approxLatLng_identFirst, sourceKey) AndAlso
      sourceTable.Identities.Contains(sourceKey) AndAlso
      metadata.TryGetValue(CoreContext_IfcBuildingStorey_approxLat_truncFirst, targetKey) AndAlso
      targetTable.Identities.Contains(targetKey) Then
      result = classification
      Return True
    End If

    ' Children are tried in order and the first success stops the search; result is left as a
    ' failed attempt set it when nothing matches.
    If classification.HasChildren Then
      For Each child As ClassificationBase In classification.Children
        If GetTargetRowGroupClassification(sourceTable, targetTable, child, result) Then
          Return True
        End If
      Next
    End If

    Return False
  End Function

End Class

End Namespace
