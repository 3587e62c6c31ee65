' Applies a template's group definitions and group-related actions to a data-cube model and
' reports whether anything changed. Apply is the entry point. It registers the group
' classifications, then calls DefineGroups and then DefineGroupBasedOnPropertyValues to create or
' replace model groups. After that it adds columns, assigns categories, runs enrichments, sets
' group metadata and sets group cell values, in that order. Groups marked temporary are never
' added to the model; both define methods store them by name in the shared TemporaryGroups
' dictionary instead. Model events are suspended for the run unless they were already suspended.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports DataCubeDataModel = Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports DataCubeDataModelView = Belritro.Simplebim.Developer.Core.DataCube.DataModelView


Partial Public Class TemplateEngine

    ''' <summary>
    ''' Plain group definitions read by DefineGroups; when it is Nothing or empty, that step returns
    ''' an empty list.
    ''' </summary>
    Private DefineGroupItems As List(Of Editor.Core.Template.TemplateItem.DefineGroup)
    ''' <summary>
    ''' Definitions that generate several groups from property values, one group per resolved value
    ''' set. ReadOnly fixes only the reference, not the list contents.
    ''' </summary>
    Private ReadOnly DefineGroupItemsBasedOnPropertyValues As List(Of Editor.Core.Template.TemplateItem.DefineGroupBasedOnPropertyValues)

    ''' <summary>
    ''' Temporary groups keyed by group name. A later definition with the same name overwrites the
    ''' earlier entry. These groups never enter model.Groups, so metadata and cell-value actions
    ''' skip them.
    ''' </summary>
    Private TemporaryGroups As Dictionary(Of String, RowGroupBase)

    ''' <summary>
    ''' Supplies GroupCategoryAction and GroupMetadataAction, which decide whether category columns
    ''' are added and how group metadata is changed.
    ''' </summary>
    Private ReadOnly Config As ConfigTemplate

#Region "Apply"


    ''' <summary>
    ''' Returns True if at least one step changed the model: a group was defined, a column or
    ''' property was added, a category was assigned, a command batch ran, or metadata was set.
    ''' Returns False when every template list is empty or every item fails to resolve.
    ''' </summary>
    Private Function Apply(ByVal unitDefinitions As Dictionary(Of Developer.Core.Units.UnitType, UnitDefinitionBase), ByVal modelView As DataCubeDataModelView.ModelView) As Boolean

        Dim success As Boolean = False

        Dim model = modelView.Model
        ' The prior state is remembered so that the final ResumeEvents runs only when this call
        ' did the suspending. A caller that already suspended events keeps them suspended.
        Dim isSuspendedEvents = model.IsSuspendedEvents
        If isSuspendedEvents Then
        Else
            model.SuspendEvents(False)
        End If

        ' Add all classifications of the Datacube
        Developer.Core.Libraries.DC.Classifications.AddGroupCategoryClassification(model)
        ' Add classifications of IFC4
        Developer.Core.Libraries.IFC4.Classifications.AddToGroupCategoryClassification(model)

        ' If defined groups based on property values are defined the template engine will step by step resolve groups in the dictionary 
        ' TemporaryGroups
        Dim newDefinedGroupItemsBasedOnPropertyValues As List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)
        ' Both definition kinds run on each call: plain DefineGroup items first, then the
        ' property-value definitions.
        newDefinedGroupItemsBasedOnPropertyValues = Me.DefineGroups(unitDefinitions, modelView)
        ' The combined list holds both DefineGroup and DefineGroupBasedOnPropertyValues items.
        ' Only the second kind is used later for category assignment, but any item at all marks
        ' the run as successful.
        newDefinedGroupItemsBasedOnPropertyValues.AddRange(DefineGroupBasedOnPropertyValues(unitDefinitions, modelView))
        ' A non-empty list counts as success even if every definition produced no group, because
        ' each item is added before its group is set up.
        If newDefinedGroupItemsBasedOnPropertyValues.Count > 0 Then
            success = True
        End If


        ' Filled by TryGetOrCreateRowGroupCategory and reused for each column item.
        Dim groupCategory As RowGroupCategory = Nothing
        ' Add columns and properties
        For Each c As Editor.Core.Template.TemplateItem.AddColumnToTable In Me.GetValidTemplateItems(Of TemplateItem.AddColumnToTable)()
            ' if group category defined add a column to all groups of this group category
            If Me.TryGetOrCreateRowGroupCategory(c.TableKeyOrName, model, groupCategory) Then
                ' Add the column to the group category
                If Me.Config.GroupCategoryAction = TemplateItemAction.Ignore Then Continue For

                ' A column that cannot be resolved to an identity is skipped without changing
                ' success.
                Dim columnIdent As IdentityBase = Nothing
                ' This runs only after the Ignore check above, so with Ignore no identity lookup
                ' or creation happens for category columns.
                If Not Me.TryGetIdentity(c.ColumnKeyOrName, c, model, True, columnIdent) Then Continue For
                Me.DefineColumnType(columnIdent, c)
                ' Measure columns need unit information. With a unit symbol, the property is added
                ' only when the symbol resolved to a unit definition; an unresolved symbol drops
                ' the column silently. Without a symbol, the resolved unit type is used instead.
                If c.ColumnTypeResolved = DataCubeDataModel.Columns.ColumnType.MeasureValue Then
                    If Not String.IsNullOrWhiteSpace(c.ColumnUnitSymbol) Then
                        Dim unitDefinition = c.ColumnUnitResolved
                        If unitDefinition IsNot Nothing Then
                            groupCategory.Properties.Add(columnIdent, unitDefinition, c.ColumnAggregationTypeResolved)
                            success = True
                        End If
                    Else
                        ' No symbol was given, so the property is typed only by unit type, leaving
                        ' the concrete unit open.
                        groupCategory.Properties.Add(columnIdent, c.ColumnUnitTypeResolved, c.ColumnAggregationTypeResolved)
                        success = True
                    End If
                Else
                    ' Non-measure columns are added by resolved column type and aggregation type.
                    groupCategory.Properties.Add(columnIdent, c.ColumnTypeResolved, c.ColumnAggregationTypeResolved)
                    success = True
                End If
            Else
                ' The table name is not a group category, so it is looked up as a single group.
                ' Temporary groups are accepted here, unlike in the metadata and cell-value steps,
                ' so they can get group properties.
                Dim rowGroup As RowGroupBase = Nothing
                Dim isTemporaryGroup As Boolean = False
                If Me.TryGetGroupInScope(c.TableKeyOrName, False, unitDefinitions, modelView, rowGroup, isTemporaryGroup) Then
                    Dim columnIdent As IdentityBase = Nothing
                    If Me.TryGetIdentity(c.ColumnKeyOrName, c, model, True, columnIdent) Then
                        Me.DefineColumnType(columnIdent, c)
                        ' The measure and unit logic mirrors the category branch, but properties
                        ' go to this one group's GroupProperties rather than to every group of a
                        ' category.
                        If c.ColumnTypeResolved = DataCubeDataModel.Columns.ColumnType.MeasureValue Then
                            If Not String.IsNullOrWhiteSpace(c.ColumnUnitSymbol) Then
                                Dim unitDefinition = c.ColumnUnitResolved
                                If unitDefinition IsNot Nothing Then
                                    rowGroup.GroupProperties.Add(columnIdent, c.ColumnUnitResolved, c.ColumnAggregationTypeResolved)
                                    success = True
                                End If
                            Else
                                rowGroup.GroupProperties.Add(columnIdent, c.ColumnUnitTypeResolved, c.ColumnAggregationTypeResolved)
                                success = True
                            End If
                        Else
                            rowGroup.GroupProperties.Add(columnIdent, c.ColumnTypeResolved, c.ColumnAggregationTypeResolved)
                            success = True
                        End If
                    End If
                End If
            End If
        Next

        ' Assign groups to group categories
        For Each item As TemplateItem.TemplateItemBase In newDefinedGroupItemsBasedOnPropertyValues
            ' DefineGroup items are filtered out here. Only property-value groups that carry their
            ' own category get an AssignGroupToGroupCategory item built for them, holding a single
            ' group name.
            If TypeOf item Is Editor.Core.Template.TemplateItem.DefineGroupBasedOnPropertyValues Then
                Dim d As TemplateItem.DefineGroupBasedOnPropertyValues = DirectCast(item, TemplateItem.DefineGroupBasedOnPropertyValues)
                If d.HasGroupCategory Then
                    Dim assignItem As New Editor.Core.Template.TemplateItem.AssignGroupToGroupCategory(New List(Of String) From {d.GroupName}, d.GroupCategory)
                    ' The synthesized item goes through the same path as template-defined
                    ' assignments, so lookup failures are handled the same way.
                    If Me.AssignGroupToGroupCategory(assignItem, unitDefinitions, modelView) Then success = True
                End If
            End If
        Next


        ' Explicit assignment items run after the synthesized ones. When both name the same group,
        ' the explicit item runs last.
        For Each item As Editor.Core.Template.TemplateItem.AssignGroupToGroupCategory In Me.GetValidTemplateItems(Of Editor.Core.Template.TemplateItem.AssignGroupToGroupCategory)()
            If Me.AssignGroupToGroupCategory(item, unitDefinitions, modelView) Then success = True
        Next

        ' Enrichments collect commands instead of changing the model directly. The whole batch
        ' then runs in a single DoModelCommands call.
        Dim modelCommands As List(Of ModelCommandBase)
        modelCommands = New List(Of ModelCommandBase)
        For Each enrichmentItem As Editor.Core.Template.TemplateItem.Enrichment In Me.GetValidTemplateItems(Of TemplateItem.Enrichment)()
            Me.RunEnrichment(enrichmentItem, modelCommands, True, modelView, unitDefinitions)
        Next

        ' Enrichments that produce no commands leave success unchanged.
        If modelCommands.Count > 0 Then
            CommandEngine.Create.DoModelCommands(model, modelCommands)
            success = True
        End If

        ' Only items targeting groups are handled here; other metadata targets are ignored by this
        ' method.
        For Each setMetadata As Editor.Core.Template.TemplateItem.SetOrRemoveMetadataItem In Me.GetValidTemplateItems(Of Editor.Core.Template.TemplateItem.SetOrRemoveMetadataItem)()
            Dim target As Editor.Core.Template.TemplateItem.MetadataTarget = setMetadata.Target
            ' Apply Action on Metadata of groups
            If target = Editor.Core.Template.TemplateItem.MetadataTarget.Group Then
                Dim rowGroup As RowGroupBase = Nothing
                Dim isTemporary As Boolean = False
                If TryGetGroupInScope(setMetadata.TargetKeyOrName, False, unitDefinitions, modelView, rowGroup, isTemporary) Then
                    ' A group found only in TemporaryGroups is not part of the model, so its
                    ' metadata is left alone.
                    If isTemporary = False Then
                        ' GroupMetadataAction from the config controls how SetOrRemoveMetadata
                        ' treats each item.
                        Me.SetOrRemoveMetadata(setMetadata, Config.GroupMetadataAction, rowGroup.Metadata)
                        success = True
                    End If
                End If
            End If
        Next

        ' Set cell Value based on string Values
        modelCommands = New List(Of ModelCommandBase)
        ' The list was recreated just above so the enrichment commands, already executed, are not
        ' run a second time.
        For Each item As Editor.Core.Template.TemplateItem.SetCellValuesBasedOnStringValues In Me.GetValidTemplateItems(Of TemplateItem.SetCellValuesBasedOnStringValues)()
            If item.Target = Editor.Core.Template.TemplateItem.SetCellValueTarget.Group Then
                Dim rowGroup As RowGroupBase = Nothing
                Dim isTemporaryGroup As Boolean = False
                If Me.TryGetGroupInScope(item.TargetKeyOrName, False, unitDefinitions, modelView, rowGroup, isTemporaryGroup) Then
                    ' As with metadata, only groups that exist in the model receive cell values.
                    If isTemporaryGroup = False Then
                        SetRowGroupPropertyValue(rowGroup, item.SetColumnKeyOrName, item.SetValue, item, modelCommands, unitDefinitions, modelView)
                    End If
                End If
            End If
        Next

        ' Cell-value items mark success only through this batch. Items that queue no commands
        ' change nothing.
        If modelCommands.Count > 0 Then
            CommandEngine.Create.DoModelCommands(model, modelCommands)
            success = True
        End If


        ' Events are resumed only on the normal return path through this line.
        If Not isSuspendedEvents Then
            model.ResumeEvents()
        End If

        Return success

    End Function

    ''' <summary>
    ''' Returns every generated group item, temporary ones included, so Apply can assign categories
    ''' afterwards. Each generated group creates, replaces or refills a model group, or is stored in
    ''' TemporaryGroups.
    ''' </summary>
    Private Function DefineGroupBasedOnPropertyValues(ByVal unitDefinitions As Dictionary(Of Developer.Core.Units.UnitType, UnitDefinitionBase), ByVal modelView As DataCubeDataModelView.ModelView) As List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)

        ' Returns a new empty list rather than Nothing, because Apply calls AddRange on the
        ' result.
        If DefineGroupItemsBasedOnPropertyValues Is Nothing OrElse DefineGroupItemsBasedOnPropertyValues.Count = 0 Then Return New List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)

        Dim model = modelView.Model
        ' The generic group classification is the default category node. The CSI node is used as a
        ' second place to look for an existing group of the same name.
        Dim groupClassificationChildnode = Developer.Core.Libraries.DC.Classifications.GetClassification("DC:GROUPS:GENERIC", modelView.Cube)
        Dim groupCsiMasterFormatClassificationChildnode = Developer.Core.Libraries.DC.Classifications.GetClassification("DC:GROUPS:CSI", modelView.Cube)

        Dim items As New List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)

        For Each defineGroupItem In DefineGroupItemsBasedOnPropertyValues

            ' A single definition can expand into many group items, for example one group per
            ' distinct property value found in the model.
            Dim defineGroupBasedOnPropertyValuesItems = Me.AutogroupModelByPropertyValues(defineGroupItem, modelView)

            ' "Filtered Groups" are groups solved by criterias
            Dim filteredGroupNames As New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)


            ' filteredGroupNames is recreated for each definition, so duplicate checks apply only
            ' among the groups generated by that one definition.
            For Each definedGroupItem In defineGroupBasedOnPropertyValuesItems

                ' This items will be returned by the function and used later in the apply function for the group application.
                items.Add(definedGroupItem)

                ' The default category node is used unless a category name is found and resolves
                ' in the cube.
                Dim groupCategoryClassificationChildNode = groupClassificationChildnode
                Dim groupCategoryName As String = Nothing
                Dim groupCategoryAction As TemplateItem.AssignGroupToGroupCategory = Nothing
                ' A category set on the generated item takes precedence. Otherwise the first
                ' AssignGroupToGroupCategory item listing this group name, compared
                ' case-insensitively, supplies the category at creation time.
                If definedGroupItem.HasGroupCategory Then
                    groupCategoryName = definedGroupItem.GroupCategory
                Else
                    For Each action As Editor.Core.Template.TemplateItem.AssignGroupToGroupCategory In Me.GetValidTemplateItems(Of TemplateItem.AssignGroupToGroupCategory)()
                        For Each defaultGroupName In action.GroupNames
                            If defaultGroupName.Equals(definedGroupItem.GroupName, StringComparison.CurrentCultureIgnoreCase) Then
                                groupCategoryAction = action
                                groupCategoryName = action.GroupCategoryKeyOrName
                                Exit For
                            End If
                        Next
                        ' Leaves the outer loop at the first matching assignment item; later items
                        ' naming the same group are not consulted here.
                        If groupCategoryName IsNot Nothing Then
                            Exit For
                        End If
                    Next
                End If

                If groupCategoryName IsNot Nothing Then
                    ' On a failed lookup the error is reported and setup continues. The log points
                    ' to the assignment item when the name came from one, and to the definition
                    ' otherwise.
                    If Not TryGetClassificationInCube(groupCategoryName, model.Cube, groupCategoryClassificationChildNode) Then
                        Dim logItem As TemplateItem.TemplateItemBase
                        If groupCategoryAction Is Nothing Then
                            logItem = defineGroupItem
                        Else
                            logItem = groupCategoryAction
                        End If
                        Me.ReportAppError(String.Format("Cannot assign groups to group category, because category cannot be found: {0}", groupCategoryName), logItem)
                    End If
                End If
                Dim group As DataCubeDataModel.RowGroupBase = Nothing
                Dim group2 As DataCubeDataModel.RowGroupBase = Nothing

                ' Get or create Group
                Dim rowGroup As RuleBasedRowGroup = SetupRuleBasedRowGroupForClass(definedGroupItem, unitDefinitions, groupCategoryClassificationChildNode, modelView, True)
                ' TypeOf yields False for Nothing, so this also skips definitions for which no
                ' rule-based group was built.
                If TypeOf rowGroup Is RowGroupBase Then

                    ' if definedGroup is temporary group, add to Dictionary TemporaryGroups
                    If definedGroupItem.IsTemporaryGroup Then
                        ' Same-named temporary groups overwrite each other, so the last one
                        ' generated is kept.
                        If TemporaryGroups.ContainsKey(DirectCast(rowGroup, RowGroupBase).Name) Then
                            TemporaryGroups(DirectCast(rowGroup, RowGroupBase).Name) = DirectCast(rowGroup, RowGroupBase)
                        Else
                            TemporaryGroups.Add(DirectCast(rowGroup, RowGroupBase).Name, DirectCast(rowGroup, RowGroupBase))
                        End If
                    Else

                        ' The first match is searched in the group's own classification and must
                        ' not create a group. A name already handled for this definition skips
                        ' both searches and falls through to adding a new group.
                        If filteredGroupNames.Contains(DirectCast(rowGroup, RowGroupBase).Name) = False AndAlso Me.TryGetOrCreateGroupBasedOnClassification(DirectCast(rowGroup, RowGroupBase).Name, DirectCast(rowGroup, RowGroupBase).Classification, False, model, group) Then
                            ' Group exists in same type:
                            If definedGroupItem.IsRuleBased Then
                                ' A rule-based definition replaces the existing group with the
                                ' generated one after taking over its group properties, so
                                ' properties added earlier survive the replacement.
                                DirectCast(rowGroup, RowGroupBase).CopyGroupProperties(group)
                                model.Groups.Replace(group, DirectCast(rowGroup, RowGroupBase))
                                group2 = DirectCast(rowGroup, RowGroupBase)
                            ElseIf TypeOf group Is ManualRowGroup Then
                                ' set rows of the existing manual group
                                DirectCast(group, ManualRowGroup).SetRows(DirectCast(rowGroup, RowGroupBase).Rows)
                                group2 = group
                            Else
                                ' Create Manual Group with rows and add properties 
                                Dim manualGroup As New ManualRowGroup(DirectCast(rowGroup, RowGroupBase).Name, DirectCast(rowGroup, RowGroupBase).Classification, model)
                                manualGroup.SetRows(DirectCast(rowGroup, RowGroupBase).Rows)
                                DirectCast(manualGroup, RowGroupBase).CopyGroupProperties(group)
                                model.Groups.Replace(group, manualGroup)
                                group2 = manualGroup
                            End If

                        ElseIf filteredGroupNames.Contains(DirectCast(rowGroup, RowGroupBase).Name) = False AndAlso Me.TryGetOrCreateGroupBasedOnClassification(DirectCast(rowGroup, RowGroupBase).Name, groupCsiMasterFormatClassificationChildnode, True, model, group) Then
                            If DirectCast(rowGroup, RowGroupBase).Name <> group.Name Then
                                DirectCast(rowGroup, RowGroupBase).Name = group.Name
                            End If

                            If definedGroupItem.IsRuleBased Then
                                DirectCast(rowGroup, RowGroupBase).CopyGroupProperties(group)
                                model.Groups.Replace(group, DirectCast(rowGroup, RowGroupBase))
                                group2 = DirectCast(rowGroup, RowGroupBase)
                            ElseIf TypeOf group Is ManualRowGroup Then
                                ' set rows of the existing manual group
                                DirectCast(group, ManualRowGroup).SetRows(DirectCast(rowGroup, RowGroupBase).Rows)
                                group2 = group
                            Else
                                ' Create Manual Group with rows and add properties 
                                Dim manualGroup As New ManualRowGroup(DirectCast(rowGroup, RowGroupBase).Name, DirectCast(rowGroup, RowGroupBase).Classification, model)
                                manualGroup.SetRows(DirectCast(rowGroup, RowGroupBase).Rows)
                                DirectCast(manualGroup, RowGroupBase).CopyGroupProperties(group)
                                model.Groups.Replace(group, manualGroup)
                                group2 = manualGroup
                            End If
                        Else
                            ' Create new Group 
                            model.Groups.Add(DirectCast(rowGroup, RowGroupBase))
                            If definedGroupItem.IsRuleBased Then
                                group2 = DirectCast(rowGroup, RowGroupBase)
                            Else
                                group = model.Groups.Add(DirectCast(rowGroup, RowGroupBase).Name, RowGroupType.Manual, DirectCast(rowGroup, RowGroupBase).Classification)
                                DirectCast(group, ManualRowGroup).SetRows(DirectCast(rowGroup, RowGroupBase).Rows)
                                group.ParentGroup = DirectCast(rowGroup, RowGroupBase).ParentGroup
                                group2 = group
                            End If
                        End If

                        ' Records the name so later groups from the same definition with an equal
                        ' name, compared case-insensitively, skip the replace paths.
                        If filteredGroupNames.Contains(DirectCast(rowGroup, RowGroupBase).Name) = False Then
                            filteredGroupNames.Add(DirectCast(rowGroup, RowGroupBase).Name)
                        End If

                        ' The generated group is disposed unless it is the group kept in the
                        ' model, whether it was replaced, copied or added.
                        If TypeOf rowGroup Is RowGroupBase AndAlso rowGroup IsNot group2 Then
                            DirectCast(rowGroup, RowGroupBase).Dispose()
                        End If

                        ' The kept group is passed on only after its final name and content are
                        ' set.
                        If group2 IsNot Nothing Then
                            Me.ApplyRenameAndRedefineActionsForGroupNameAndGuid(group2, modelView)
                        End If

                    End If

                End If

            Next

        Next

        Return items

    End Function

    ''' <summary>
    ''' Mirrors the property-value path for plain definitions: one group per item. The group type
    ''' comes from the item, and the item also supplies an optional GUID and parent. Every item is
    ''' returned, whether or not a group was built.
    ''' </summary>
    Private Function DefineGroups(ByVal unitDefinitions As Dictionary(Of Developer.Core.Units.UnitType, UnitDefinitionBase), ByVal modelView As DataCubeDataModelView.ModelView) As List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)

        If DefineGroupItems Is Nothing OrElse DefineGroupItems.Count = 0 Then Return New List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)

        Dim model = modelView.Model
        Dim groupsGenericChildnode = Developer.Core.Libraries.DC.Classifications.GetClassification("DC:GROUPS:GENERIC", modelView.Cube)
        Dim groupCsiMasterFormatClassificationchildnode = Developer.Core.Libraries.DC.Classifications.GetClassification("DC:GROUPS:CSI", modelView.Cube)

        Dim items As New List(Of Editor.Core.Template.TemplateItem.TemplateItemBase)

        For Each defineGroupItem In DefineGroupItems

            ' This items will be returned by the function and used later in the apply function for the group application.
            items.Add(defineGroupItem)

            Dim groupCategoryClassificationChildNode = groupsGenericChildnode
            Dim group As DataCubeDataModel.RowGroupBase = Nothing


            ' Without a category, or when the category fails to resolve, the generic group node is
            ' used. A failure is reported against the definition and processing continues.
            If defineGroupItem.HasCategoryNameOrKey AndAlso Not Me.TryGetClassificationInCube(defineGroupItem.CategoryNameOrKey, model.Cube, groupCategoryClassificationChildNode) Then
                Me.ReportAppError(String.Format("Cannot assign groups to group category, because category cannot be found: {0}", defineGroupItem.CategoryNameOrKey), defineGroupItem)
            End If

            Dim group2 As DataCubeDataModel.RowGroupBase = Nothing

            ' Get or create Group
            Dim rowGroup As RowGroupBase = CreateRowGroup(defineGroupItem, groupCategoryClassificationChildNode, modelView)
            ' Also filters out Nothing returned by CreateRowGroup, since TypeOf is False for
            ' Nothing.
            If TypeOf rowGroup Is RowGroupBase Then

                ' if definedGroup is temporary group, add to Dictionary TemporaryGroups
                If defineGroupItem.IsTemporary Then
                    ' Temporary groups are stored by name only, and a repeated name replaces the
                    ' earlier entry.
                    If TemporaryGroups.ContainsKey(rowGroup.Name) Then
                        TemporaryGroups(rowGroup.Name) = rowGroup
                    Else
                        TemporaryGroups.Add(rowGroup.Name, rowGroup)
                    End If

                Else

                    ' search for a group with the name of rowGroup
                    If Me.TryGetOrCreateGroupBasedOnClassification(rowGroup.Name, rowGroup.Classification, False, model, group) Then
                        ' Group exists in same type:
                        If defineGroupItem.GroupType = RowGroupType.RuleBased Then
                            rowGroup.CopyGroupProperties(group)
                            model.Groups.Replace(group, rowGroup)
                            group2 = rowGroup
                        ElseIf TypeOf group Is ManualRowGroup Then
                            ' set rows of the existing manual group
                            DirectCast(group, ManualRowGroup).SetRows(rowGroup.Rows)
                            group2 = group
                        Else
                            ' Create Manual Group with rows and add properties 
                            Dim manualGroup = New ManualRowGroup(rowGroup.Name, rowGroup.Classification, model)

                            manualGroup.SetRows(rowGroup.Rows)
                            DirectCast(manualGroup, RowGroupBase).CopyGroupProperties(group)
                            model.Groups.Replace(group, manualGroup)
                            group2 = manualGroup
                        End If

                    ElseIf Me.TryGetOrCreateGroupBasedOnClassification(rowGroup.Name, groupCsiMasterFormatClassificationchildnode, True, model, group) Then
                        ' The DC Group has the same name but is in a different group type. 
                        ' Replace group with new group 
                        If rowGroup.Name <> group.Name Then
                            rowGroup.Name = group.Name
                        End If

                        If defineGroupItem.GroupType = RowGroupType.RuleBased Then
                            rowGroup.CopyGroupProperties(group)
                            model.Groups.Replace(group, rowGroup)
                            group2 = rowGroup
                        ElseIf TypeOf group Is ManualRowGroup Then
                            ' set rows of the existing manual group
                            DirectCast(group, ManualRowGroup).SetRows(rowGroup.Rows)
                            group2 = group
                        Else
                            ' Create Manual Group with rows and add properties 
                            Dim manualGroup = New ManualRowGroup(rowGroup.Name, rowGroup.Classification, model)
                            manualGroup.SetRows(rowGroup.Rows)
                            DirectCast(manualGroup, RowGroupBase).CopyGroupProperties(group)
                            model.Groups.Replace(group, manualGroup)
                            group2 = manualGroup
                        End If
                    Else
                        ' Create new Group 
                        model.Groups.Add(rowGroup)
                        ' For other than rule-based types, the kept group is a separate manual group with
                        ' the same name, the generated rows and the generated parent.
                        If defineGroupItem.GroupType = RowGroupType.RuleBased Then
                            group2 = rowGroup
                        Else
                            group = model.Groups.Add(rowGroup.Name, RowGroupType.Manual, rowGroup.Classification)
                            DirectCast(group, ManualRowGroup).SetRows(rowGroup.Rows)
                            group.ParentGroup = rowGroup.ParentGroup
                            group2 = group
                        End If
                    End If

                    ' Disposes the generated group whenever another group was kept, as in the
                    ' manual-copy case after a fresh add.
                    If TypeOf rowGroup Is RowGroupBase AndAlso rowGroup IsNot group2 Then
                        rowGroup.Dispose()
                    End If

                    ' The GUID and parent are set on the kept group, after any replace, so they
                    ' end up on the group actually in the model.
                    If defineGroupItem.HasGuid Then
                        group2.Guid = defineGroupItem.Guid
                    End If
                    ' Parent assignment is resolved by parent name and parent category against the
                    ' model.
                    Me.SetParentGroup(group2, defineGroupItem.ParentName, defineGroupItem.ParentCategoryNameOrKey, modelView.Model)

                    If group2 IsNot Nothing Then
                        Me.ApplyRenameAndRedefineActionsForGroupNameAndGuid(group2, modelView)
                    End If

                End If

            End If
        Next

        ' The returned list feeds Apply's success check; its DefineGroup items are skipped during
        ' category assignment.
        Return items


    End Function


    ''' <summary>
    ''' Written from its two callers, which set the kept group's name, GUID and parent first. No
    ''' template section, item or ConfigTemplate setting defines a rename or redefine action for
    ''' groups, so there is none to apply yet.
    ''' </summary>
    Private Sub ApplyRenameAndRedefineActionsForGroupNameAndGuid(ByVal group As RowGroupBase, ByVal modelView As DataCubeDataModelView.ModelView)
    End Sub

#End Region


End Class
