' Applies a template's unit and model-data settings to a model. ApplyModelUnits replaces units
' that differ from the template and writes their symbols into the first PROJECT row.
' ApplyToModelData runs a fixed sequence of subsections: swap, then trim, find-and-replace and
' set-values before copy, then copy, then the same three after copy together with enrichment, and
' finally move and rotate. Each subsection collects commands from valid template items and runs
' them through CommandEngine in its own report group, so an exception ends only that subsection.
' Both methods suspend model events only when a caller has not already done so, and resume them
' only in that case.
Imports System.IO
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Model
Imports Belritro.Simplebim.Developer.Core.DataCube.ModelItem
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine

    ''' <summary>
    ''' Returns True when at least one template unit was set on the model. The comparison uses
    ''' IsNot, which is reference identity. For example, if the model's Length unit is a different
    ''' object from the template's Length definition, SetUnit runs even when the two describe the
    ''' same unit.
    ''' </summary>
    Public Function ApplyModelUnits(ByVal targetModel As Developer.Core.DataCube.DataModel.Model, ByVal modelUnits As Dictionary(Of UnitType, UnitDefinitionBase)) As Boolean

        ' Stays False when modelUnits is empty or when every template unit is already the same
        ' instance held by the model.
        Dim wasModified = False

        ' Records whether a caller had already suspended events, so the Finally block resumes only
        ' a suspension made here and leaves an outer caller's suspension in place.
        Dim wasEventSuspended As Boolean
        If targetModel.IsSuspendedEvents Then
            wasEventSuspended = True
        Else
            wasEventSuspended = False
            targetModel.SuspendEvents(False)
        End If

        ' Opened before the Try so that the Finally block always closes it, even on error.
        StartReportGroup($"Applying template section - Model Units")

        Try

            '' Modify project units

            ' Get first PROJECT row
            Dim tableProject = targetModel.Tables("DC:PROJECT")
            ' Stays Nothing when the PROJECT table is missing or has no rows. Units are then still
            ' set on the model, but no symbol is written anywhere.
            Dim projectRow As Developer.Core.DataCube.DataModel.Row = Nothing
            If tableProject IsNot Nothing AndAlso tableProject.Rows.Count > 0 Then
                projectRow = tableProject.Rows.First()
            End If

            Dim unitColumnIdentity As String
            Dim unitColumn As Developer.Core.DataCube.DataModel.ColumnBase = Nothing

            For Each unitType In modelUnits

                Dim currentModelUnit = targetModel.Units.GetUnit(unitType.Key)
                If currentModelUnit IsNot unitType.Value Then
                    targetModel.Units.SetUnit(unitType.Value)
                    If projectRow IsNot Nothing Then
                        ' The column key comes from the unit type. If the PROJECT table has no
                        ' such column, the model unit still changes and no cell is written.
                        unitColumnIdentity = Identities.GetFlatUnitIdentityKey(unitType.Key)
                        If tableProject.TryGetColumn(unitColumnIdentity, unitColumn) Then
                            projectRow.Cells.Add(unitColumn.Key, unitType.Value.UnitSymbol)
                        End If
                    End If
                    ' Set whether or not the project row was updated, because the model's unit set
                    ' has changed either way.
                    wasModified = True
                End If

            Next

        Catch ex As Exception

            ' An exception stops the loop. Units set before it stay set, and the method returns
            ' the flag as it stood at that point.
            ReportError($"Applying template section - Model Units failed with the following message: {ex.Message}")

        Finally

            EndReportGroup()

            ' Resume events
            If wasEventSuspended = False Then
                targetModel.ResumeEvents()
            End If

        End Try

        ' Reached after the Finally block, so events are already resumed when the caller gets the
        ' result.
        Return wasModified

    End Function

    ''' <summary>
    ''' Each subsection runs its commands before the next one builds its own, so later subsections
    ''' read the values that earlier ones produced. For example, after-copy trim rules see the
    ''' copied values. The trim, find-replace and set-values item lists are walked twice, with
    ''' BeforeOrAfter telling each handler which pass is running.
    ''' </summary>
    Public Sub ApplyToModelData(ByVal targetModelView As ModelView, ByVal templateUnits As Dictionary(Of UnitType, Developer.Core.Units.UnitDefinitionBase))

        Dim templateSectionName = "Model Data"

        ' Read outside any Try, so a failure here reaches the caller before events are suspended
        ' or any report group is opened.
        Dim targetModel = targetModelView.Model

        Dim wasEventSuspended As Boolean
        If targetModel.IsSuspendedEvents Then
            wasEventSuspended = True
        Else
            wasEventSuspended = False
            targetModel.SuspendEvents(False)
        End If

        Try

            Dim templateSubsectionName As String

            ' Shared by all swap items and overwritten by each table lookup. A skipped item can
            ' leave a previous item's table here, which is harmless because the item is skipped.
            Dim targetTable As Developer.Core.DataCube.DataModel.Table = Nothing

            '' SwapColumns
            templateSubsectionName = "Swap Property Values"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                ' Reused for every swap item and reassigned by each successful lookup.
                Dim targetColumnIdentity1 As Developer.Core.DataCube.Identification.IdentityBase = Nothing
                Dim targetColumnIdentity2 As Developer.Core.DataCube.Identification.IdentityBase = Nothing

                Dim templateItemSwapColumns As TemplateItem.SwapColumns
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                Dim command As ModelCommandBase
                ' Yields one SwapColumns command for each item whose table and both columns
                ' resolve. A failed table lookup skips the item without writing a message here.
                For Each templateItemSwapColumns In GetValidTemplateItems(Of TemplateItem.SwapColumns)()

                    ' Get target table
                    If TryFindObjectClassIdentity(templateItemSwapColumns.TableKeyOrName,
                                         templateItemSwapColumns, targetModel,
                                         True, targetTable) = False Then
                        Continue For
                    End If

                    ' Get target column 1
                    If TryGetColumnIdentity(templateItemSwapColumns.ColumnKeyOrName1,
                                        templateItemSwapColumns, targetTable,
                                          False, targetColumnIdentity1) = False Then
                        ' The item is passed along so the error message can be traced to the
                        ' template entry that caused it.
                        ReportAppError($"Unknown identity for Property1: {templateItemSwapColumns.ColumnKeyOrName1}", templateItemSwapColumns)
                        Continue For
                    End If

                    ' Get target column 2
                    If TryGetColumnIdentity(templateItemSwapColumns.ColumnKeyOrName2,
                                          templateItemSwapColumns, targetTable,
                                          False, targetColumnIdentity2) = False Then
                        ReportAppError($"Unknown identity for Property2: {templateItemSwapColumns.ColumnKeyOrName2}", templateItemSwapColumns)
                        Continue For
                    End If

                    command = New Developer.Core.DataCube.Commands.SwapColumns(targetTable, targetColumnIdentity1, targetColumnIdentity2)
                    commands.Add(command)

                Next

                ' All swaps run in one batch after the loop, and only if the whole list was built
                ' without an exception. An empty list is still passed.
                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' TrimStringCellValues - Before copy
            templateSubsectionName = "Trim Text Property Values (before copy)"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim templateItemTrimStringCellValues As TemplateItem.TrimStringCellValues
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                For Each templateItemTrimStringCellValues In GetValidTemplateItems(Of TemplateItem.TrimStringCellValues)()
                    ' The before-copy pass over trim rules, so leading and trailing text is
                    ' cleaned before values are copied.
                    ApplyTrimRule(templateItemTrimStringCellValues, BeforeOrAfter.Before, commands, targetModelView, templateUnits)
                Next

                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' FindAndReplaceStringCellValues - Before copy
            templateSubsectionName = "Find and Replace Text Property Values (before copy)"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim templateItemFindAndReplace As TemplateItem.FindAndReplaceStringCellValues
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                For Each templateItemFindAndReplace In GetValidTemplateItems(Of TemplateItem.FindAndReplaceStringCellValues)()
                    ' The before-copy find-and-replace pass. It runs after trimming because the
                    ' trim commands have already been executed.
                    ApplyFindAndReplaceRule(templateItemFindAndReplace, BeforeOrAfter.Before, commands, targetModelView, templateUnits)
                Next

                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' SetCellValuesBasedOnStringValues - Before copy
            templateSubsectionName = "Set Property Values Based on Text Property Value (before copy)"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim templateItemSetCellValues As TemplateItem.SetCellValuesBasedOnStringValues
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                For Each templateItemSetCellValues In GetValidTemplateItems(Of TemplateItem.SetCellValuesBasedOnStringValues)()
                    ' The before-copy set-values pass. It sees values that have already been
                    ' trimmed and replaced.
                    ExecuteSetCellValues(templateItemSetCellValues, BeforeOrAfter.Before, commands, targetModelView, templateUnits)
                Next

                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' CopyCellValues
            templateSubsectionName = "Copy Property Values"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                Dim templateItemCopyCellValues As TemplateItem.CopyCellValues
                For Each templateItemCopyCellValues In GetValidTemplateItems(Of TemplateItem.CopyCellValues)()

                    ' Unlike the other handlers, this one takes no BeforeOrAfter argument, and it
                    ' also receives the section name. Copying happens only once, between the two
                    ' passes.
                    ExecuteCopyCellValues(templateItemCopyCellValues,
                                     commands,
                                     templateSectionName,
                                     templateUnits,
                                     targetModelView)

                Next

                ' Copy commands run as one batch, so the after-copy passes below work on the
                ' copied values.
                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' TrimStringCellValues - After copy
            templateSubsectionName = "Trim Text Property Values (after copy)"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim templateItemTrimStringCellValues As TemplateItem.TrimStringCellValues
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                For Each templateItemTrimStringCellValues In GetValidTemplateItems(Of TemplateItem.TrimStringCellValues)()
                    ' The second walk over the same trim items, now applied to values that exist
                    ' after copying.
                    ApplyTrimRule(templateItemTrimStringCellValues, BeforeOrAfter.After, commands, targetModelView, templateUnits)
                Next

                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' FindAndReplaceStringCellValues - After copy
            templateSubsectionName = "Find and Replace Text Property Values (after copy)"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim templateItemFindAndReplace As TemplateItem.FindAndReplaceStringCellValues
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                For Each templateItemFindAndReplace In GetValidTemplateItems(Of TemplateItem.FindAndReplaceStringCellValues)()
                    ' The second walk over the same find-and-replace items, applied to the
                    ' post-copy values.
                    ApplyFindAndReplaceRule(templateItemFindAndReplace, BeforeOrAfter.After, commands, targetModelView, templateUnits)
                Next

                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' SetCellValuesBasedOnStringValues - After copy
            templateSubsectionName = "Set Property Values Based on Text Property Value (after copy)"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                Dim templateItemSetCellValues As TemplateItem.SetCellValuesBasedOnStringValues
                Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                For Each templateItemSetCellValues In GetValidTemplateItems(Of TemplateItem.SetCellValuesBasedOnStringValues)()
                    ' The after-copy set-values pass. Its commands share a list with the
                    ' enrichment commands that follow.
                    ExecuteSetCellValues(templateItemSetCellValues, BeforeOrAfter.After, commands, targetModelView, templateUnits)
                Next

                ' Enrichment items come straight from m_Items, filtered by type and
                ' IsValid. Their commands are added to the same list as the after-copy
                ' set-values commands. They therefore execute in the same batch, after those
                ' commands, and are reported under that subsection. An exception in either
                ' kind of item drops both.
                For Each currentTemplateItem In Me.m_Items
                    If TypeOf currentTemplateItem Is TemplateItem.Enrichment AndAlso currentTemplateItem.IsValid Then
                        Dim templateItemEnrichment = CType(currentTemplateItem, TemplateItem.Enrichment)
                        RunEnrichment(templateItemEnrichment, commands, False, targetModelView, templateUnits)
                    End If
                Next

                ' One batch holds both after-copy set-values commands and enrichment commands, in
                ' the order they were added.
                CommandEngine.Create().DoModelCommands(targetModel, commands)

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

            '' Move and rotate site / project

            templateSubsectionName = "Move and Rotate Site / Project"

            StartReportGroup($"Applying template section - {templateSectionName} / {templateSubsectionName}")

            Try

                For Each templateItemMoveAndRotate In GetValidTemplateItems(Of TemplateItem.MoveAndRotate)()

                    ' Items whose Target is neither Project nor Site produce no commands and no
                    ' report message.
                    Select Case templateItemMoveAndRotate.Target

                        Case MoveAndRotateTarget.Project

                            ' Each item gets its own list and runs immediately, so a later move or
                            ' rotate item applies on top of the result of an earlier one. An
                            ' exception stops the remaining items.
                            Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                            MoveAndRotateWorldCoordinateSystems(templateItemMoveAndRotate, commands, targetModel, templateUnits)
                            CommandEngine.Create().DoModelCommands(targetModel, commands)

                        Case MoveAndRotateTarget.Site

                            Dim commands As List(Of ModelCommandBase) = New List(Of ModelCommandBase)
                            ' Site items go to RunMoveAndRotate, while project items go to
                            ' MoveAndRotateWorldCoordinateSystems.
                            RunMoveAndRotate(templateItemMoveAndRotate, commands, targetModel, templateUnits)
                            CommandEngine.Create().DoModelCommands(targetModel, commands)

                    End Select

                Next

            Catch ex As Exception

                ReportError($"Applying template section - {templateSectionName} / {templateSubsectionName} failed with the following message: {ex.Message}")

            Finally

                EndReportGroup()

            End Try

        Catch ex As Exception

            ' Catches only failures outside the inner Try blocks, such as an exception thrown by
            ' StartReportGroup, because each subsection handles its own errors.
            ReportError($"Applying template section - {templateSectionName} failed with the following message: {ex.Message}")

        Finally

            ' Resume events
            If wasEventSuspended = False Then
                ' Resumes events only if this method suspended them, which matches the check made
                ' at the start.
                targetModel.ResumeEvents()
            End If

        End Try

    End Sub

End Class
