' Each row of a table becomes a manual row group in the model. Rows it reaches through the
' containment and decomposition columns become members of that group, and rows from relationship
' tables are recorded in a map that points to the current row. Column values are then copied onto
' the group as properties. ProcessGroups fills the caller's rowMap and rowParentRelationships
' dictionaries one source row at a time. AddTraceabilityColumns later walks the groups by
' classification and writes each group's name into its member rows through AddGroupNameColumn. The
' fields below must be set before either routine runs.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3

Partial Public NotInheritable Class FlatLayer
    Implements ILayerModule, Belritro.simplebim.Developer.Core.Progress.IWithProgressReporting, IWithModuleConfiguration

    ''' <summary>
    ''' Model whose groups AddGroupNameColumn walks and whose cube supplies the classifications
    ''' looked up in AddTraceabilityColumns.
    ''' </summary>
    Private targetModel As Model
    ''' <summary>
    ''' Identity read from each row as the group name; the column carrying it is also skipped when
    ''' properties are copied onto the group.
    ''' </summary>
    Private dvguid_id As IdentityBase
    ''' <summary>
    ''' Only IsGroupSourceTable reads this; a table must carry this classification to count as a
    ''' group source.
    ''' </summary>
    Private groupSourceClassification As ClassificationKey
    ''' <summary>
    ''' This table and dvguid_classification decide IsRelationshipTable: a table matches if it is
    ''' this exact instance or carries that classification.
    ''' </summary>
    Private dvguid_table As Table
    Private dvguid_classification As ClassificationKey

    'accumulate either spatial containments, aggregation decompositions and IfcRelAssigntToGroup
    Private Sub ProcessGroups(ByVal o As Table, ByVal x As ClassificationBase, ByVal y As Boolean,
                              ByVal z As Boolean,
                              ByVal rowMap As Dictionary(Of DataModel.CellValues.ReferenceValue, RowGroupBase),
                              ByVal rowParentRelationships As Dictionary(Of DataModel.CellValues.ReferenceValue, DataModel.CellValues.ReferenceValue))
        'groups:
        Dim tmpGroupName As String = String.Empty
        ' Filled by TryGetFlatIdentity for each column and reused across columns and rows, so it
        ' is only meaningful right after a True return.
        Dim ga_classgroup_sid As SemanticIdentity = Nothing
        ' These two stay Nothing unless z is True. The property-copy ElseIf tests z first, so
        ' Nothing never reaches Contains.
        Dim ga_jumpdecomp_id As IdentityBase = Nothing
        Dim ga_jumpdecomp_rminv_id As IdentityBase = Nothing

        'row enumeration
        'accumulate rows per row group

        Dim gamaps As DataModel.CellValues.ReferenceValueList = New DataModel.CellValues.ReferenceValueList()
        ' Both category strings are shared across rows and overwritten by each TryGetString or
        ' TryGetValue call.
        Dim groupClassificationCategory As String = Nothing
        Dim iterationClassificationCategory As String = Nothing

        ' The early exit comes before the classification is bound to the table, so a call with no
        ' classification changes nothing.
        If x Is Nothing Then Exit Sub

        'bind the classification with the table
        o.Classifications.Add(Core.Libraries.DC.Classifications.GetClassificationIdentity("GA_IntendedUsage", o.Cube))

        If z Then
            ga_jumpdecomp_id = o.Cube.Identities("ga:jumpDecomposition")
            ga_jumpdecomp_rminv_id = o.Cube.Identities("ga:jumpDecompositionRemoveInverse")
        End If

        ' ctd is reused for two jump identities; this first one gives the containment column.
        Dim ctd As IdentityBase = Libraries.IFC2x3.Identities.GetJumpAttributeIdentity("ga:classificationContains",
                                                                                       "ga:jumpClassificationContains_ga:padClassificationContains",
                                                                                       "ga:inverseClassificationContains",
                                                                                       o.Model)

        ' The column may be absent (it is tested against Nothing below), in which case rows simply
        ' gain no members from this source.
        Dim ga_spatialcontain_table_of_row As ColumnBase = o.Columns(ctd.Key)

        ctd = Libraries.IFC2x3.Identities.GetJumpAttributeIdentity("ga:aggregationDecomposes",
                                                                                       "ga:jumpAggregationDecompositionProduct_ga:padAggregationDecompositionProduct",
                                                                                       "ga:inverseAggregationDecompositionProduct",
                                                                                       o.Model)

        Dim ga_parent_table_of_row As ColumnBase = o.Columns(ctd.Key)
        Dim ai_classification_key As IdentityBase = Core.Libraries.IFC2x3.Identities.GetJumpAttributeIdentity("ga:classificationToAssignId",
                                                                                       "ga:jumpClassificationPlacement_ga:padClassificationPlacement",
                                                                                       "ga:inverseIAIClassificationPlacement",
                                                                                       o.Model)

        ' Keeps the caller's classification so each row starts from it, even after category
        ' narrowing replaced x for an earlier row.
        Dim lSourceClassification As ClassificationBase = x

        'Accumulate and link all objects with parent columns with their respective table parents
        For Each iRow As Row In o.Rows
            x = lSourceClassification
            ' A row without a name value gets a group with an empty name rather than being
            ' skipped.
            If iRow.Helper.TryGetString(Me.dvguid_id, tmpGroupName) = False Then
                tmpGroupName = String.Empty
            End If

            ' Containment and parent references are merged into one collection; lTmpRows is reused
            ' as the out target of both lookups.
            Dim lTmpColumnValues As New RowCollection
            Dim lTmpRows As RowCollection = Nothing

            If ga_spatialcontain_table_of_row IsNot Nothing Then
                If iRow.Helper.TryGetReferencedRows(ga_spatialcontain_table_of_row, lTmpRows) Then
                    lTmpColumnValues.Merge(lTmpRows)
                End If
            End If

            If ga_parent_table_of_row IsNot Nothing Then
                If iRow.Helper.TryGetReferencedRows(ga_parent_table_of_row, lTmpRows) Then
                    lTmpColumnValues.Merge(lTmpRows)
                End If
            End If

            'row copy
            Dim lTmpRowCollection As New RowCollection

            ' Rows are split by their table. Example: row R references ordinary row A and
            ' relationship row B; A becomes a member of R's group, while B is mapped to R in
            ' rowParentRelationships.
            For Each iTmpRow As Row In lTmpColumnValues
                If IsRelationshipTable(iTmpRow.Table) Then
                    'add relationship to parent list
                    'IMPORTANT: iTmpRow is the null table and within the parent column there is the relationship object
                    If rowParentRelationships.ContainsKey(iTmpRow.Reference) Then
                        'overwrite (should not happen twice)
                        rowParentRelationships(iTmpRow.Reference) = iRow.Reference
                    Else
                        rowParentRelationships.Add(iTmpRow.Reference, iRow.Reference)
                    End If
                Else
                    lTmpRowCollection.Add(iTmpRow)
                End If
            Next

            If z Then
                'default
                'special case - IfcGroup objects classificated by category
                Dim lHasCustomCategory As Boolean = False

                ' Matching is case-insensitive because both sides are compared after ToUpper.
                If iRow.Helper.TryGetString("", groupClassificationCategory) = True Then
                    For Each iClassificationChild As ClassificationBase In x.Children
                        If True = iClassificationChild.Metadata.TryGetValue("", iterationClassificationCategory) _
                            AndAlso groupClassificationCategory.ToUpper = iterationClassificationCategory.ToUpper Then
                            ' x stays narrowed to this child for the rest of this row only;
                            ' each later row starts again from the original classification.
                            x = iClassificationChild
                            lHasCustomCategory = True
                            GoTo lcClassificationLoopEnd
                        End If
                    Next
                End If
lcClassificationLoopEnd:
                ' The second pass finds children created for earlier rows. Example: row 1 with
                ' category "Zone" creates a child tagged "Zone"; row 2 with "zone" matches it here
                ' and reuses it instead of adding another.
                If lHasCustomCategory = False Then
                    If iRow.Helper.TryGetString("", groupClassificationCategory) Then
                        For Each iClassificationCat As ClassificationBase In x.Children
                            If iClassificationCat.Metadata.TryGetValue("ga:categories", iterationClassificationCategory) Then
                                If groupClassificationCategory.ToUpper = iterationClassificationCategory.ToUpper Then
                                    x = iClassificationCat
                                    lHasCustomCategory = True
                                    GoTo lcClassificationCatLoopEnd
                                End If
                            End If
                        Next
lcClassificationCatLoopEnd:
                        If lHasCustomCategory = False Then
                            ' The key is built from the parent's SourceKey and the upper-cased
                            ' category, so case variants of one category yield the same key.
                            Dim lNewCategoryKey As String = Libraries.IFC2x3.Classifications.GetGroupCategoryPredefinedKey(x.SourceKey, groupClassificationCategory.ToUpper())
                            x = o.Cube.Classifications.Add(lNewCategoryKey,
                                                           String.Format("Predefined Category ({0})", groupClassificationCategory),
                                           String.Format("Predefined Category '{0}' manifested in classification set 'category' (not defined by Model Data)", groupClassificationCategory),
                                          Libraries.IFC2x3.Identities.GetIAIIdenitificationSource(o.Model),
                                          x)

                            ' Tagging the new child lets the second pass above find it for later
                            ' rows.
                            x.Metadata.SetItem("ga:categories", groupClassificationCategory)
                        End If
                    Else
                        ' A row with no category string is placed under the existing NOTDEFINED
                        ' child, which is looked up rather than added.
                        x = o.Cube.Classifications(Libraries.IFC2x3.Classifications.GetGroupCategoryPredefinedKey(x.SourceKey, "NOTDEFINED"))
                    End If
                End If
            End If

            'group creation
            'Group properties, not metadata, are added to the group
            Dim lGroup As ManualRowGroup = o.Model.Groups.Add(tmpGroupName, RowGroupType.Manual, x)
            ' Dictionary.Add throws if the same row reference is processed twice, so each source
            ' row must appear once.
            rowMap.Add(iRow.Reference, lGroup)

            lGroup.AddRows(lTmpRowCollection)

            'copy all properties to a group
            For Each columnIterator As ColumnBase In o.Columns
                ' The copy rules work as follows. The name column is skipped. Decomposition
                ' columns are skipped when z is True. Columns with a flat identity are stored
                ' under that identity. Summed measure columns are also stored under their source
                ' identity.
                If columnIterator.Identities.Contains(Me.dvguid_id) = True Then
                    'ignore this
                ElseIf z = True AndAlso (columnIterator.Identities.Contains(ga_jumpdecomp_rminv_id) OrElse columnIterator.Identities.Contains(ga_jumpdecomp_id)) Then
                    'do not add properties to a group if we collapse group hierarchy
                Else
                    ' When the first TrySetValue fails, the property does not exist yet. It is
                    ' added with the column's type, or with its unit for measures, and then set
                    ' again.
                    If TryGetFlatIdentity(columnIterator, ga_classgroup_sid) Then
                        'this is a general attribute property
                        If lGroup.GroupProperties.TrySetValue(ga_classgroup_sid, iRow.Cells(columnIterator).Value) = False Then
                            If columnIterator.ColumnType = Columns.ColumnType.MeasureValue Then
                                lGroup.GroupProperties.Add(ga_classgroup_sid, CType(columnIterator, Columns.MeasureValueColumnBase).Unit, columnIterator.AggregationType)
                            Else
                                lGroup.GroupProperties.Add(ga_classgroup_sid, columnIterator.ColumnType, columnIterator.AggregationType)
                            End If

                            lGroup.GroupProperties.TrySetValue(ga_classgroup_sid, iRow.Cells(columnIterator).Value)
                        Else
                            'BUG-FIX 1676
                            If columnIterator.ColumnType = Columns.ColumnType.MeasureValue AndAlso
                                columnIterator.AggregationType = Core.DataCube.AggregationType.Sum Then
                                ' This runs only after the flat-identity value was set
                                ' successfully. A summed measure is stored a second time under the
                                ' column's source identity, read by that identity's key.
                                lGroup.GroupProperties.Add(columnIterator.SourceIdentity, columnIterator.ColumnType, columnIterator.AggregationType)
                                lGroup.GroupProperties.TrySetValue(columnIterator.SourceIdentity, iRow.Cells(columnIterator.SourceIdentity.Key).Value)
                            End If
                        End If
                    Else
                        'BUG-FIX 1676
                        If columnIterator.ColumnType = Columns.ColumnType.MeasureValue AndAlso columnIterator.AggregationType = Core.DataCube.AggregationType.Sum Then
                            ' A summed measure without a flat identity is still kept on the group
                            ' under its source identity; other columns without one are dropped.
                            lGroup.GroupProperties.Add(columnIterator.SourceIdentity, columnIterator.ColumnType, columnIterator.AggregationType)
                            lGroup.GroupProperties.TrySetValue(columnIterator.SourceIdentity, iRow.Cells(columnIterator.SourceIdentity.Key).Value)
                        End If
                    End If
                End If
            Next

            ' y enables copying the row's classification reference list onto the group.
            If y Then
                ' The column lookup does not depend on the row, so every row yields the same
                ' result.
                Dim iTmp_ga_jumpClassfication_ga_padClassification As ColumnBase = o.Columns(ai_classification_key.Key)

                If iTmp_ga_jumpClassfication_ga_padClassification IsNot Nothing AndAlso
                    iRow.Helper.TryGetReferenceValueList(iTmp_ga_jumpClassfication_ga_padClassification, gamaps) AndAlso
                    gamaps.Count > 0 Then

                    ' Only a non-empty list is stored. gamaps is one instance reused by every
                    ' row's lookup.
                    lGroup.GroupProperties.TrySetValue(ai_classification_key,
                                                   gamaps)
                End If
            End If
        Next

    End Sub

#Region "Helpers"

    ''' <summary>
    ''' Returns True only when the table carries groupSourceClassification and lacks the identity
    ''' tested in both Contains calls. Having that identity returns False even if the classification
    ''' is present.
    ''' </summary>
    Private Function IsGroupSourceTable(o As Table) As Boolean
        If o.Classifications.Contains(groupSourceClassification) = False AndAlso o.Identities.Contains("") = False Then
            Return False
        End If

        If o.Identities.Contains("") Then
            Return False
        End If

        Return True
    End Function

    Private Function IsRelationshipTable(o As Table) As Boolean
        If o Is dvguid_table OrElse o.Classifications.Contains(dvguid_classification) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "ProcessColumns"

    'For flat table creation the column need to be prepared individually.
    Friend Function TryGetFlatIdentity(ByVal o As ColumnBase, ByRef x As SemanticIdentity) As Boolean
        Dim ga_columntarget_property_sid As SemanticIdentity

        ga_columntarget_property_sid = Libraries.IFC2x3.Identities.GetFlatIdentity(o)

        If ga_columntarget_property_sid Is Nothing Then
            Return False
        End If

        x = ga_columntarget_property_sid

        Return True

    End Function

    ''' <summary>
    ''' Four identity and classification pairs are prepared in turn. For each pair, every group
    ''' under that classification writes its name into the identity's column on all its member rows.
    ''' </summary>
    Private Sub AddTraceabilityColumns()
        'Add the IFD data
        Dim traceability_sourceId_id As IdentityBase
        Dim classificationOnSemanticEntity As ClassificationBase

        traceability_sourceId_id = Libraries.DC.Identities.GetIdentity("dc:traceability_sourceId", targetModel)
        ' The metadata is set before AddGroupNameColumn creates columns from this identity.
        traceability_sourceId_id.Metadata.SetItem("dc:traceability_sourceId")
        classificationOnSemanticEntity = targetModel.Cube.Classifications("GA_IntendedUsage")
        AddGroupNameColumn(classificationOnSemanticEntity, traceability_sourceId_id)

        Dim dc_ga_traceability_sourceTable_id As SemanticIdentity
        dc_ga_traceability_sourceTable_id = Libraries.DC.Identities.GetIdentity("dc:ga:traceability_sourceTable", targetModel)
        dc_ga_traceability_sourceTable_id.Metadata.SetItem("dc:ga:traceability_sourceTable")
        ' The same classification is looked up again by key; it is the one used for the first
        ' pair.
        classificationOnSemanticEntity = targetModel.Cube.Classifications("GA_IntendedUsage")
        AddGroupNameColumn(classificationOnSemanticEntity, dc_ga_traceability_sourceTable_id)

        Dim dc_guid_id As SemanticIdentity
        dc_guid_id = Libraries.DC.Identities.GetIdentity("", targetModel)
        dc_guid_id.Metadata.SetItem("dc:guid")
        classificationOnSemanticEntity = targetModel.Cube.Classifications("GA_ModelData")
        AddGroupNameColumn(classificationOnSemanticEntity, dc_guid_id)

        Dim groupProperty_id As SemanticIdentity
        groupProperty_id = Libraries.DC.Identities.GetIdentity("", targetModel)
        groupProperty_id.Metadata.SetItem("")
        classificationOnSemanticEntity = targetModel.Cube.Classifications("")
        AddGroupNameColumn(classificationOnSemanticEntity, groupProperty_id)
    End Sub

#End Region

    ''' <summary>
    ''' The string column is added to a member row's table only when missing. Example: groups G1 and
    ''' G2 both have rows in table T; the first row adds the column and all later rows reuse it.
    ''' Each row then receives its group's name as a cell value.
    ''' </summary>
    Private Sub AddGroupNameColumn(groupClassification As ClassificationBase, groupProperty_id As IdentityBase)
        Dim newProperty_prop As ColumnBase
        Dim groupRow As Row
        ' The loop variable is typed ManualRowGroup, matching the group type created in
        ' ProcessGroups.
        For Each group As ManualRowGroup In targetModel.Groups.GetGroupsByClassification(groupClassification, False)
            For Each groupRow In group.Rows
                If groupRow.Table.Columns.Contains(groupProperty_id.Key) = False Then
                    newProperty_prop = groupRow.Table.Columns.Add(groupProperty_id, Core.DataCube.DataModel.Columns.ColumnType.String)
                Else
                    newProperty_prop = groupRow.Table.Columns(groupProperty_id.Key)
                End If
                groupRow.Cells.Add(newProperty_prop.Key, group.Name)
            Next
        Next
    End Sub

End Class
