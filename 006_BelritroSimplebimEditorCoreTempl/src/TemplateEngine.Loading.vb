' Loads template definitions from Excel workbooks or XML files into the engine's item and section
' lists, then applies them to a model view. The shared ApplyTemplateFromFile first turns the file
' into a stack of templates and checks each signature and template info. It then starts progress
' and, for each template, loads it through LoadTemplateFromFile. Each load runs the apply phases
' in a fixed order: settings, cube, schema, data, groups, model view and validation, with built-in
' tools of each sequence placed between them. Every load rebuilds m_Items, m_Sections and
' m_SubstitutionLists, while the group-definition collections, addedRefs and addedCols carry over
' from one template in the stack to the next.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Editor.Core.Template.Excel
Imports Belritro.Simplebim.Editor.Core.Template.Xml
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Partial Public Class TemplateEngine

#Region "Private variables"
	''' <summary>
	''' Holds the valid items of every section added from Excel, or every item read from XML; a new
	''' list is created at the start of each load.
	''' </summary>
	Private m_Items As List(Of TemplateItemBase)
	Private m_Sections As List(Of TemplateSectionBase)
	''' <summary>
	''' Maps a substitution list name to its values; every section read after the SubstitutionLists
	''' section receives this dictionary.
	''' </summary>
	Private m_SubstitutionLists As Dictionary(Of String, List(Of String))

	''' <summary>
	''' Named group definitions keyed by GroupName; when two definitions share a name, the first one
	''' read is kept. It is created only in the constructor and never cleared, so it collects
	''' definitions from every template loaded by the same engine.
	''' </summary>
	Private ReadOnly m_DefineGroupsBasedOnPropertyValues As Dictionary(Of String, DefineGroupBasedOnPropertyValues)
	''' <summary>
	''' Filled only by the XML load, from its valid DefineGroup items.
	''' </summary>
	Private m_DefineGroups As List(Of DefineGroup)
	''' <summary>
	''' Auto groups are not keyed, so several with the same name are all kept here.
	''' </summary>
	Private ReadOnly m_AutoDefineGroupsBasedOnPropertyValues As List(Of DefineGroupBasedOnPropertyValues)
	''' <summary>
	''' Every definition in the order read, auto or named, duplicates included.
	''' </summary>
	Private ReadOnly m_DefineGroupsBasedOnPropertyValuesList As List(Of DefineGroupBasedOnPropertyValues)
	''' <summary>
	''' Set only when TemplateInfo has a Name entry; otherwise it keeps its earlier value.
	''' </summary>
	Private m_Name As String

	''' <summary>
	''' Called by ApplyTemplateFromFile; sets the ReadOnly fields the partial files read.
	''' </summary>
	Public Sub New(isReadOnly As Boolean, configuration As ConfigTemplate)
		m_IsReadOnly = isReadOnly
		' Config and _configTemplate both refer to the same configuration object.
		Config = configuration
		_configTemplate = configuration
		' These collections are created once per engine; the load methods recreate only the item,
		' section and substitution collections.
		DefineGroupItemsBasedOnPropertyValues = New List(Of DefineGroupBasedOnPropertyValues)
		_itemNamespacePrefixes = New Dictionary(Of String, String)
		mGroupDefinitionsWithCriteriaPropertyValues = New Dictionary(Of String, DefineGroupBasedOnPropertyValues)
		m_DefineGroupsBasedOnPropertyValues = New Dictionary(Of String, DefineGroupBasedOnPropertyValues)
		m_AutoDefineGroupsBasedOnPropertyValues = New List(Of DefineGroupBasedOnPropertyValues)
		m_DefineGroupsBasedOnPropertyValuesList = New List(Of DefineGroupBasedOnPropertyValues)
	End Sub
#End Region

#Region "Private functions"
	''' <summary>
	''' Reads the known sections in a fixed order, and that order becomes the order of m_Sections
	''' and m_Items. Each TryLoadSection call fills the shared section variable when it returns
	''' True. Returns False, after reporting the error, if any step throws; the lists then keep
	''' whatever was added before the failure.
	''' </summary>
	Friend Function LoadTemplateFromExcelWorkbook(wb As Infragistics.Documents.Excel.Workbook, variables As Dictionary(Of String, String)) As Boolean
		Dim result As Boolean
		Dim section As TemplateSection.TemplateSectionBase = Nothing
		Dim enrichment As TemplateSection.Enrichment = Nothing

		Dim rgLoadTemplate As New ReportGroup("Loading template")

		Try
			m_Items = New List(Of TemplateItemBase)
			m_Sections = New List(Of TemplateSectionBase)
			m_SubstitutionLists = New Dictionary(Of String, List(Of String))

			' Substitution lists must be read first and receive an empty dictionary. On success,
			' the section's own dictionary replaces it, so every later section is read with these
			' substitutions.
			If ExcelEngine.TryLoadSection(TemplateSections.SubstitutionLists, wb, m_SubstitutionLists, variables, section) Then
				m_SubstitutionLists = CType(section, TemplateSection.SubstitutionLists).GetDictionary
			End If

			' Group definitions, like TemplateInfo and the substitution lists, are not added to
			' m_Sections or m_Items, so CreateExcelFile does not write them out.
			If ExcelEngine.TryLoadSection(TemplateSections.DefineGroupsBasedOnPropertyValues, wb, m_SubstitutionLists, variables, section) Then
				For Each groupDefinition In CType(section, TemplateSection.DefineGroupsBasedOnPropertyValues).Items
					m_DefineGroupsBasedOnPropertyValuesList.Add(groupDefinition)
					' Example: auto A, named "X" B, then named "X" C give a list of A, B, C, an
					' auto list of A, and a dictionary entry X→B; C is dropped there because the
					' key already exists.
					If groupDefinition.IsAutoGroup Then
						m_AutoDefineGroupsBasedOnPropertyValues.Add(groupDefinition)
					ElseIf Not m_DefineGroupsBasedOnPropertyValues.ContainsKey(groupDefinition.GroupName) Then
						m_DefineGroupsBasedOnPropertyValues.Add(groupDefinition.GroupName, groupDefinition)
					End If
				Next
			End If

			' AndAlso makes sure the cast and key check run only when the section loaded.
			If ExcelEngine.TryLoadSection(TemplateSections.TemplateInfo, wb, m_SubstitutionLists, variables, section) AndAlso CType(section, TemplateSection.TemplateInfo).Items.ContainsKey(TemplateSection.TemplateInfo.Keys.Name) Then
				m_Name = CType(section, TemplateSection.TemplateInfo).Items.Item(TemplateSection.TemplateInfo.Keys.Name).Value
			End If

			' From here, each section found in the workbook is stored whole, together with its
			' valid items.
			If ExcelEngine.TryLoadSection(TemplateSections.ModelAuthor, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.ModelLicense, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.BuiltInTemplates, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.ApplicationConfiguration, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.IfcImportSettings, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.IfcImportConfiguration, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.IfcExportSettings, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddIdentitySourcesToCube, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddIdentitiesToCube, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddPropertySetIdentitiesToCube, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddElementQuantityIdentitiesToCube, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddMetadataToIdentitiesInCube, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.SetUnits, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddColumnsToTables, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddIdentitiesToTables, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddIdentitiesToColumns, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.SwapColumns, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.TrimStringCellValues_BeforeCopy, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.FindAndReplaceStringCellValues_BeforeCopy, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.SetCellValuesBasedOnStringValues_BeforeCopy, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.CopyCellValues, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.TrimStringCellValues_AfterCopy, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.FindAndReplaceStringCellValues_AfterCopy, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.SetCellValuesBasedOnStringValues_AfterCopy, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.RotateSite, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.MoveAndRotateSite, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.MoveAndRotateProject, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.IncludeExcludeRowViewsBasedOnTableView, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.IncludeExcludeRowViewsBasedOnStringValues, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.IncludeExcludeRowViewsBasedOnBooleanValues, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If
			If ExcelEngine.TryLoadSection(TemplateSections.IncludeExcludeColumnViews, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If
			If ExcelEngine.TryLoadSection(TemplateSections.SetAppearancesForRowViewsBasedOnTableView, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.SetAppearancesForRowViewsBasedOnStringValues, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.SetAppearancesForRowViewsBasedOnBooleanValues, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.RequireTableViews, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.RequireColumnViews, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.RulesForStringCellValues, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AssignGroupsToGroupCategories, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddClassificationSystems, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			If ExcelEngine.TryLoadSection(TemplateSections.AddGroupCategories, wb, m_SubstitutionLists, variables, section) Then
				AddSectionAndItemsToList(section)
			End If

			' Enrichment uses its own loader and typed output, and it is always the last section
			' added.
			If ExcelEngine.TryLoadEnrichmentSection(wb, m_SubstitutionLists, variables, enrichment) Then
				AddSectionAndItemsToList(enrichment)
			End If

			result = True
		Catch ex As Exception
			' The exception is reported, not rethrown, so the caller sees only the False result.
			Application.ReportError("Loading the template failed", ex)
			result = False
		End Try

		' Runs whether or not loading failed, because the exception was already caught.
		rgLoadTemplate.End()
		Return result
	End Function

	Public Function LoadTemplateFromXmlFile(fileName As String) As Boolean
		' Calls the full overload with an empty variables dictionary.
		Return LoadTemplateFromXmlFile(fileName, New Dictionary(Of String, String))
	End Function

	Public Function LoadTemplateFromXmlFile(fileName As String, variables As Dictionary(Of String, String)) As Boolean
		Dim result As Boolean
		Dim rgLoadTemplate As New ReportGroup("Loading template")

		Try
			m_Items = New List(Of TemplateItemBase)
			m_Sections = New List(Of TemplateSectionBase)
			m_SubstitutionLists = New Dictionary(Of String, List(Of String))

			' XML items go straight into m_Items without sections, so m_Sections stays empty and
			' CreateExcelFile has no sections to write after an XML load.
			XmlEngine.ReadTemplateItemsFromXMLFile(fileName, m_Items)

			m_DefineGroups = New List(Of DefineGroup)
			' Only items accepted by GetValidTemplateItems become defined groups.
			For Each definedGroup As DefineGroup In GetValidTemplateItems(Of DefineGroup)()
				m_DefineGroups.Add(definedGroup)
			Next

			result = True
		Catch ex As Exception
			Application.ReportError("Loading the template failed", ex)
			result = False
		End Try

		rgLoadTemplate.End()
		Return result
	End Function

	''' <summary>
	''' The section is stored even if none of its items are valid; invalid items are skipped, so
	''' m_Items holds only items whose IsValid is True.
	''' </summary>
	Private Sub AddSectionAndItemsToList(section As TemplateSection.TemplateSectionBase)
		m_Sections.Add(section)

		For Each item As TemplateItemBase In section.ItemsAsBase
			If Not item.IsValid Then
				Continue For
			End If
			m_Items.Add(item)
		Next
	End Sub

	Public Function CreateExcelFile(fileName As String) As Boolean
		' Writes the sections of the last Excel load using TemplateTemplateFile; m_Sections is
		' Nothing until a load method has run.
		Return ExcelEngine.WriteSectionsToExcel(m_Sections, TemplateTemplateFile, fileName)
	End Function

	Public Shared Function ApplyTemplateFromFile(modelView As ModelView, fileName As String) As Boolean
		' Uses no variables and a default ConfigTemplate.
		Return ApplyTemplateFromFile(modelView, fileName, New Dictionary(Of String, String), New ConfigTemplate())
	End Function

	Public Shared Function ApplyTemplateFromFile(modelView As ModelView, fileName As String, variables As Dictionary(Of String, String)) As Boolean
		Return ApplyTemplateFromFile(modelView, fileName, variables, New ConfigTemplate())
	End Function

	''' <summary>
	''' Returns True once any template in the stack has gone through every apply phase without an
	''' exception. Every error is reported, and the method does not throw.
	''' </summary>
	Public Shared Function ApplyTemplateFromFile(modelView As ModelView, fileName As String, variables As Dictionary(Of String, String), configuration As ConfigTemplate) As Boolean
		Dim result As Boolean
		Dim engine As TemplateEngine = Nothing
		Dim templates As List(Of String) = Nothing

		Dim hasModelViewChanges As Boolean
		Dim hasModelDataValidationChanges As Boolean
		Dim hasModelDataChanges As Boolean
		Dim hasModelSchemaChanges As Boolean
		Dim createdGroups As Boolean
		Dim hasInvalidTemplate As Boolean
		Dim unitDefaults As Dictionary(Of UnitType, UnitDefinitionBase)
		Dim unitDefinitions As Dictionary(Of UnitType, UnitDefinitionBase)
		Dim processName As String
		Dim processEvents As List(Of EventLogItemEventArgs)
		Dim addedRefs As Dictionary(Of String, HashSet(Of String))
		Dim addedCols As HashSet(Of ColumnView)

		Dim issueSteps As ProgressStepCollection = Nothing

		' The engine is not read-only and starts listening before any work, so events raised
		' during resolving, loading and applying are all collected.
		engine = New TemplateEngine(False, configuration)
		engine.StartListeningToTemplateEvents()
		Dim info As TemplateInfo
		Dim fileGroup As New ReportGroup("Applying template from file")
		processName = "Applying template from file: " & fileName

		Try
			' An unknown type gives an empty stack that is marked invalid. An Excel file may
			' resolve to several template files; the other types always give a one-file stack.
			Select Case GetTemplateType(fileName)
				Case TemplateType.Unknown
					templates = New List(Of String)
					hasInvalidTemplate = True
				Case TemplateType.Excel
					templates = ResolveTemplateStackFromExcelFile(fileName)
				Case TemplateType.Xml
					templates = New List(Of String)
					templates.Add(fileName)
				Case TemplateType.ArchiveExcel
					templates = New List(Of String)
					templates.Add(fileName)
				Case TemplateType.ArchiveXml
					templates = New List(Of String)
					templates.Add(fileName)
			End Select

			' Each file's signature is checked, and one bad signature stops the whole stack from
			' being applied.
			For Each template As String In templates
				If Not TemplateEngine.ValidateTemplateSignature(template) Then
					hasInvalidTemplate = True
					Application.ReportError(String.Format("The signature of template file {0} is not valid", template))
				End If
			Next

			If Not hasInvalidTemplate Then
				' One template: progress is 8 units, matching the eight Forward calls made during
				' a single apply.
				If templates.Count = 1 Then
					info = GetTemplateInfo(fileName)
					If info Is Nothing Then
						hasInvalidTemplate = True
					Else
						' The display name always comes from the top-level file, even when the
						' stack has several files.
						Dim totalTemplateName As String = GetTemplateInfo(fileName).Name
						Application.Progress.Start(String.Format("Applying template|{0}", totalTemplateName), 8, ProgressUiSettings.ImmediateDialog)
						processName = "Applying template: " & totalTemplateName
					End If

				Else
					' Several templates: one progress step per template and 8 units each. For
					' example, 3 templates give 24 units and 3 named steps.
					issueSteps = New ProgressStepCollection()
					For Each template As String In templates
						info = GetTemplateInfo(template)
						If info Is Nothing Then
							hasInvalidTemplate = True
						Else
							issueSteps.Add(New ProgressStep(info.Name))
						End If
					Next
					Dim totalTemplateName As String = GetTemplateInfo(fileName).Name
					Application.Progress.Start(String.Format("Applying template|{0}", totalTemplateName), 8 * templates.Count, issueSteps)
					processName = "Applying template: " & totalTemplateName
				End If
				' A template with no info blocks the whole stack here, after progress has already
				' started; Done below still closes it.
				If Not hasInvalidTemplate Then
					' These collections are shared by every template in the stack, so later
					' templates see the references and columns added by earlier ones.
					addedRefs = New Dictionary(Of String, HashSet(Of String))
					addedCols = New HashSet(Of ColumnView)
					For Each template As String In templates
						Dim rgLoadTemplateFromFile As New ReportGroup(String.Format("Processing template {0}", template))
						' The same engine loads each template in turn. A load that returns False
						' skips applying that template but does not stop the loop.
						If engine.LoadTemplateFromFile(template, variables) Then
							Dim rgApplyTemplateFromFile As New ReportGroup("Applying template")
							Try
								' Both unit maps are resolved before any change. Model units are
								' applied only when unitDefaults has entries, and template units
								' are passed to the data and group phases.
								unitDefaults = engine.ResolveModelUnits()
								unitDefinitions = engine.ResolveTemplateUnits()
								' Built-in tools of each sequence run at fixed points: before
								' settings, before schema changes, before model view changes,
								' before validation, and after everything.
								engine.ApplyToolsOfSequence(BuiltInTemplateSequence.BeforeTemplate, modelView)
								engine.ApplyToSettings(modelView)
								Application.Progress.Info = "Creating resources"
								If engine.HasCubeItems Then
									engine.ApplyToCube(modelView.Cube)
								End If
								Application.Progress.Forward(1)
								Application.Progress.Info = "Editing model schema"
								engine.ApplyToolsOfSequence(BuiltInTemplateSequence.BeforeModelChanges, modelView)
								If engine.HasModelSchemaItems Then
									engine.ApplyToModelSchema(modelView, addedRefs)
									hasModelSchemaChanges = True
								End If
								Application.Progress.Forward(1)
								Application.Progress.Info = "Editing model data"
								If unitDefaults.Count > 0 Then
									' This assignment replaces any True left by an earlier
									' template, while the other change flags, declared outside the
									' loop, stay True once set.
									hasModelDataChanges = engine.ApplyModelUnits(modelView.Model, unitDefaults)
								End If
								If engine.HasModelDataItems Then
									engine.ApplyToModelData(modelView, unitDefinitions)
									hasModelDataChanges = True
								End If
								Application.Progress.Forward(1)
								Application.Progress.Info = "Reloading model after edits"
								' Two units are advanced here, the second for the reload step,
								' which has no work at this point.
								Application.Progress.Forward(1)
								Application.Progress.Info = "Creating groups"
								' Apply defines the groups and assigns them to their categories (then group columns,
								' enrichment, metadata and cell values).
								If engine.Apply(unitDefinitions, modelView) Then createdGroups = True
								Application.Progress.Forward(1)
								Application.Progress.Info = "Editing model view"
								engine.ApplyToolsOfSequence(BuiltInTemplateSequence.BeforeModelViewChanges, modelView)
								If engine.HasModelViewItems Then
									' Model view changes set createdGroups too, so they also
									' trigger the reload below.
									engine.ApplyToModelView(modelView, addedRefs, addedCols)
									createdGroups = True
								End If
								Application.Progress.Forward(1)
								Application.Progress.Info = "Applying model validation"
								engine.ApplyToolsOfSequence(BuiltInTemplateSequence.BeforeModelViewValidation, modelView)
								If engine.HasModelDataValidationItems Then
									engine.ApplyValidation(modelView, addedCols)
									hasModelDataValidationChanges = True
								End If
								engine.ApplyToolsOfSequence(BuiltInTemplateSequence.AfterTemplate, modelView)
								Application.Progress.Forward(1)
								Application.Progress.Info = "Reloading model view after edits"
								' The model is reloaded only when a change flag is set; a template
								' that changed nothing skips the reload.
								If hasModelDataValidationChanges OrElse createdGroups OrElse hasModelDataChanges OrElse hasModelSchemaChanges Then
									modelView.ReloadModel(False, False, False)
								End If
								If templates.Count > 1 Then
									' In a stack, StepComplete moves to the next named step except
									' on the last one. A single template takes its eighth Forward
									' instead.
									If Application.Progress.CurrentStepNumber <> Application.Progress.Steps.Count - 1 Then
										Application.Progress.StepComplete()
									End If
								Else
									Application.Progress.Forward(1)
								End If

								' result is never reset, so a later failing template does not turn
								' an earlier success into False.
								result = True
							Catch ex As Exception
								' A failure inside one template is reported, and the loop goes on
								' with the next template.
								Application.ReportError("Applying template from file failed with the following message: " & ex.Message)
							End Try
							rgApplyTemplateFromFile.End()
						End If
						rgLoadTemplateFromFile.End()
					Next
				End If
			End If
		Catch ex As Exception
			Application.ReportError("Applying template from file failed with the following message: " & ex.Message)
		End Try
		' Runs on every path, because both Try blocks catch their exceptions, including when
		' progress was never started.
		Application.Progress.Done()
		fileGroup.End()
		If engine IsNot Nothing Then engine.StopListeningToTemplateEvents()
		processEvents = New List(Of EventLogItemEventArgs)
		If engine Is Nothing Then
			processEvents = New List(Of EventLogItemEventArgs)
		Else
			' The engine's events are copied into a new list before being handed to the broker.
			processEvents = New List(Of EventLogItemEventArgs)(engine.TemplateEvents)
		End If
		' Events are filed under the template's display name when it was read, otherwise under the
		' file path.
		TemplateEventsBroker.Create().SetEvents(processName, processEvents)
		Return result
	End Function

#End Region

End Class
