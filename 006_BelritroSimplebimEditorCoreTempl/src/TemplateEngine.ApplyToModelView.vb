' Applies a template's model-view sections to one ModelView by turning each valid template item
' into model-view commands, which are gathered in one list and executed together at the end. The
' sections run in a fixed order. First, added columns are marked as included. Then objects are
' included or excluded by class or group, by text value and by yes/no value, and properties are
' included or excluded. Next, object appearance is set in the same three ways, and finally default
' identities are set for objects and properties. Each section after the first gets its own report
' group and catches its own errors, and model events stay suspended for the whole run.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem

Partial Public Class TemplateEngine
    ''' <summary>
    ''' Name-keyed cache of row groups, used when a template item names a group rather than an
    ''' object class. This method only reads it, so it must be filled before ApplyToModelView is
    ''' called.
    ''' </summary>
    Private RowGroups As Dictionary(Of String, RowGroupBase)

    ''' <summary>
    ''' addedColumns maps a table key or name to the names of the columns added to that table, and
    ''' only the "added" property filters read it. includedColumnViews is passed to
    ''' AddClassificationToColumn together with the shared command list.
    ''' </summary>
    Public Sub ApplyToModelView(targetModelView As ModelView, addedColumns As Dictionary(Of String, HashSet(Of String)),
                                includedColumnViews As HashSet(Of ColumnView))
        ' Used only to label report groups and error messages.
        Dim modelViewName = "Model View"
        ' Records whether events were already suspended before this call, so the Finally block
        ' resumes them only when this call did the suspending.
        Dim modelViewAlreadyInSuspendState = False
        If targetModelView.Model.IsSuspendedEvents = True Then
            modelViewAlreadyInSuspendState = True
        Else
            targetModelView.Model.SuspendEvents(False)
        End If

        Try
            ' The include/exclude engine and the three classifications (included, excluded, not
            ' decided yet) are resolved once from the cube. They are then passed to every row and
            ' column classification helper below.
            Dim incEngine = IncludeExcludeEngine.CreateEngine(targetModelView)

            Dim includedC = IncludeExcludeEngine.IncludedClassification(targetModelView.Cube)
            Dim excludedC = IncludeExcludeEngine.ExcludedClassification(targetModelView.Cube)
            Dim notdecidedC = IncludeExcludeEngine.NotDecidedYetClassification(targetModelView.Cube)

            ' Every section appends to this one list, and nothing changes the model view until the
            ' list is executed after the last section.
            Dim commandList As New List(Of ModelViewCommandBase)
            ' These lookup results are shared by the sections and overwritten by each lookup. Each
            ' use reads them only in the branch where its own lookup has just returned True.
            Dim tableView As TableView = Nothing
            Dim columnView As ColumnView = Nothing
            Dim identity As IdentityBase = Nothing

            'Add columns
            For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of AddColumnToTable)()
                ' Added columns are always classified as included (LogicalType.True). This step
                ' opens no report group and has no try block of its own, so an exception here goes
                ' to the outer handler. That skips every later section and the command execution.
                Dim addColumnRecord = CType(templateItem, AddColumnToTable)
                ' A column is classified only when its table resolves as an object class and the
                ' column name then resolves within that table; otherwise the item is skipped.
                If TryFindObjectClassIdentity(addColumnRecord.TableKeyOrName, addColumnRecord, targetModelView, False, tableView) AndAlso TryGetIdentity(addColumnRecord.ColumnKeyOrName, tableView, columnView) Then
                    AddClassificationToColumn(LogicalType.True, includedC, excludedC, columnView, commandList, includedColumnViews)
                End If
            Next

            'Include/Exclude objects based on object class or group
            Dim templateSectionName = "Include/Exclude Objects Based on Object Class or Group"
            ' The first report group; every section from here on opens and closes its own.
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                Dim filteredinTableViews As List(Of TableView) = Nothing
                Dim rowGroup As RowViewGroup = Nothing

                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of IncludeExcludeTableView)()
                    Dim classFilter = CType(templateItem, IncludeExcludeTableView)
                    ' Items of the text-value and yes/no-value subtypes are passed over here
                    ' because the next two sections handle them.
                    If TypeOf classFilter Is IncludeExcludeRowViewsBasedOnStringValues = False _
                        AndAlso TypeOf classFilter Is IncludeExcludeRowViewsBasedOnBooleanValue = False Then

                        ' A fresh list for each item, so the tables selected by one filter are
                        ' never processed again for the next filter.
                        filteredinTableViews = New List(Of TableView)
                        ' Becomes True when the name matched "all", an object class or a group. It
                        ' stays False only when nothing matched, which triggers the warning below.
                        Dim applied As Boolean = False

                        'Select tableviews
                        If classFilter.TableKeyOrName.ToLower = "all" Then
                            ' The comparison uses the lowercased name, so "All" or "ALL" also
                            ' match, and only tables with at least one filtered-in row are kept.
                            ' For example, with three in-scope tables of which two have
                            ' filtered-in rows, ProcessSetRowViewClassification runs twice.
                            applied = True
                            For Each tView As TableView In targetModelView.InScopeTables
                                If tView.FilteredInRows.Count > 0 Then filteredinTableViews.Add(tView)
                            Next
                        Else
                            ' An object class takes precedence: the group cache is searched only
                            ' when no table matches the name.
                            If TryFindObjectClassIdentity(classFilter.TableKeyOrName, classFilter, targetModelView, False, tableView) Then
                                applied = True
                                filteredinTableViews.Add(tableView)
                            ElseIf TryGetRowViewGroupByNameInModelGroupCache(classFilter.TableKeyOrName, RowGroups, targetModelView, rowGroup) Then
                                applied = True
                                ' A group is classified directly through its in-scope rows instead
                                ' of through the table list, and an empty group adds no commands.
                                Dim rows = rowGroup.InScopeRows
                                If rows.Count > 0 Then
                                    IncludeExcludeRowViewsHelper(classFilter.IncludeResolved, includedC, excludedC, notdecidedC,
                                                           incEngine, rows, classFilter.HasColor, classFilter.Color, commandList)
                                End If
                            End If
                        End If

                        'Check scope of tableviews and include/exclude rowviews accordingly
                        If filteredinTableViews.Count > 0 Then
                            ' Each selected table is classified as a whole, using the filter's
                            ' resolved include flag and its optional color.
                            For Each tView As TableView In filteredinTableViews
                                ProcessSetRowViewClassification(classFilter.IncludeResolved,
                                                                     includedC,
                                                                     excludedC,
                                                                     notdecidedC, incEngine,
                                                                     tView,
                                                                     classFilter.HasColor,
                                                                     classFilter.Color,
                                                                     commandList)
                            Next
                        End If

                        If applied = False Then
                            ReportWarning($"Unknown Object Class or Group: {classFilter.TableKeyOrName}", templateItem)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' The error stops this section at the failing item. Commands appended before the
                ' failure stay in the list, and the later sections still run.
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                ' Closing the group in Finally keeps StartReportGroup and EndReportGroup paired
                ' even when a section fails.
                EndReportGroup()
            End Try

            'Include/Exclude objects based on Text Property Value
            templateSectionName = "Include/Exclude Objects Based on Text Property Value"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                Dim filteredinTableViews As List(Of TableView) = Nothing
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of IncludeExcludeRowViewsBasedOnStringValues)()
                    Dim rowFilter = CType(templateItem, IncludeExcludeRowViewsBasedOnStringValues)
                    filteredinTableViews = New List(Of TableView)

                    'Select tableviews
                    If rowFilter.TableKeyOrName.ToLower = "all" Then
                        ' Unlike the class section, "all" here keeps every in-scope table
                        ' regardless of its row count. Groups are not looked up, and an unmatched
                        ' table name adds nothing and gets no warning from this method.
                        For Each tView As TableView In targetModelView.InScopeTables
                            filteredinTableViews.Add(tView)
                        Next
                    Else
                        ' This lookup passes True as its fourth argument, as the later
                        ' table-specific lookups do, while the class-or-group lookups pass False.
                        If TryFindObjectClassIdentity(rowFilter.TableKeyOrName, rowFilter, targetModelView, True, tableView) Then
                            filteredinTableViews.Add(tableView)
                        End If
                    End If

                    'Include/Exclude rows
                    For Each tView As TableView In filteredinTableViews
                        ' The filter is evaluated against each selected table separately, with its
                        ' own color settings, and any resulting commands go into the shared list.
                        IncludeExcludeRowViewsBasedOnStringValues(rowFilter, tView, includedC, excludedC,
                                                          notdecidedC, incEngine, rowFilter.HasColor,
                                                          rowFilter.Color, commandList)
                    Next
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            'Include/Exclude objects based on Yes/No Property Value
            templateSectionName = "Include/Exclude Objects Based on Yes/No Property Value"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                Dim filteredinTableViews As List(Of TableView) = Nothing
                ' Tables are selected exactly as in the text-value section: "all" takes every
                ' in-scope table, and any other name must resolve as an object class.
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of IncludeExcludeRowViewsBasedOnBooleanValue)()
                    Dim cFilter = CType(templateItem, IncludeExcludeRowViewsBasedOnBooleanValue)
                    filteredinTableViews = New List(Of TableView)

                    'Select tableviews
                    If cFilter.TableKeyOrName.ToLower = "all" Then
                        For Each tView As TableView In targetModelView.InScopeTables
                            filteredinTableViews.Add(tView)
                        Next
                    Else
                        If TryFindObjectClassIdentity(cFilter.TableKeyOrName, cFilter, targetModelView, True, tableView) Then
                            filteredinTableViews.Add(tableView)
                        End If
                    End If

                    'Include/Exclude rows
                    For Each tView As TableView In filteredinTableViews
                        ' No color arguments are passed here, unlike the text-value section.
                        IncludeExcludeRowViewsBasedOnBooleanValues(cFilter, tView, includedC, excludedC, notdecidedC,
                                                             incEngine, commandList)
                    Next
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            'Include Exclude Property
            templateSectionName = "Include/Exclude Property"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                ' Both names are lowercased before comparison, so "all" and "added" act as
                ' reserved, case-insensitive values for the table name and the column name.
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of IncludeExcludeColumnView)()
                    Dim IncludeExcludeColumnView = CType(templateItem, IncludeExcludeColumnView)

                    If IncludeExcludeColumnView.TableKeyOrName.ToLower = "all" Then
                        ' With "all" for both names, every in-scope column of every in-scope table
                        ' is classified. For example, two tables with 5 and 3 in-scope columns
                        ' give 8 AddClassificationToColumn calls.
                        If IncludeExcludeColumnView.ColumnKeyOrName.ToLower = "all" Then
                            'include exclude all columns in all included tableviews
                            For Each tView As TableView In targetModelView.InScopeTables
                                For Each cView As ColumnView In tView.InScopeColumns
                                    AddClassificationToColumn(IncludeExcludeColumnView.IncludeResolved, includedC, excludedC, cView, commandList, includedColumnViews)
                                Next
                            Next
                        ElseIf IncludeExcludeColumnView.ColumnKeyOrName.ToLower = "added" Then
                            'Include/exclude added columns --> these should be included - they are not in the model, so cannot be excluded
                            For Each tbName As KeyValuePair(Of String, HashSet(Of String)) In addedColumns
                                ' Each addedColumns entry is resolved to its own table. An entry
                                ' whose table key does not resolve is skipped, as is any column
                                ' name that does not resolve within that table.
                                Dim tableV As TableView = Nothing
                                Dim columnV As ColumnView = Nothing
                                If TryFindObjectClassIdentity(tbName.Key, IncludeExcludeColumnView, targetModelView, False, tableV) Then
                                    For Each columnName As String In tbName.Value
                                        If TryGetIdentity(columnName, tableV, columnV) Then
                                            AddClassificationToColumn(IncludeExcludeColumnView.IncludeResolved, includedC, excludedC, columnV, commandList, includedColumnViews)
                                        End If
                                    Next
                                End If
                            Next
                        Else
                            'include exlude specific column in all in/out of scope tableviews
                            For Each tView As TableView In targetModelView.InScopeTables
                                ' A specific column name with table "all" is looked up in each
                                ' in-scope table and classified wherever it exists; tables that
                                ' lack the column are skipped.
                                If TryGetIdentity(IncludeExcludeColumnView.ColumnKeyOrName, tView, columnView) Then
                                    AddClassificationToColumn(IncludeExcludeColumnView.IncludeResolved, includedC, excludedC, columnView, commandList, includedColumnViews)
                                End If
                            Next
                        End If
                    Else
                        ' When the named table does not resolve, the whole item is skipped,
                        ' including its "all" and "added" column cases.
                        If TryFindObjectClassIdentity(IncludeExcludeColumnView.TableKeyOrName, IncludeExcludeColumnView, targetModelView, True, tableView) Then
                            'Include/exclude all columns in tableview
                            If IncludeExcludeColumnView.ColumnKeyOrName.ToLower = "all" Then
                                For Each cView As ColumnView In tableView.InScopeColumns
                                    AddClassificationToColumn(IncludeExcludeColumnView.IncludeResolved, includedC, excludedC, cView, commandList, includedColumnViews)
                                Next
                            ElseIf IncludeExcludeColumnView.ColumnKeyOrName.ToLower = "added" Then
                                'Include/exclude added columns --> these should be included 
                                For Each tbName As KeyValuePair(Of String, HashSet(Of String)) In addedColumns
                                    Dim tableV As TableView = Nothing
                                    Dim columnV As ColumnView = Nothing
                                    If TryFindObjectClassIdentity(tbName.Key, IncludeExcludeColumnView, targetModelView, True, tableV) Then
                                        ' The reference comparison keeps only the addedColumns
                                        ' entry that resolves to the same TableView as the item's
                                        ' table. Every entry is resolved, but columns added to
                                        ' other tables are left alone.
                                        If tableV Is tableView Then
                                            For Each columnName As String In tbName.Value
                                                If TryGetIdentity(columnName, tableV, columnV) Then
                                                    AddClassificationToColumn(IncludeExcludeColumnView.IncludeResolved, includedC, excludedC, columnV, commandList, includedColumnViews)
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            Else
                                If TryGetIdentity(IncludeExcludeColumnView.ColumnKeyOrName, tableView, columnView) Then
                                    AddClassificationToColumn(IncludeExcludeColumnView.IncludeResolved, includedC, excludedC, columnView, commandList, includedColumnViews)
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            'Set row view appearance based on object class
            templateSectionName = "Set Object Color and Transparency Based on Object Class"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                ' Local lookup results for this section, so the shared tableView is not used for
                ' the appearance lookups by class or group.
                Dim tableResult As TableView = Nothing
                Dim rowGroup As RowViewGroup = Nothing

                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of TemplateItem.SetRowViewAppearance)()
                    Dim classFilter = CType(templateItem, TemplateItem.SetRowViewAppearance)
                    ' As in the include/exclude section, the text-value and yes/no subtypes are
                    ' left to the two sections that follow.
                    If TypeOf classFilter Is SetRowViewAppearanceBasedOnStringValues = False _
                        AndAlso TypeOf classFilter Is SetRowViewAppearanceBasedOnBooleanValue = False Then
                        Dim applied As Boolean = False

                        'Select tableview
                        If classFilter.TableKeyOrName.ToLower = "all" Then
                            ' Unlike include/exclude by class, "all" here passes every in-scope
                            ' table to ProcessSetRowViewAppearance without checking how many rows
                            ' it has.
                            applied = True
                            For Each tView As TableView In targetModelView.InScopeTables
                                ProcessSetRowViewAppearance(classFilter, tView, commandList)
                            Next
                        Else
                            ' As in the include/exclude section, an object class match is tried
                            ' before the group cache, and a name that matches neither produces the
                            ' warning below.
                            If TryFindObjectClassIdentity(classFilter.TableKeyOrName, classFilter, targetModelView, False, tableResult) Then
                                applied = True
                                ProcessSetRowViewAppearance(classFilter, tableResult, commandList)

                            ElseIf TryGetRowViewGroupByNameInModelGroupCache(classFilter.TableKeyOrName, RowGroups, targetModelView, rowGroup) Then
                                ' A group's appearance is applied through its in-scope rows, using
                                ' the row-list form of ProcessSetRowViewAppearance; an empty group
                                ' is skipped.
                                applied = True
                                Dim rows = rowGroup.InScopeRows
                                If rows.Count > 0 Then ProcessSetRowViewAppearance(classFilter, rows, commandList)
                            End If
                        End If

                        If applied = False Then
                            ReportWarning($"Unknown Object Class or Group: {classFilter.TableKeyOrName}", templateItem)
                        End If
                    End If
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            'Set row view appearance based on text property values
            templateSectionName = "Set Object Color and Transparency Based on Text Property Value"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of SetRowViewAppearanceBasedOnStringValues)()
                    Dim classFilter = CType(templateItem, SetRowViewAppearanceBasedOnStringValues)
                    If classFilter.TableKeyOrName.ToLower = "all" Then
                        For Each tView As TableView In targetModelView.InScopeTables
                            ' Tables with no in-scope rows are skipped, both for "all" and for a
                            ' named table.
                            If tView.InScopeRows.Count > 0 Then ProcessSetRowViewAppearance(classFilter, tView, commandList)
                        Next
                    Else
                        If TryFindObjectClassIdentity(classFilter.TableKeyOrName, classFilter, targetModelView, True, tableView) Then
                            If tableView.InScopeRows.Count > 0 Then ProcessSetRowViewAppearance(classFilter, tableView, commandList)
                        End If
                    End If
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            'Set row view appearance based on boolean - yes/no - property values
            templateSectionName = "Set Object Color and Transparency Based on Yes/No Property Value"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            Try
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of SetRowViewAppearanceBasedOnBooleanValue)()
                    Dim classFilter = CType(templateItem, SetRowViewAppearanceBasedOnBooleanValue)
                    ' There is no row-count check in this section, so tables without in-scope rows
                    ' are still passed to ProcessSetRowViewAppearance.
                    If classFilter.TableKeyOrName.ToLower = "all" Then
                        For Each tView As TableView In targetModelView.InScopeTables
                            ProcessSetRowViewAppearance(classFilter, tView, commandList)
                        Next
                    Else
                        If TryFindObjectClassIdentity(classFilter.TableKeyOrName, classFilter, targetModelView, True, tableView) Then
                            ProcessSetRowViewAppearance(classFilter, tableView, commandList)
                        End If
                    End If
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            templateSectionName = "Set Default Identities for Objects"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            'Set added objects to default identity
            Try
                ' Only items whose MakeDefaultResolved is True are used. The identity is looked up
                ' in the whole model rather than in the table, and both lookups must succeed
                ' before a SetDefaultTableViewIdentity command is queued.
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of AddIdentityToTable)()
                    Dim AddIdentityToTable = CType(templateItem, AddIdentityToTable)

                    If AddIdentityToTable.MakeDefaultResolved Then
                        If TryFindObjectClassIdentity(AddIdentityToTable.TableKeyOrName, AddIdentityToTable, targetModelView, True, tableView) Then
                            If TryGetIdentity(AddIdentityToTable.IdentityKeyOrName, AddIdentityToTable, targetModelView.Model, True, identity) Then
                                commandList.Add(New SetDefaultTableViewIdentity(tableView, identity))
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            templateSectionName = "Set Default Identities for Properties"
            StartReportGroup($"Applying template section - {modelViewName} / {templateSectionName}")

            'Reset default identity of a columns
            Try
                For Each templateItem As TemplateItemBase In GetValidTemplateItems(Of AddIdentityToColumn)()
                    Dim addIdentityToColumn = CType(templateItem, AddIdentityToColumn)
                    ' A column's default identity needs three successful lookups: the table, the
                    ' existing column within that table, and the identity in the model. If any one
                    ' fails, the item is skipped.
                    If addIdentityToColumn.MakeDefaultResolved Then
                        If TryFindObjectClassIdentity(addIdentityToColumn.TableKeyOrName, addIdentityToColumn, targetModelView, True, tableView) Then
                            If TryGetIdentity(addIdentityToColumn.ExistingColumnKeyOrName, tableView, columnView) Then
                                If TryGetIdentity(addIdentityToColumn.IdentityKeyOrName, addIdentityToColumn, targetModelView.Model, True, identity) Then
                                    commandList.Add(New SetDefaultColumnViewIdentity(columnView, identity))
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ReportError(
                    $"Applying template section - {modelViewName} / {templateSectionName} failed with the following message: {ex.Message}")
            Finally
                EndReportGroup()
            End Try

            ' The only place where the model view changes. The list reaches this call in section
            ' order, so include/exclude commands come before the appearance and identity commands.
            CommandEngine.Create.DoModelViewCommands(targetModelView, commandList)
        Catch ex As Exception
            ' Reached when setup, the added-column step or the command execution throws. An
            ' exception before the execution call means none of the collected commands are
            ' executed.
            ReportError($"Applying template section - {modelViewName} failed with the following message: {ex.Message}")
        Finally
            ' Events are resumed only when this call suspended them, so a model that was already
            ' suspended stays suspended for its outer caller to resume.
            If modelViewAlreadyInSuspendState = False Then
                targetModelView.Model.ResumeEvents()
            End If
        End Try
    End Sub
End Class
