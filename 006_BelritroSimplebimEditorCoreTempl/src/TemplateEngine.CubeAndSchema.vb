' Applies a template's resources to a cube and its schema items to a model. ApplyToCube runs three
' steps in order: add identification sources, then identities, then identity metadata. Semantic
' identities look up the sources added just before, and metadata is attached to identities that
' already exist. ApplyToModelSchema attaches identities to tables, adds group categories, adds
' template columns tagged with a classification, and attaches identities to existing columns. Each
' step opens its own report group and has its own Try, so a failing step is reported and later
' steps still run. Cube or model events stay suspended throughout and are resumed only if this
' code suspended them.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Constants
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Supplies the configured actions that steer this class: cube and identity metadata actions,
    ''' and the group category action that can make ApplyToModelSchema skip a whole step.
    ''' </summary>
    Private ReadOnly _configTemplate As ConfigTemplate

    ''' <summary>
    ''' Queues commands per step and runs each batch through a fresh CommandEngine. A Nothing cube
    ''' does nothing, and errors inside a step are reported rather than thrown.
    ''' </summary>
    Public Sub ApplyToCube(targetCube As Cube)
        If targetCube Is Nothing Then Return
        ' Captures whether the caller already suspended events, so that Finally only resumes what
        ' this method itself suspended.
        Dim suspendedEvents As Boolean = targetCube.IsSuspendedEvents
        Dim identity As IdentityBase = Nothing
        Dim metadata As TemplateItem.MetadataItem
        Dim templateSectionName = "Resources"
        If Not suspendedEvents Then Call targetCube.SuspendEvents()

        Try
            Dim subSectionName As String

            '  Add Identification Sources

            subSectionName = "Identification Sources"

            ' Each step is wrapped in a report group so its messages and errors are grouped under
            ' the step name.
            Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

            Try
                Dim commands = New List(Of CubeCommandBase)

                Dim addIdentitySource As AddIdentificationSource

                '  Add Identity Sources

                For Each identitySource In GetValidTemplateItems(Of AddIdentitySourceToCube)()
                    ' Sources are added first because the Identities step looks up semantic
                    ' identities' source keys in targetCube.IdentificationSources.
                    addIdentitySource = New AddIdentificationSource(identitySource.IdentitySourceKey, identitySource.Name, identitySource.ReferenceUri, identitySource.ReferenceBaseUri, identitySource.Level)
                    commands.Add(addIdentitySource)
                Next

                ' Exit Try jumps past the engine call to End Try, so EndReportGroup still runs
                ' when the template has no items of this kind.
                If commands.Count = 0 Then Exit Try

                Dim engine As CommandEngine = CommandEngine.Create()
                Call engine.DoCubeCommands(targetCube, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

            End Try

            Call EndReportGroup()

            '  Add Identities

            subSectionName = "Identities"

            Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

            Try
                Dim commands = New List(Of CubeCommandBase)

                Dim addIdentityCommand As AddIdentity
                Dim source As IdentificationSource = Nothing

                For Each item In GetValidTemplateItems(Of AddIdentityToCubeBase)()
                    ' The resolved key is written back onto the template item, so the metadata
                    ' step below resolves an already resolved key.
                    item.IdentityKey = ResolveReference(item.IdentityKey)
                    ' Semantic identities need a source that already exists in the cube. An
                    ' unknown source key is reported for that item and the item is skipped without
                    ' stopping the loop.
                    If item.IsSemanticIdentity Then
                        If Not targetCube.IdentificationSources.TryGetValue(item.IdentitySourceKey, source) Then
                            ReportAppError($"Cannot add the Identity {item.Name} because the Identity Source Key {item.IdentitySourceKey} is invalid", item)
                            Continue For
                        End If
                        addIdentityCommand = New AddIdentity(item.IdentityKey, item.Name, item.Description, source, item.Reference)
                        commands.Add(addIdentityCommand)
                        Continue For
                    End If
                    ' Non-semantic identities are created with key, name and description only,
                    ' with no source or reference.
                    addIdentityCommand = New AddIdentity(item.IdentityKey, item.Name, item.Description)
                    commands.Add(addIdentityCommand)
                Next

                If commands.Count = 0 Then Exit Try

                ' All identities are added in one batch, so they exist before the metadata step
                ' looks them up through targetCube.Identities.
                Call CommandEngine.Create.DoCubeCommands(targetCube, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

            End Try

            Call EndReportGroup()

            '  Add Identity Metadata

            subSectionName = "Identity Metadata"

            Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

            Try
                Dim commands = New List(Of CubeCommandBase)

                Dim addMetadataItem As AddIdentityMetadata
                For Each item In GetValidTemplateItems(Of AddIdentityToCubeBase)()
                    item.IdentityKey = ResolveReference(item.IdentityKey)
                    ' Items whose identity is not found in the cube (the lookup yields Nothing)
                    ' are skipped silently, with no report.
                    identity = targetCube.Identities(item.IdentityKey)
                    If identity Is Nothing Then Continue For

                    ' Each template identity's existing metadata is cleared before the template
                    ' pairs are added. An identity whose template lists no metadata therefore ends
                    ' up with none.
                    commands.Add(New ClearIdentityMetadata(identity))
                    If item.Metadata.Count <= 0 Then Continue For

                    For Each metadata In item.Metadata
                        ' One AddIdentityMetadata command is queued per key/value pair, after that
                        ' identity's clear command, so the batch clears first and then adds.
                        addMetadataItem = New AddIdentityMetadata(identity, metadata.Key, metadata.Value)
                        commands.Add(addMetadataItem)
                    Next
                Next

                ' The clear and add commands run before the loop below, so they do not wipe the
                ' metadata that it sets.
                If commands.Count > 0 Then
                    Dim engine As CommandEngine = CommandEngine.Create()
                    Call engine.DoCubeCommands(targetCube, commands)
                End If

                '  Set Metadata

                Dim target As MetadataTarget
                ' These edits change the metadata collections immediately.
                For Each item In GetValidTemplateItems(Of SetOrRemoveMetadataItem)()
                    ' Only the Cube and Identity targets are handled; items with any other target
                    ' fall through the Select and are ignored.
                    target = item.Target
                    Select Case target
                        Case MetadataTarget.Cube
                            ' Cube metadata is edited directly through SetOrRemoveMetadata, using
                            ' the configured cube metadata action, rather than through a command.
                            Call SetOrRemoveMetadata(item, _configTemplate.CubeMetadataAction, targetCube.Metadata)
                        Case MetadataTarget.Identity
                            ' An identity that cannot be resolved from the key or name skips only
                            ' this item. The shared identity variable is reused here, overwriting
                            ' the one from the loop above.
                            If Not TryGetIdentity(item.TargetKeyOrName, item, targetCube, True, identity) Then Continue For
                            Call SetOrRemoveMetadata(item, _configTemplate.IdentityMetadataAction, identity.Metadata)
                    End Select
                Next

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

            End Try

            Call EndReportGroup()

        Catch ex As Exception

            ' Catches failures outside the per-step blocks, such as in report grouping, so the
            ' Finally block still resumes events.
            ReportError($"Applying template section - {templateSectionName} failed with the following message: {ex.Message}")

        Finally

            If Not suspendedEvents Then
                Call targetCube.ResumeEvents()
            End If

        End Try

    End Sub


    ''' <summary>
    ''' Changes the schema of the model behind targetModelView. It also fills addedColumns, keyed by
    ''' the template's resolved table key or name, with the resolved column keys or names this
    ''' method queued. A Nothing view does nothing.
    ''' </summary>
    Public Sub ApplyToModelSchema(targetModelView As ModelView, addedColumns As Dictionary(Of String, HashSet(Of String)))

        If targetModelView Is Nothing Then Return
        Dim commands As List(Of ModelCommandBase)
        Dim modelTable As Table = Nothing
        Dim column As ColumnBase
        Dim identity As IdentityBase = Nothing
        Dim groupCategory As ClassificationBase
        Dim addColumnCommand As AddColumn
        Dim addColumnClassificationCommand As AddColumnClassification
        Dim addTableIdentityCommand As AddTableIdentity
        Dim addColumnIdentityCommand As AddColumnIdentity
        Dim addClassificationCommand As AddClassification
        Dim addRowGroupCategoryCommand As AddRowGroupCategory
        Dim templateSectionName = "Model Schema"
        Dim subSectionName As String
        Dim modelSuspended As Boolean
        Dim columnHashSet As HashSet(Of String) = Nothing


        ' Same suspend pattern as ApplyToCube: modelSuspended records the caller's state so that
        ' Finally resumes model events only if they were suspended here.
        Dim schemaModel As Model = targetModelView.Model
        If schemaModel.IsSuspendedEvents Then
            modelSuspended = True
        Else
            modelSuspended = False
            Call schemaModel.SuspendEvents(False)
        End If

        Try


            ' Every column added by the properties step below is tagged with this DC:FROMTEMPLATE
            ' classification.
            groupCategory = Classifications.GetClassificationIdentity("DC:FROMTEMPLATE", schemaModel)

            '  Add Identities to Objects

            subSectionName = "Add Identities to Objects"

            Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

            Try
                commands = New List(Of ModelCommandBase)

                For Each item In GetValidTemplateItems(Of AddIdentityToTable)()
                    item.IdentityKeyOrName = ResolveReference(item.IdentityKeyOrName)
                    ' An identity is attached to a table only when both the table and the identity
                    ' resolve; each failed lookup skips the item.
                    If TryFindObjectClassIdentity(item.TableKeyOrName, item, schemaModel, True, modelTable) Then
                        If TryGetIdentity(item.IdentityKeyOrName, item, schemaModel, True, identity) Then
                            addTableIdentityCommand = New AddTableIdentity(modelTable, identity)
                            commands.Add(addTableIdentityCommand)
                        End If
                    End If
                Next

                If commands.Count = 0 Then Exit Try
                Call CommandEngine.Create.DoModelCommands(schemaModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

            End Try

            Call EndReportGroup()

            '  Add Group Categories

            subSectionName = "Add Group Categories"

            ' With the Ignore action no group categories are added or removed, and only the skip
            ' message is reported.
            If _configTemplate.GroupCategoryAction = TemplateItemAction.Ignore Then

                Call StartReportGroup($"Skipping template section - {templateSectionName} / {subSectionName}")

            Else

                Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

                Try
                    commands = New List(Of ModelCommandBase)

                    Dim parentGroupCategory As ClassificationBase

                    For Each item In GetValidTemplateItems(Of AddGroupCategory)()

                        parentGroupCategory = Nothing
                        ' The parent category must already exist among the cube's classifications,
                        ' because the new classification is created under the parent's SourceKey.
                        If Not TryGetClassificationInCube(item.ParentNameOrKey, schemaModel.Cube, parentGroupCategory) Then
                            ReportAppError($"Cannot add group category because the given Parent Group Category was not found: {item.ParentNameOrKey}", item)
                            Continue For
                        End If

                        Select Case _configTemplate.GroupCategoryAction

                            Case TemplateItemAction.Default, TemplateItemAction.AddOrReplace

                                ' The classification is added to the cube at once with its own
                                ' command. The AddRowGroupCategory queued next refers to it only
                                ' by key, and that batch runs after the loop.
                                addClassificationCommand = New AddClassification(item.Key, item.Name, parentGroupCategory.SourceKey)
                                Call CommandEngine.Create.DoCubeCommand(schemaModel.Cube, addClassificationCommand)
                                addRowGroupCategoryCommand = New AddRowGroupCategory(item.Key)
                                commands.Add(addRowGroupCategoryCommand)

                            ' AddIfMissing checks the cube's classifications and the model's group
                            ' categories separately, so either one can be added without the other.
                            Case TemplateItemAction.AddIfMissing

                                If Not schemaModel.Cube.Classifications.Contains(item.Key) Then
                                    addClassificationCommand = New AddClassification(item.Key, item.Name, parentGroupCategory.SourceKey)
                                    Call CommandEngine.Create.DoCubeCommand(schemaModel.Cube, addClassificationCommand)
                                End If
                                If Not schemaModel.GroupCategories.Contains(item.Key) Then
                                    addRowGroupCategoryCommand = New AddRowGroupCategory(item.Key)
                                    commands.Add(addRowGroupCategoryCommand)
                                End If

                            Case TemplateItemAction.Remove

                                ' Remove edits the model's GroupCategories collection directly,
                                ' outside the command batch, and leaves the cube classification in
                                ' place.
                                If schemaModel.GroupCategories.Contains(item.Key) Then schemaModel.GroupCategories.Remove(item.Key)

                        End Select

                    Next

                    If commands.Count = 0 Then Exit Try
                    Dim engine As CommandEngine = CommandEngine.Create()
                    Call engine.DoModelCommands(schemaModel, commands)

                Catch ex As Exception

                    ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

                End Try

                Call EndReportGroup()

            End If

            '  Add Properties to Objects

            subSectionName = "Add Properties to Objects"

            Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

            Try

                commands = New List(Of ModelCommandBase)
                For Each item In GetValidTemplateItems(Of AddColumnToTable)()

                    ' The resolved table key or name is the key later used in addedColumns, so
                    ' callers see the resolved form rather than the template's raw text.
                    item.TableKeyOrName = ResolveReference(item.TableKeyOrName)
                    If TryFindObjectClassIdentity(item.TableKeyOrName, item, schemaModel, False, modelTable) Then

                        item.ColumnKeyOrName = ResolveReference(item.ColumnKeyOrName)
                        If TryGetIdentity(item.ColumnKeyOrName, item, schemaModel, True, identity) Then

                            ' DefineColumnType fills the resolved column type, unit type and
                            ' aggregation type read just below.
                            Call DefineColumnType(identity, item)

                            ' Double columns are created from the unit type and unit symbol; every
                            ' other type is created from the resolved column type.
                            If item.ColumnTypeResolved = ColumnType.Double Then
                                addColumnCommand = New AddColumn(modelTable, identity, item.ColumnUnitTypeResolved, item.ColumnAggregationTypeResolved, item.ColumnUnitSymbol)
                            Else
                                addColumnCommand = New AddColumn(modelTable, identity, item.ColumnTypeResolved, item.ColumnAggregationTypeResolved)
                            End If
                            commands.Add(addColumnCommand)
                            ' Each added column is queued together with its FROMTEMPLATE
                            ' classification, so one item yields two commands in the same batch.
                            addColumnClassificationCommand = New AddColumnClassification(modelTable, identity, groupCategory)
                            commands.Add(addColumnClassificationCommand)

                            ' addedColumns is updated when commands are queued, before the batch
                            ' runs, so the entries exist even if the batch later fails. Tables
                            ' seen for the first time get a new empty set.
                            If Not addedColumns.TryGetValue(item.TableKeyOrName, columnHashSet) Then
                                columnHashSet = New HashSet(Of String)
                                Call addedColumns.Add(item.TableKeyOrName, columnHashSet)
                            End If

                            If Not columnHashSet.Contains(item.ColumnKeyOrName) Then
                                Call columnHashSet.Add(item.ColumnKeyOrName)
                            End If

                        End If

                    End If
                Next

                If commands.Count = 0 Then Exit Try
                Dim engine As CommandEngine = CommandEngine.Create()
                ' All columns and their classifications are added in one batch before the next
                ' step, which looks columns up on the table.
                Call engine.DoModelCommands(schemaModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

            End Try

            Call EndReportGroup()

            '  Add Identities to Properties

            subSectionName = "Add Identities to Properties"

            Call StartReportGroup($"Applying template section - {templateSectionName} / {subSectionName}")

            Try
                commands = New List(Of ModelCommandBase)

                Dim newIdentity As IdentityBase = Nothing, columnIdentity As IdentityBase = Nothing

                For Each item In GetValidTemplateItems(Of AddIdentityToColumn)()

                    item.TableKeyOrName = ResolveReference(item.TableKeyOrName)
                    If TryFindObjectClassIdentity(item.TableKeyOrName, item, schemaModel, True, modelTable) Then

                        item.ExistingColumnKeyOrName = ResolveReference(item.ExistingColumnKeyOrName)
                        ' The column identity is resolved against the table's own columns, and the
                        ' table's Columns collection is then indexed by that identity's key.
                        If TryGetColumnIdentity(item.ExistingColumnKeyOrName, item, modelTable, True, columnIdentity) Then

                            column = modelTable.Columns(columnIdentity.Key)
                            ' A column that cannot be found on the table is reported for that
                            ' item, and the item is skipped.
                            If column Is Nothing Then
                                ReportAppError($"Cannot add identity because {modelTable.Name} does not have the property {item.ExistingColumnKeyOrName}", item)
                                Continue For
                            End If

                            ' The identity to attach is resolved model-wide, unlike the column
                            ' identity, which is resolved on the table.
                            If Not TryGetIdentity(item.IdentityKeyOrName, item, schemaModel, True, newIdentity) Then
                                Continue For
                            End If

                            addColumnIdentityCommand = New AddColumnIdentity(column, newIdentity)
                            commands.Add(addColumnIdentityCommand)
                        End If
                    End If

                Next

                If commands.Count = 0 Then Exit Try
                Dim engine As CommandEngine = CommandEngine.Create()
                Call engine.DoModelCommands(schemaModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {subSectionName} failed with the following message: {ex.Message}")

            End Try

            Call EndReportGroup()

        Catch ex As Exception

            ReportError($"Applying template section - {templateSectionName} failed with the following message: {ex.Message}")

        Finally

            ' Runs even if a step threw past its own handler, so model events are never left
            ' suspended by this method.
            If Not modelSuspended Then Call schemaModel.ResumeEvents()

        End Try

    End Sub


End Class
