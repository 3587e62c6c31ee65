' Applies a template's validation settings to a model view and builds string-cleanup commands for
' trim and find-and-replace rules. ApplyValidation walks three kinds of template items in a fixed
' order: required object classes, required properties, then text value rules. For each item it
' tries to resolve the target as an object class table first and, failing that, as a category or
' group. Table targets get classification commands queued in one shared list, which runs once at
' the end. Category and group targets are written straight into a values table through one
' wrapper. The two rule methods only append ReplaceCellValuesString commands to a list owned by
' the caller.
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem.Mapping

''' <summary>
''' Class TemplateEngine
''' </summary>
Partial Public Class TemplateEngine

    ''' <summary>
    ''' Model events stay suspended for the whole run. Each of the three sections opens its own
    ''' report group and catches its own exceptions, so a failure inside one section skips the rest
    ''' of that section but not the sections after it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub ApplyValidation(targetModelView As ModelView, includedColumnViews As HashSet(Of ColumnView))

        Dim templateSection As String = "Validation"

        ' Records whether events were already suspended, so this method suspends and resumes only
        ' when it did the suspending itself. Without this, a caller that suspended events would
        ' have them resumed early.
        Dim updateMode As Boolean = targetModelView.Model.IsSuspendedEvents

        ' These out variables are shared by every Try lookup in all three sections; each use is
        ' guarded by the Boolean result of the lookup that filled it.
        Dim targetTableView As TableView = Nothing
        Dim targetColumnView As ColumnView = Nothing
        Dim groupRowView As RowViewGroup = Nothing
        Dim targetRowGroupCategory As RowGroupCategory = Nothing

        Try

            If Not updateMode Then targetModelView.Model.SuspendEvents(False)

            '*** Get standard classifications ***
            Dim requiredClass As ClassificationBase = DC.Classifications.GetClassificationIdentity("DC:REQUIRED", targetModelView.Model)
            Dim mustBeEmptyClass As ClassificationBase = DC.Classifications.GetClassificationIdentity("DC:MUSTBEEMPTY", targetModelView.Model)
            ' The groups classification is passed to TryGetRowViewGroup, so group names are looked
            ' up within that classification.
            Dim groupsCategoryClass As ClassificationBase = targetModelView.Cube.Classifications("DC:GROUPS")

            ' Group and category requirements are stored as rows in the model's values table
            ' through this wrapper. Unlike the table classifications, they are written immediately
            ' rather than queued.
            Dim valuesTableWrapper As New ValuesTableWrapper(targetModelView.Model)

            ' Collects classification commands from every section. The list is executed once,
            ' after the text rules, so an exception escaping the outer Try before then means none
            ' of them run.
            Dim commands As New List(Of ModelViewCommandBase)

            ' Used in the report group titles and in the error messages of the section currently
            ' running.
            Dim lastTemplateSection As String = "Required Object Classes"

            Application.StartReportGroup($"Applying template section - {templateSection} / {lastTemplateSection}")

            Try

                For Each requireTableView As RequireTableView In GetValidTemplateItems(Of RequireTableView)()

                    ' Set when the item's key resolves as either a table or a group; an item
                    ' matching neither is reported as unknown below.
                    Dim rowDone As Boolean = False

                    '*** Try to resolve typeObjects tables ***
                    If TryFindObjectClassIdentity(requireTableView.TableKeyOrName, requireTableView, targetModelView, False, targetTableView) Then

                        rowDone = True

                        ' Each requirement removes the opposite classification before adding its
                        ' own, so REQUIRED and MUSTBEEMPTY never end up together on a table. For
                        ' example, MustHaveObjects removes MUSTBEEMPTY, then adds REQUIRED;
                        ' NoRequirement removes both.
                        Select Case requireTableView.RequireResolved

                            Case RequireType.MustHaveObjects

                                Dim removeCommand As New RemoveTableViewClassification(targetTableView, mustBeEmptyClass)
                                commands.Add(removeCommand)
                                Dim addCommand As New AddTableViewClassification(targetTableView, requiredClass)
                                commands.Add(addCommand)

                            Case RequireType.MustNotHaveObjects

                                Dim removeCommand As New RemoveTableViewClassification(targetTableView, requiredClass)
                                commands.Add(removeCommand)
                                Dim addCommand As New AddTableViewClassification(targetTableView, mustBeEmptyClass)
                                commands.Add(addCommand)

                            Case RequireType.NoRequirement

                                Dim removeCommand1 As New RemoveTableViewClassification(targetTableView, requiredClass)
                                commands.Add(removeCommand1)
                                Dim removeCommand2 As New RemoveTableViewClassification(targetTableView, mustBeEmptyClass)
                                commands.Add(removeCommand2)

                            ' Any other requirement value still counts as resolved, so nothing is
                            ' queued and no error is reported.
                            Case Else

                        End Select

                        '*** Try to resolve groups ***
                    ElseIf TryGetRowViewGroup(requireTableView.TableKeyOrName, groupsCategoryClass, targetModelView, groupRowView) Then

                        ' A group gets no classification. Its requirement becomes a values-table
                        ' row instead: True for must-have, False for must-not-have, and the row is
                        ' deleted for no requirement.
                        rowDone = True

                        Select Case requireTableView.RequireResolved
                            Case RequireType.MustHaveObjects
                                valuesTableWrapper.SetRow(groupRowView, True)
                            Case RequireType.MustNotHaveObjects
                                valuesTableWrapper.SetRow(groupRowView, False)
                            Case RequireType.NoRequirement
                                valuesTableWrapper.DeleteRow(groupRowView)
                            Case Else

                        End Select
                    End If

                    If Not rowDone Then
                        ReportAppError($"Unknown Object Class or Group: {requireTableView.TableKeyOrName}", requireTableView)
                    End If

                Next

            Catch ex As Exception
                ' An exception stops the remaining required-class items, but the catch is local,
                ' so the property and text sections still run.
                Application.ReportError($"Applying template section - {templateSection} / {lastTemplateSection} failed with the following message: {ex.Message}")
            Finally

                ' Closes the report group opened for this section, even after a failure.
                Application.EndReportGroup()
            End Try

            lastTemplateSection = "Required Object Properties"

            Application.StartReportGroup($"Applying template section - {templateSection} / {lastTemplateSection}")

            Try

                For Each requireColumnView As RequireColumnView In GetValidTemplateItems(Of RequireColumnView)()

                    ' The table key "all" means every in-scope table, in either letter case; no
                    ' object class or group lookup is done on this path.
                    If requireColumnView.TableKeyOrName.Equals("all", StringComparison.OrdinalIgnoreCase) Then

                        ' The column key "included" applies the requirement to exactly the column
                        ' views the caller passed in, regardless of table.
                        If requireColumnView.ColumnKeyOrName.Equals("included", StringComparison.OrdinalIgnoreCase) Then
                            For Each columnView As ColumnView In includedColumnViews
                                Select Case requireColumnView.RequireResolved
                                    ' RequireResolved is a Boolean here: True queues adding
                                    ' REQUIRED, and False queues removing it.
                                    Case True
                                        Dim addCommand As New AddColumnViewClassification(columnView, requiredClass)
                                        commands.Add(addCommand)
                                    Case Else
                                        Dim removeCommand As New RemoveColumnViewClassification(columnView, requiredClass)
                                        commands.Add(removeCommand)
                                End Select
                            Next
                        Else
                            ' The shared targetTableView serves as the loop variable. Tables
                            ' without the named column are skipped silently, with no error
                            ' reported.
                            For Each targetTableView In targetModelView.InScopeTables
                                If TryGetIdentity(requireColumnView.ColumnKeyOrName, targetTableView, targetColumnView) Then
                                    Select Case requireColumnView.RequireResolved
                                        Case True
                                            Dim addCommand As New AddColumnViewClassification(targetColumnView, requiredClass)
                                            commands.Add(addCommand)
                                        Case Else
                                            Dim removeCommand As New RemoveColumnViewClassification(targetColumnView, requiredClass)
                                            commands.Add(removeCommand)
                                    End Select
                                End If
                            Next
                        End If

                    Else

                        Dim rowDone As Boolean = False


                        '*** Try to resolve tables ***
                        If TryFindObjectClassIdentity(requireColumnView.TableKeyOrName, requireColumnView, targetModelView, False, targetTableView) Then
                            rowDone = True
                            ' The "included" column key is compared in lower case, so any letter
                            ' case matches, as in the "all" branch.
                            If requireColumnView.ColumnKeyOrName.ToLower = "included" Then
                                For Each columnView As ColumnView In includedColumnViews
                                    ' Compares references, so only included column views belonging
                                    ' to the resolved table are classified. For example, with five
                                    ' included columns of which two are in this table, two
                                    ' commands are queued.
                                    If columnView.Table Is targetTableView Then
                                        Select Case requireColumnView.RequireResolved
                                            Case True
                                                Dim addCommand As New AddColumnViewClassification(columnView, requiredClass)
                                                commands.Add(addCommand)
                                            Case Else
                                                Dim removeCommand As New RemoveColumnViewClassification(columnView, requiredClass)
                                                commands.Add(removeCommand)
                                        End Select
                                    End If
                                Next
                            Else
                                If TryGetIdentity(requireColumnView.ColumnKeyOrName, targetTableView, targetColumnView) Then
                                    Select Case requireColumnView.RequireResolved
                                        Case True
                                            Dim addCommand As New AddColumnViewClassification(targetColumnView, requiredClass)
                                            commands.Add(addCommand)
                                        Case Else
                                            Dim removeCommand As New RemoveColumnViewClassification(targetColumnView, requiredClass)
                                            commands.Add(removeCommand)
                                    End Select
                                End If
                            End If

                            '*** Try to resolve typeObjects tables ***
                        ElseIf TryGetOrCreateRowGroupCategory(requireColumnView.TableKeyOrName, targetModelView.Model, targetRowGroupCategory) Then
                            ' Tried only after the object class lookup fails, and before the group
                            ' lookup, so a key that works as both a category and a group is
                            ' treated as the category. The lookup may create the category.
                            rowDone = True

                            Dim targetIdentity As IdentityBase = Nothing
                            ' The category row is keyed by the source key of the resolved
                            ' identity, and requireColumnView.Target is stored with it.
                            If TryGetIdentity(requireColumnView.ColumnKeyOrName, requireColumnView, targetModelView.Model, True, targetIdentity) Then
                                '*** Set value ****
                                valuesTableWrapper.SetRow(targetRowGroupCategory, targetIdentity.SourceKey, requireColumnView.Target, targetModelView)
                            End If

                            '*** Try to resolve groups ***
                        ElseIf TryGetRowViewGroup(requireColumnView.TableKeyOrName, groupsCategoryClass, targetModelView, groupRowView) Then
                            rowDone = True

                            ' For property targets, the identity is resolved against the group
                            ' itself; the error text says the property must exist for all of the
                            ' group's applicable object classes. For other targets, it is resolved
                            ' against the whole model.
                            If requireColumnView.Target = ValidationTarget.Properties Then

                                Dim targetIdentity As IdentityBase = Nothing
                                If Not TryGetIdentity(targetModelView, requireColumnView.ColumnKeyOrName, groupRowView, targetIdentity) Then
                                    ' The item still counts as resolved, so only this property
                                    ' error is reported, not the unknown-class error below.
                                    ReportAppError($"Invalid Property for required object properties. A property with the name or identity key {requireColumnView.ColumnKeyOrName} was not found for all applicable object classes in the group {requireColumnView.TableKeyOrName}", requireColumnView)
                                Else
                                    '*** Set value ****
                                    valuesTableWrapper.SetRow(groupRowView, targetIdentity.SourceKey, requireColumnView.Target)
                                End If

                            Else
                                Dim targetIdentity As IdentityBase = Nothing
                                If TryGetIdentity(requireColumnView.ColumnKeyOrName, requireColumnView, targetModelView.Model, True, targetIdentity) Then
                                    '*** Set value ****
                                    valuesTableWrapper.SetRow(groupRowView, targetIdentity.SourceKey, requireColumnView.Target)
                                End If
                            End If
                        End If

                        ' Reached only for keys other than "all", because rowDone exists only in
                        ' this branch.
                        If Not rowDone Then
                            ReportAppError($"Unknown Object Class or Group: {requireColumnView.TableKeyOrName}", requireColumnView)
                        End If

                    End If

                Next

            Catch ex As Exception
                ' Stops the remaining property items; the text-rule section still runs.
                Application.ReportError($"Applying template section - {templateSection} / {lastTemplateSection} failed with the following message: {ex.Message}")
            Finally

                Application.EndReportGroup()
            End Try

            lastTemplateSection = "Rules for Text Property Values"

            Application.StartReportGroup($"Applying template section - {templateSection} / {lastTemplateSection}")

            Try

                ' Text rules write only values-table rows and add nothing to the commands list.
                For Each stringRule As RulesForStringCellValues In GetValidTemplateItems(Of RulesForStringCellValues)()

                    Dim rowDone As Boolean = False

                    '*** Try to resolve tables ***
                    If TryFindObjectClassIdentity(stringRule.TableKeyOrName, stringRule, targetModelView, False, targetTableView) Then
                        rowDone = True
                        ' A column that cannot be resolved is skipped with no report here; the
                        ' item still counts as resolved.
                        If TryGetIdentity(stringRule.ColumnKeyOrName, targetTableView, targetColumnView) Then
                            ' Text rules apply only to String columns. Any other column
                            ' type is reported and skipped.
                            If targetColumnView.ColumnType <> ColumnType.String Then
                                ReportAppError($"Text rules can only be set for text properties. The type of property {targetColumnView.Name} is {targetColumnView.ColumnType}", stringRule)
                            Else
                                ' A uniqueness rule stores only case sensitivity and the
                                ' empty-value setting. Any other rule also stores the string
                                ' operator and the list of values to compare with.
                                If stringRule.MustHaveUniqueValues Then
                                    ' The row is keyed by the source keys of the table and column
                                    ' identities, not by the view objects.
                                    valuesTableWrapper.SetRow(targetTableView.ModelTable.SourceIdentity.SourceKey, targetColumnView.ModelColumn.SourceIdentity.SourceKey, ValuesType.StringOperators, stringRule.CaseSensitiveResolved, stringRule.AllowEmptyValuesResolved, targetModelView)
                                Else
                                    valuesTableWrapper.SetRow(targetTableView.ModelTable.SourceIdentity.SourceKey, targetColumnView.ModelColumn.SourceIdentity.SourceKey, ValuesType.StringOperators, stringRule.StringOperatorResolved, stringRule.CaseSensitiveResolved, stringRule.AllowEmptyValuesResolved, stringRule.Values, targetModelView)
                                End If
                            End If
                        End If

                        '*** Try to resolve groups ***
                    ElseIf TryGetRowViewGroup(stringRule.TableKeyOrName, groupsCategoryClass, targetModelView, groupRowView) Then
                        rowDone = True

                        Dim targetIdentity As IdentityBase = Nothing
                        ' The group path resolves the property through the group, so the error
                        ' fires when it cannot be resolved there.
                        If Not TryGetIdentity(targetModelView, stringRule.ColumnKeyOrName, groupRowView, targetIdentity) Then
                            ReportAppError($"Invalid Property for text property value rule. A property with the name or identity key {stringRule.ColumnKeyOrName} was not found for all applicable object classes in the group {stringRule.TableKeyOrName}", stringRule)
                        Else
                            If stringRule.MustHaveUniqueValues Then
                                ' Same split as the table branch, but keyed by the group view, and
                                ' the rule's Target is passed along.
                                valuesTableWrapper.SetRow(groupRowView, targetIdentity.SourceKey, ValuesType.StringOperators, stringRule.CaseSensitiveResolved, stringRule.AllowEmptyValuesResolved, stringRule.Target)
                            Else
                                valuesTableWrapper.SetRow(groupRowView, targetIdentity.SourceKey, ValuesType.StringOperators, stringRule.StringOperatorResolved, stringRule.CaseSensitiveResolved, stringRule.AllowEmptyValuesResolved, stringRule.Target, stringRule.Values)
                            End If
                        End If

                    End If

                    If Not rowDone Then
                        ' Fires only when the key resolved neither as an object class nor as a
                        ' group.
                        ReportAppError($"Unknown Object Class or Group: {stringRule.TableKeyOrName}", stringRule)
                    End If

                Next

            Catch ex As Exception
                Application.ReportError($"Applying template section - {templateSection} / {lastTemplateSection} failed with the following message: {ex.Message}")
            Finally

                Application.EndReportGroup()
            End Try

            '*** Do model view commands ***
            Dim engine As CommandEngine = CommandEngine.Create
            ' Runs every queued classification command in one call, after all three sections have
            ' finished collecting.
            engine.DoModelViewCommands(targetModelView, commands)

        Catch ex As Exception
            ' Catches failures outside the per-section handlers, such as classification lookup or
            ' command execution. Queued commands are not executed if this is reached first.
            Application.ReportError($"Applying template section - {templateSection} failed with the following message: {ex.Message}")
        Finally
            ' Resumes events only when this method suspended them at the start.
            If Not updateMode Then targetModelView.Model.ResumeEvents()
        End Try

    End Sub

    ''' <summary>
    ''' Turns each trim value into a command that replaces matches with an empty string. Nothing
    ''' runs here: commands are appended to modelCommands for the caller, and the rule is ignored
    ''' unless its BeforeOrAfterCopy equals the phase passed in.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub ApplyTrimRule(trimRule As TrimStringCellValues, beforeAfter As BeforeOrAfter, modelCommands As List(Of ModelCommandBase), targetModelView As ModelView, units As Dictionary(Of UnitType, UnitDefinitionBase))

        ' The same rule list can be passed once per phase; this check makes each rule produce
        ' commands in only one of them.
        If trimRule.BeforeOrAfterCopy = beforeAfter Then
            '*** Fix rules ***

            Dim targetTable As Table = Nothing
            Dim targetIdentity As IdentityBase = Nothing

            Dim rowGroup As RowGroupBase = Nothing
            Dim isMarked As Boolean = False


            Dim done As Boolean = False

            '*** Try to resolve classified tables ***
            If TryFindObjectClassIdentity(trimRule.TableKeyOrName, trimRule, targetModelView.Model, False, targetTable) Then
                ' Resolved as a table, so the unknown-class error is not reported, even if the
                ' column lookup below fails.
                done = True
                If TryGetColumnIdentity(trimRule.ColumnKeyOrName, trimRule, targetTable, True, targetIdentity) Then
                    ' One command per trim value. For example, two trim values on one resolved
                    ' column give two commands, each replacing matches with String.Empty.
                    For Each trimValue As String In trimRule.TrimValues
                        Dim command As New ReplaceCellValuesString(targetTable, targetIdentity, trimRule.StringOperatorResolved, trimRule.CaseSensitiveResolved, trimValue, trimRule.ReplaceOperatorResolved, String.Empty, True)
                        modelCommands.Add(command)
                    Next
                End If

                '*** Try to resolve an tables or groups ***
            ElseIf TryGetGroupInScope(trimRule.TableKeyOrName, True, units, targetModelView, rowGroup, isMarked) Then
                ' The group is tried only when the key is not an object class. An empty group
                ' still counts as resolved and produces no commands.
                done = True

                If rowGroup.Rows.Count > 0 Then
                    ' The column is resolved separately in each table that the group's rows belong
                    ' to, so tables lacking the column are skipped.
                    For Each targetTable In rowGroup.Rows.GetApplicableTables
                        If TryGetColumnIdentity(trimRule.ColumnKeyOrName, trimRule, targetTable, True, targetIdentity) Then
                            For Each trimValue As String In trimRule.TrimValues
                                ' This overload also receives the group's rows, which is what
                                ' separates it from the whole-table command above.
                                Dim command As New ReplaceCellValuesString(targetTable, rowGroup.Rows, targetIdentity, trimRule.StringOperatorResolved, trimRule.CaseSensitiveResolved, trimValue, trimRule.ReplaceOperatorResolved, String.Empty, True)
                                modelCommands.Add(command)
                            Next
                        End If
                    Next
                End If

                ' A group is disposed only when the lookup set isMarked; otherwise it is left as
                ' it was.
                If isMarked Then
                    rowGroup.Dispose()
                End If
            End If

            If Not done Then
                ReportAppError($"Unknown Object Class or Group: {trimRule.TableKeyOrName}", trimRule)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same flow as ApplyTrimRule, but each find value is replaced with ReplaceValue. Resolution
    ''' uses TargetKeyOrName and FindColumnKeyOrName.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Sub ApplyFindAndReplaceRule(findReplaceRule As FindAndReplaceStringCellValues, beforeAfter As BeforeOrAfter, modelCommands As List(Of ModelCommandBase), targetModelView As ModelView, units As Dictionary(Of UnitType, UnitDefinitionBase))

        ' Rules for the other phase are skipped without any report.
        If findReplaceRule.BeforeOrAfterCopy = beforeAfter Then
            '*** Fix rules ***

            Dim targetTable As Table = Nothing
            Dim targetIdentity As IdentityBase = Nothing

            Dim rowGroup As RowGroupBase = Nothing
            Dim isMarked As Boolean = False

            Dim done As Boolean = False

            '*** Try to resolve classified tables ***
            If TryFindObjectClassIdentity(findReplaceRule.TargetKeyOrName, findReplaceRule, targetModelView.Model, False, targetTable) Then
                done = True
                ' The table branch queues nothing for a table with no rows, though the key still
                ' counts as resolved.
                If targetTable.Rows.Count > 0 Then
                    If TryGetColumnIdentity(findReplaceRule.FindColumnKeyOrName, findReplaceRule, targetTable, True, targetIdentity) Then
                        ' One command per find value, each using the same find operator, case
                        ' setting and replacement.
                        For Each findValue As String In findReplaceRule.FindValues
                            Dim command As New ReplaceCellValuesString(targetTable, targetIdentity, findReplaceRule.FindStringOperatorResolved, findReplaceRule.FindCaseSensitiveResolved, findValue, findReplaceRule.ReplaceStringOperatorResolved, findReplaceRule.ReplaceValue, True)
                            modelCommands.Add(command)
                        Next
                    End If
                End If

                '*** Try to resolve an tables or groups ***
            ElseIf TryGetGroupInScope(findReplaceRule.TargetKeyOrName, True, units, targetModelView, rowGroup, isMarked) Then
                done = True

                ' Same emptiness guard for the group's rows as in the trim rule.
                If rowGroup.Rows.Count > 0 Then
                    For Each targetTable In rowGroup.Rows.GetApplicableTables
                        If TryGetColumnIdentity(findReplaceRule.FindColumnKeyOrName, findReplaceRule, targetTable, True, targetIdentity) Then
                            For Each findValue As String In findReplaceRule.FindValues
                                ' Passing rowGroup.Rows limits the replacement to the group's rows
                                ' within each applicable table.
                                Dim command As New ReplaceCellValuesString(targetTable, rowGroup.Rows, targetIdentity, findReplaceRule.FindStringOperatorResolved, findReplaceRule.FindCaseSensitiveResolved, findValue, findReplaceRule.ReplaceStringOperatorResolved, findReplaceRule.ReplaceValue, True)
                                modelCommands.Add(command)
                            Next
                        End If
                    Next
                End If

                ' Disposal follows the same isMarked rule as in ApplyTrimRule.
                If isMarked Then
                    rowGroup.Dispose()
                End If
            End If

            If Not done Then
                ' Reported only when the target key resolved neither as an object class nor as a
                ' group.
                ReportAppError($"Unknown Object Class or Group: {findReplaceRule.TargetKeyOrName}", findReplaceRule)
            End If


        End If

    End Sub

End Class
