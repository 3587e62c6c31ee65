' Loads one named section of an Excel template workbook into a TemplateSectionBase object and
' reports how many of its items are valid. TryLoadSection first maps the requested section to a
' result object, the worksheet names it may sit on and the header markers that open it. FindSheet
' and FindSectionRows then locate the sheet and the first row. The loop hands each row to the
' reader for that section, and afterwards stamps the newest item with a source position and a
' report action. Reporting is wrapped in a report group that is opened only after the section is
' found and is always closed in Finally.
Imports Simplebim.Core.Common
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Application
Imports Microsoft.VisualBasic.CompilerServices
Imports Infragistics.Documents.Excel
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection

Namespace Excel
Partial Public Class ExcelEngine

  ''' <summary>
  ''' Returns False when no allowed sheet exists, when no marker is found or when any exception is
  ''' thrown; otherwise it returns result.IsValid. The result object is created and assigned before
  ''' the sheet search, so the caller receives an empty section object even when this returns False.
  ''' The substitution dictionary is passed ByVal, so replacing it further down affects only the
  ''' rows this call reads later, not the caller's variable.
  ''' </summary>
  Public Shared Function TryLoadSection(ByVal section As TemplateSections, ByVal workbook As Workbook, ByVal substitution As Dictionary(Of String, List(Of String)), ByVal variables As Dictionary(Of String, String), ByRef result As TemplateSectionBase) As Boolean

    ' Both lists are filled by the Select Case below and are read only by FindSheet and
    ' FindSectionRows.
    Dim validWorksheetNames As New List(Of String)
    Dim validMarkers As New List(Of String)
    ' The value is handed to FindSectionRows. It is set to 0 for TemplateInfo, ModelAuthor and
    ' ModelLicense and stays 1 for every other section.
    Dim loadStartCell As Integer = 1
    Dim startRow As Integer
    ' The counter is never reset when a readable row appears, so the limit of 100 applies to all
    ' empty rows seen since the section start, not to consecutive ones.
    Dim emptyRowCount As Integer
    ' This flag lets Finally close the report group only when StartReportGroup has actually run,
    ' so an early return before the marker is found does not end a group that was never opened.
    Dim groupStarted As Boolean

    Try

      ' The version is read once per call and passed only to the AddColumnsToTables and
      ' DefineGroupsBasedOnPropertyValues readers. A version string that cannot be parsed throws
      ' here and is handled by the Catch.
      Dim templateVersionString As String = GetTemplateVersion(workbook)
      Dim templateVersion As New Belritro.Simplebim.Developer.Core.Version(templateVersionString)

      ' Each case sets three things together: the concrete result type, the sheet names to search
      ' and every accepted header marker. Adding a section means adding a case here and a matching
      ' reader case in the loop below.
      Select Case section
        Case TemplateSections.TemplateInfo
          result = New TemplateSection.TemplateInfo
          validWorksheetNames.Add("Settings")
          validWorksheetNames.Add("Info")
          validMarkers.Add("template")
          ' The three header sections use a start cell of 0 and may be found on either the
          ' Settings sheet or the Info sheet.
          loadStartCell = 0
        Case TemplateSections.ModelAuthor
          result = New ModelAuthor
          validWorksheetNames.Add("Settings")
          validWorksheetNames.Add("Info")
          validMarkers.Add("model author")
          loadStartCell = 0
        Case TemplateSections.ModelLicense
          result = New ModelLicense
          validWorksheetNames.Add("Settings")
          validWorksheetNames.Add("Info")
          validMarkers.Add("model license")
          loadStartCell = 0
        Case TemplateSections.DependsOnTemplates
          result = New DependsOnTemplates
          validWorksheetNames.Add("Settings")
          validMarkers.Add("depends on templates")
        ' Either marker, "built-in templates" or "tools", opens the same BuiltInTemplates section.
        Case TemplateSections.BuiltInTemplates
          result = New BuiltInTemplates
          validWorksheetNames.Add("Settings")
          validMarkers.Add("built-in templates")
          validMarkers.Add("tools")
        Case TemplateSections.IfcImportSettings
          result = New IfcImportSettings
          validWorksheetNames.Add("Settings")
          validMarkers.Add("ifc import settings")
        Case TemplateSections.IfcImportConfiguration
          result = New IfcImportConfigurations
          validWorksheetNames.Add("Settings")
          validMarkers.Add("ifc import configuration (advanced)")
        Case TemplateSections.IfcExportSettings
          result = New IfcExportSettings
          validWorksheetNames.Add("Settings")
          validWorksheetNames.Add("Info")
          validMarkers.Add("ifc export settings")
        Case TemplateSections.AddIdentitySourcesToCube
          result = New AddIdentitySourcesToCube
          validWorksheetNames.Add("Resources")
          validMarkers.Add("add identity source")
        Case TemplateSections.AddIdentitiesToCube
          result = New AddCustomIdentitiesToCube
          validWorksheetNames.Add("Resources")
          validMarkers.Add("add identity")
        Case TemplateSections.AddPropertySetIdentitiesToCube
          result = New AddPropertySetIdentitiesToCube
          validWorksheetNames.Add("Resources")
          validMarkers.Add("add identity (for ifc propertyset)")
        Case TemplateSections.AddElementQuantityIdentitiesToCube
          result = New AddElementQuantityIdentitiesToCube
          validWorksheetNames.Add("Resources")
          validMarkers.Add("add identity (for ifc element quantity)")
        Case TemplateSections.AddMetadataToIdentitiesInCube
          result = New SetOrRemoveMetadataItems
          validWorksheetNames.Add("Resources")
          validMarkers.Add("add identity metadata")
        Case TemplateSections.SetUnits
          result = New SetUnits
          validWorksheetNames.Add("Model")
          validMarkers.Add("set units")
        Case TemplateSections.AddColumnsToTables
          result = New AddColumnsToTables
          validWorksheetNames.Add("Model")
          validMarkers.Add("add property to object")
          validMarkers.Add("add property to object class or group")
        Case TemplateSections.AddIdentitiesToTables
          result = New AddIdentitiesToTables
          validWorksheetNames.Add("Model")
          validMarkers.Add("add identity to object")
        Case TemplateSections.AddIdentitiesToColumns
          result = New AddIdentitiesToColumns
          validWorksheetNames.Add("Model")
          validMarkers.Add("add identity to property")
        Case TemplateSections.SwapColumns
          result = New SwapColumns
          validWorksheetNames.Add("Model")
          validMarkers.Add("swap property values")
        ' The Before and After variants share one result class and differ only in the
        ' BeforeOrAfter argument and their markers. The reader case below handles both the same
        ' way.
        Case TemplateSections.TrimStringCellValues_BeforeCopy
          result = New TrimStringCellValues(BeforeOrAfter.Before)
          validWorksheetNames.Add("Model")
          validMarkers.Add("trim text property values (before copy)")
        Case TemplateSections.FindAndReplaceStringCellValues_BeforeCopy
          result = New FindAndReplaceStringCellValues(BeforeOrAfter.Before)
          validWorksheetNames.Add("Model")
          validMarkers.Add("find and replace property values (before copy)")
          validMarkers.Add("find and replace text property values (before copy)")
        Case TemplateSections.SetCellValuesBasedOnStringValues_BeforeCopy
          result = New SetCellValuesBasedOnStringValues(BeforeOrAfter.Before)
          validWorksheetNames.Add("Model")
          validMarkers.Add("set property values (before copy)")
          validMarkers.Add("set property values based on text property value (before copy)")
        Case TemplateSections.CopyCellValues
          result = New CopyCellValues
          validWorksheetNames.Add("Model")
          validMarkers.Add("copy property values")
        Case TemplateSections.TrimStringCellValues_AfterCopy
          result = New TrimStringCellValues(BeforeOrAfter.After)
          validWorksheetNames.Add("Model")
          validMarkers.Add("trim text property values (after copy)")
        Case TemplateSections.FindAndReplaceStringCellValues_AfterCopy
          result = New FindAndReplaceStringCellValues(BeforeOrAfter.After)
          validWorksheetNames.Add("Model")
          ' This marker has no "(after copy)" suffix. In the reader switch, this marker and the
          ' before-copy one select "OLD", while the markers that include "text" select "3.1".
          validMarkers.Add("find and replace property values")
          validMarkers.Add("find and replace text property values (after copy)")
        Case TemplateSections.SetCellValuesBasedOnStringValues_AfterCopy
          result = New SetCellValuesBasedOnStringValues(BeforeOrAfter.After)
          validWorksheetNames.Add("Model")
          validMarkers.Add("set property values")
          validMarkers.Add("set property values based on text property value (after copy)")
        Case TemplateSections.MoveAndRotateSite
          result = New MoveAndRotate(MoveAndRotateTarget.Site)
          validWorksheetNames.Add("Model")
          validMarkers.Add("move and rotate site")
        Case TemplateSections.MoveAndRotateProject
          result = New MoveAndRotate(MoveAndRotateTarget.Project)
          validWorksheetNames.Add("Model")
          validMarkers.Add("move and rotate project")
        ' RotateSite builds the same MoveAndRotate object with the Site target as
        ' MoveAndRotateSite. The two differ only in the True flag passed to the reader in the
        ' loop.
        Case TemplateSections.RotateSite
          result = New MoveAndRotate(MoveAndRotateTarget.Site)
          validWorksheetNames.Add("Model")
          validMarkers.Add("rotate site around pivot point")
        Case TemplateSections.IncludeExcludeRowViewsBasedOnTableView
          result = New IncludeExcludeTableViews
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("include/exclude object")
          validMarkers.Add("include/exclude objects based on object class")
          validMarkers.Add("include/exclude objects based on object class or group")
        Case TemplateSections.IncludeExcludeRowViewsBasedOnStringValues
          result = New IncludeExcludeRowViewsBasedOnStringValues
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("include/exclude objects based on text property value")
        Case TemplateSections.IncludeExcludeRowViewsBasedOnBooleanValues
          result = New IncludeExcludeRowViewsBasedOnBooleanValues
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("include/exclude objects based on yes/no property value")
        Case TemplateSections.IncludeExcludeColumnViews
          result = New IncludeExcludeColumnViews
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("include/exclude property")
        Case TemplateSections.SetAppearancesForRowViewsBasedOnTableView
          result = New SetApperancesForRowViews
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("set object color and transparency")
          validMarkers.Add("set object color and transparency based on object class")
          validMarkers.Add("set object color and transparency based on object class or group")
        ' This section accepts the same "set object color and transparency" marker as
        ' SetAppearancesForRowViewsBasedOnTableView. Which one matches a given sheet therefore
        ' depends only on which section the caller requests.
        Case TemplateSections.SetAppearancesForRowViewsBasedOnStringValues
          result = New SetAppearanceForRowViewBasedOnStringValues
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("set object color and transparency")
          validMarkers.Add("set object color and transparency based on text property value")
        Case TemplateSections.SetAppearancesForRowViewsBasedOnBooleanValues
          result = New SetAppearancesForRowViewsBasedOnBooleanValues
          validWorksheetNames.Add("ModelView")
          validMarkers.Add("set object color and transparency based on yes/no property value")
        Case TemplateSections.RequireTableViews
          result = New RequireTableViews
          validWorksheetNames.Add("Validation")
          validMarkers.Add("required object types")
          validMarkers.Add("required object classes")
          validMarkers.Add("required objects")
        Case TemplateSections.RequireColumnViews
          result = New RequireColumnViews
          validWorksheetNames.Add("Validation")
          validMarkers.Add("required properties")
        Case TemplateSections.RulesForStringCellValues
          result = New RulesForStringCellValues
          validWorksheetNames.Add("Validation")
          validMarkers.Add("allowed text property values")
          validMarkers.Add("rules for text property values")
        Case TemplateSections.SubstitutionLists
          result = New SubstitutionLists
          validWorksheetNames.Add("Substitution")
          validMarkers.Add("substitution lists")
        Case TemplateSections.DefineGroupsBasedOnPropertyValues
          result = New DefineGroupsBasedOnPropertyValues
          validWorksheetNames.Add("Groups")
          validMarkers.Add("define groups based on property values")
        Case TemplateSections.ApplicationConfiguration
          result = New ApplicationConfigurations
          validWorksheetNames.Add("Settings")
          validMarkers.Add("application configuration (advanced)")
        Case TemplateSections.AssignGroupsToGroupCategories
          result = New AssignGroupsToGroupCategories
          validWorksheetNames.Add("Groups")
          validMarkers.Add("map group to ifc group")
          validMarkers.Add("assign groups to group categories")
        Case TemplateSections.AddClassificationSystems
          result = New AddClassificationSystems
          validWorksheetNames.Add("Groups")
          validMarkers.Add("add classification systems")
        Case TemplateSections.AddGroupCategories
          result = New AddGroupCategories
          validWorksheetNames.Add("Groups")
          validMarkers.Add("add group categories")
      End Select

      ' find the sheet that can contain that type of template section:
      Dim sheet As Worksheet = Nothing
      ' A missing sheet returns False without starting a report group, so nothing is logged for
      ' that case.
      If Not FindSheet(validWorksheetNames, workbook, sheet) Then Return False

      ' find the starting row number for the template section:
      Dim parentSectionName As String = String.Empty

      ' FindSectionRows fills startRow and also returns the matched marker text in
      ' parentSectionName. The loop later compares that text with literal markers to choose the
      ' row format string, so those literals must stay identical to the ones in the lists above.
      If Not FindSectionRows(validMarkers, sheet, loadStartCell, startRow, parentSectionName) Then Return False

      ' The group label combines the sheet name with the marker that was actually found, for
      ' example "Loading template section - Model / copy property values".
      StartReportGroup(String.Format("Loading template section - {0} / {1}", sheet.Name, parentSectionName))
      groupStarted = True

      ' load the items from the template section by reading all rows from startRow until 100 empty rows are found:
      Do Until emptyRowCount >= 100
        ' The step is reset to 1 for every row. Readers that receive rowIndexStep may change it
        ' for this row only.
        Dim rowIndexStep = 1
        ' startRow is used directly as the Rows index, and that index is zero-based.
        Dim worksheetRow = sheet.Rows(startRow)

        Dim canBeread As Boolean = False
        Dim operators As String = Nothing
        ' Cell 1 holds the operator flags. Only f, w and n are recognised, and only strings
        ' shorter than three characters are accepted as flags.
        If worksheetRow.Cells(1).Value IsNot Nothing Then
          operators = GetCellValue(worksheetRow.Cells(1), True, variables)

          ' A leading asterisk marks the row as skipped. It is neither read nor counted as empty,
          ' so a run of commented rows never ends the section.
          If operators.StartsWith("*") Then
            canBeread = False
          ElseIf operators.Length >= 3 OrElse (Not operators.Contains("f") AndAlso Not operators.Contains("w") AndAlso Not operators.Contains("n")) Then
            ' Any other text in the flag cell is taken as the end of the section, for example the
            ' next section's header. For example, "fw" has two characters and contains f, so the
            ' row is read, while "abc" (three characters) or "x" (no flag letter) stops the loop.
            Exit Do
          Else
            canBeread = True
          End If
        ElseIf worksheetRow.Cells(2).Value IsNot Nothing Then
          ' When the flag cell is empty, a value in cell 2 alone makes the row readable, and
          ' operators stays Nothing for it.
          canBeread = True
        Else
          ' A MoveAndRotate row may leave cells 1 and 2 empty and give only transformation values
          ' in cells 3 to 5. Such a row is read instead of being counted as empty.
          If (section = TemplateSections.MoveAndRotateProject OrElse section = TemplateSections.MoveAndRotateSite OrElse section = TemplateSections.RotateSite) AndAlso
             (worksheetRow.Cells(3).Value IsNot Nothing OrElse worksheetRow.Cells(4).Value IsNot Nothing OrElse worksheetRow.Cells(5).Value IsNot Nothing) Then
            ' no nothing for empty rows if MoveAndRotate transformation values are given
            canBeread = True
          ElseIf section = TemplateSections.AddIdentitiesToCube OrElse section = TemplateSections.AddPropertySetIdentitiesToCube OrElse section = TemplateSections.AddElementQuantityIdentitiesToCube Then
            ' The three identity-to-cube sections also accept a row whose only value is in cell 3.
            If worksheetRow.Cells(3).Value IsNot Nothing Then
              canBeread = True
            Else
              emptyRowCount += 1
            End If
          Else
            ' In every other section, a row with empty cells 1 and 2 counts toward the 100-row
            ' stop.
            emptyRowCount += 1
          End If
        End If

        ' startRow still advances at the bottom of the loop for skipped and empty rows, because
        ' the increment sits outside this If.
        If canBeread Then

          ' Normally, the row index is increased with one for each row,
          ' but for some sections it can be increased by more than one when the row holds more than one record.

          ' try to load the next record of the template section:
          Dim positionMark As String = String.Format("Sheet='{0}', Row={1}", sheet.Name, startRow + 1)
          ' The item count is captured before the reader runs so the code afterwards can tell
          ' whether this row added an item. If a reader adds several items from one row, only the
          ' last one gets the position and report action.
          Dim reportedItemCount As Integer = result.ItemCount

          ' Each case casts result back to the type created in the first Select Case for the same
          ' section. A mismatch between the two switches throws InvalidCastException, which the
          ' Catch reports.
          Select Case section
            Case TemplateSections.TemplateInfo
              TryLoadModelInfoItem(worksheetRow, CType(result, TemplateSection.TemplateInfo), variables)
            Case TemplateSections.ModelAuthor
              TryLoadModelAuthorItem(worksheetRow, CType(result, ModelAuthor), variables)
            Case TemplateSections.ModelLicense
              TryLoadModelLicensingItem(worksheetRow, CType(result, ModelLicense), variables)
            Case TemplateSections.DependsOnTemplates
              TryLoadDependsOnItem(worksheetRow, CType(result, DependsOnTemplates), variables)
            Case TemplateSections.BuiltInTemplates
              ReadBuiltInTemplates(sheet, worksheetRow, CType(result, BuiltInTemplates), substitution, variables, rowIndexStep)
            Case TemplateSections.ApplicationConfiguration
              TryLoadAppConfigItem(sheet, worksheetRow, CType(result, ApplicationConfigurations), variables)
            Case TemplateSections.IfcImportSettings
              TryLoadIfcImportSectionSettingsItem(sheet, worksheetRow, CType(result, IfcImportSettings), variables)
            Case TemplateSections.IfcImportConfiguration
              TryLoadIfcImportConfigItem(sheet, worksheetRow, CType(result, IfcImportConfigurations), variables)
            Case TemplateSections.IfcExportSettings
              AddIfcExportSettingItem(sheet, worksheetRow, CType(result, IfcExportSettings), variables)
            Case TemplateSections.AddIdentitySourcesToCube
              AddIdentitySourceItem(sheet, worksheetRow, CType(result, AddIdentitySourcesToCube), variables)
            Case TemplateSections.AddIdentitiesToCube
              AddCustomIdentityItem(sheet, worksheetRow, CType(result, AddCustomIdentitiesToCube), variables)
            Case TemplateSections.AddPropertySetIdentitiesToCube
              AddPropertySetIdentityItem(sheet, worksheetRow, CType(result, AddPropertySetIdentitiesToCube), variables)
            Case TemplateSections.AddElementQuantityIdentitiesToCube
              AddElementQuantityIdentityItem(sheet, worksheetRow, CType(result, AddElementQuantityIdentitiesToCube), variables)
            Case TemplateSections.AddMetadataToIdentitiesInCube
              AddMetadataItemToCube(sheet, worksheetRow, CType(result, SetOrRemoveMetadataItems), variables)
            Case TemplateSections.SetUnits
              AddUnit(sheet, worksheetRow, CType(result, SetUnits), variables)
            Case TemplateSections.AddColumnsToTables
              AddColumnsToTables(worksheetRow, CType(result, AddColumnsToTables), substitution, variables, templateVersion)
            Case TemplateSections.AddIdentitiesToTables
              AddIdentitiesToTables(sheet, worksheetRow, CType(result, AddIdentitiesToTables), substitution, variables)
            Case TemplateSections.AddIdentitiesToColumns
              AddIdentitiesToColumns(sheet, worksheetRow, CType(result, AddIdentitiesToColumns), substitution, variables)
            Case TemplateSections.SwapColumns
              SwapColumns(sheet, worksheetRow, CType(result, SwapColumns), substitution, variables)
            Case TemplateSections.TrimStringCellValues_BeforeCopy, TemplateSections.TrimStringCellValues_AfterCopy
              TrimStringCellValues(sheet, worksheetRow, CType(result, TrimStringCellValues), substitution, variables)
            Case TemplateSections.FindAndReplaceStringCellValues_BeforeCopy, TemplateSections.FindAndReplaceStringCellValues_AfterCopy
              ' The matched marker decides the row format. The two markers without "text" pass
              ' "OLD", and the two with "text" pass "3.1".
              If parentSectionName = "find and replace property values (before copy)" OrElse parentSectionName = "find and replace property values" Then
                FindAndReplaceStringCellValues(sheet, worksheetRow, CType(result, FindAndReplaceStringCellValues), "OLD", substitution, variables)
              Else
                FindAndReplaceStringCellValues(sheet, worksheetRow, CType(result, FindAndReplaceStringCellValues), "3.1", substitution, variables)
              End If
            Case TemplateSections.SetCellValuesBasedOnStringValues_BeforeCopy, TemplateSections.SetCellValuesBasedOnStringValues_AfterCopy
              ' This follows the same scheme: "set property values" and its before-copy form pass
              ' "OLD", while the "based on text property value" markers pass "3.1".
              If parentSectionName = "set property values (before copy)" OrElse parentSectionName = "set property values" Then
                SetCellValuesBasedOnStringValues(sheet, worksheetRow, CType(result, SetCellValuesBasedOnStringValues), "OLD", substitution, variables)
              Else
                SetCellValuesBasedOnStringValues(sheet, worksheetRow, CType(result, SetCellValuesBasedOnStringValues), "3.1", substitution, variables)
              End If
            Case TemplateSections.CopyCellValues
              CopyValues(sheet, worksheetRow, CType(result, CopyCellValues), substitution, variables)
            Case TemplateSections.MoveAndRotateSite
              MoveAndRotate(worksheetRow, CType(result, MoveAndRotate), MoveAndRotateTarget.Site, False, variables)
            Case TemplateSections.MoveAndRotateProject
              MoveAndRotate(worksheetRow, CType(result, MoveAndRotate), MoveAndRotateTarget.Project, False, variables)
            Case TemplateSections.RotateSite
              MoveAndRotate(worksheetRow, CType(result, MoveAndRotate), MoveAndRotateTarget.Site, True, variables)
            Case TemplateSections.IncludeExcludeRowViewsBasedOnTableView
              IncludeExcludeTableViews(sheet, worksheetRow, CType(result, IncludeExcludeTableViews), substitution, variables)
            Case TemplateSections.IncludeExcludeRowViewsBasedOnStringValues
              IncludeExcludeRowViewsBasedOnStringValues(sheet, worksheetRow, CType(result, IncludeExcludeRowViewsBasedOnStringValues), substitution, variables)
            Case TemplateSections.IncludeExcludeRowViewsBasedOnBooleanValues
              IncludeExcludeRowViewsBasedOnBooleanValues(sheet, worksheetRow, CType(result, IncludeExcludeRowViewsBasedOnBooleanValues), substitution, variables)
            Case TemplateSections.IncludeExcludeColumnViews
              IncludeExcludeColumnViews(sheet, worksheetRow, CType(result, IncludeExcludeColumnViews), substitution, variables)
            Case TemplateSections.SetAppearancesForRowViewsBasedOnTableView
              ' Only the shared marker "set object color and transparency" selects "OLD". The two
              ' longer object-class markers select "3.1".
              If parentSectionName = "set object color and transparency" Then
                SetApperancesForRowViews(sheet, worksheetRow, CType(result, SetApperancesForRowViews), "OLD", substitution, variables)
              Else
                SetApperancesForRowViews(sheet, worksheetRow, CType(result, SetApperancesForRowViews), "3.1", substitution, variables)
              End If
            Case TemplateSections.SetAppearancesForRowViewsBasedOnStringValues
              If parentSectionName = "set object color and transparency" Then
                ReadSetAppearanceForRowViewBasedOnStringValues(sheet, worksheetRow, CType(result, SetAppearanceForRowViewBasedOnStringValues), "OLD", substitution, variables)
              Else
                ReadSetAppearanceForRowViewBasedOnStringValues(sheet, worksheetRow, CType(result, SetAppearanceForRowViewBasedOnStringValues), "3.1", substitution, variables)
              End If
            Case TemplateSections.SetAppearancesForRowViewsBasedOnBooleanValues
              ReadSetAppearancesForRowViewsBasedOnBooleanValues(sheet, worksheetRow, CType(result, SetAppearancesForRowViewsBasedOnBooleanValues), substitution, variables)
            Case TemplateSections.RequireTableViews
              ReadRequireTableViews(sheet, worksheetRow, CType(result, RequireTableViews), substitution, variables)
            Case TemplateSections.RequireColumnViews
              ReadRequireColumnViews(worksheetRow, CType(result, RequireColumnViews), substitution, variables)
            Case TemplateSections.RulesForStringCellValues
              ' Here "allowed text property values" selects "3.1", and "rules for text property
              ' values" selects "4.0".
              If parentSectionName = "allowed text property values" Then
                ReadRulesForStringCellValues(worksheetRow, CType(result, RulesForStringCellValues), "3.1", substitution, variables, rowIndexStep)
              Else
                ReadRulesForStringCellValues(worksheetRow, CType(result, RulesForStringCellValues), "4.0", substitution, variables, rowIndexStep)
              End If
            Case TemplateSections.SubstitutionLists
              ReadSubstitutionLists(sheet, worksheetRow, CType(result, SubstitutionLists), substitution, variables, rowIndexStep)
              ' The dictionary is rebuilt after every substitution row, so later rows of the same
              ' section see all lists read so far.
              substitution = CType(result, SubstitutionLists).GetDictionary
            Case TemplateSections.DefineGroupsBasedOnPropertyValues
              ReadDefineGroupsBasedOnPropertyValues(sheet, worksheetRow, CType(result, DefineGroupsBasedOnPropertyValues), substitution, variables, templateVersion, rowIndexStep)
            Case TemplateSections.AssignGroupsToGroupCategories
              ReadAssignGroupsToGroupCategories(worksheetRow, CType(result, AssignGroupsToGroupCategories), substitution, variables)
            Case TemplateSections.AddClassificationSystems
              ReadAddClassificationSystems(worksheetRow, CType(result, AddClassificationSystems), variables, rowIndexStep)
            Case TemplateSections.AddGroupCategories
              InnerRead_AddGroupCategoriesRow(worksheetRow, CType(result, AddGroupCategories), variables)
          End Select

          ' Stamping happens only when the reader added an item for this row. Rows that add
          ' nothing are left unmarked.
          If result.ItemCount > reportedItemCount Then
            ' A source address already set by the reader is kept. Only items without one get the
            ' sheet and row mark built above.
            If Not result.Last.HasSourceAddress Then result.Last.SourceAddress = positionMark
            ' A report action chosen by the reader takes precedence. The flag cell is used only
            ' when the item still has None.
            If result.Last.ReportAction = ReportActionType.None Then
              ' Rows read without a flag cell default to Warning. Among the flags, f wins over w,
              ' and w wins over n. For example, "fw" gives Fail and "wn" gives Warning.
              If operators Is Nothing Then
                result.Last.ReportAction = ReportActionType.Warning
              ElseIf operators.Contains("f") Then
                result.Last.ReportAction = ReportActionType.Fail
              ElseIf operators.Contains("w") Then
                result.Last.ReportAction = ReportActionType.Warning
              ElseIf operators.Contains("n") Then
                result.Last.ReportAction = ReportActionType.None
              Else
                result.Last.ReportAction = ReportActionType.Warning
              End If
            End If
          End If
        End If
        ' The step is added after the row is handled, so a reader that consumed three rows moves
        ' startRow past all of them before the next iteration.
        startRow += rowIndexStep
      Loop

      ' Assigning to the function name sets the return value without leaving, so the summary
      ' report below still runs.
      TryLoadSection = result.IsValid
      ' An empty section returns its IsValid value without printing a count line. A non-empty one
      ' reports totals, for example "5 items found, 4 valid, 1 invalid".
      If Not result.IsEmpty Then
        ReportInformation(String.Format("{0} items found, {1} valid, {2} invalid", result.ItemCount, result.ValidItemCount, result.InvalidItemCount))
      End If
    Catch ex As Exception
      ' Any failure while reading, casting or parsing the version is reported with the exception
      ' message, and the half-filled result stays in the ByRef parameter.
      ReportError(String.Format("Loading the template section failed with the following message: {0}", ex.Message))
      Return False
    Finally
      ' This runs on every exit path, including the early Return False inside the Try, so a group
      ' opened at the marker is always closed.
      If groupStarted Then EndReportGroup()
    End Try
  End Function

End Class
End Namespace
