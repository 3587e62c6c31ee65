' Reads and writes template workbooks through the Infragistics Excel library: it reads
' group-category rows into a section, overwrites template metadata values in the settings sheet of
' an existing file, and locates sheets and section title rows for the writer. Every row scan
' follows one layout. The cell at index 1 holds a section title, the cell at index 2 holds a field
' name or data, and a scan stops after 100 blank rows. FindSheet must run before FindSectionRows,
' which then returns the first row to process inside that sheet. GetCellValue is the shared path
' from a cell to text, applying trimming and renaming substitutions.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports Infragistics.Documents.Excel
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Identities
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Excel

    Partial Public Class ExcelEngine

        ''' <summary>
        ''' Monitor object for the SyncLock in SetTemplateInfoToExcelFile, which holds it across
        ''' loading, editing and saving the workbook.
        ''' </summary>
        Private Shared Locker As Object

        ''' <summary>
        ''' Reads one data row: cells at index 2, 3 and 4 give key, name and category, each trimmed
        ''' and passed through the renamings in s. A missing key or name only raises a warning and
        ''' the item is still added, so False means only that an exception occurred.
        ''' </summary>
        Private Shared Function InnerRead_AddGroupCategoriesRow(e As WorksheetRow, o As TemplateSection.AddGroupCategories, s As Dictionary(Of String, String)) As Boolean
            Try

                'step 1: read the fields from the row
                Dim TmpGroupKey As String = GetCellValue(e.Cells.Item(2), True, s)
                ' Values are read before any check so that the item can be built from them
                ' whatever the validation says.
                Dim TmpGroupName As String = GetCellValue(e.Cells.Item(3), True, s)
                ' The category is never validated, so an empty category is accepted without a
                ' warning.
                Dim TmpGroupCategory As String = GetCellValue(e.Cells.Item(4), True, s)

                'step 3: set item (create a copy)
                Dim ReadItem As New TemplateItem.AddGroupCategory(TmpGroupKey, TmpGroupName, TmpGroupCategory)

                'step 2: validate the model (give warnings for all warnings)
                If String.IsNullOrWhiteSpace(TmpGroupKey) Then
                    ' e.Index is zero-based, so adding 1 gives the row number Excel shows; Index 4
                    ' reports as "Row 5".
                    ReportWarning($"Row {e.Index + 1}: Missing Group Category Key")
                End If
                If String.IsNullOrWhiteSpace(TmpGroupName) Then
                    ReportWarning($"Row {e.Index + 1}: Missing Group Category Name")
                End If

                'step 3: set item (create a copy)
                o.Items.Add(ReadItem)
                ' True even after warnings, so callers can't use the result to detect missing
                ' fields.
                Return True

            Catch ex As Exception
                ' The exception is handed off with the one-based row number and the row is
                ' skipped, so one bad row doesn't stop the caller from reading the rest.
                IgnoreException(e.Index + 1, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rewrites the template metadata in place. Rows are scanned, a value in the cell at index
        ''' 1 becomes the current section title, and under the "Template" title the field name in
        ''' cell 2 selects which info value goes into cell 3. The file is then saved over the same
        ''' path. Any exception gives False with no report.
        ''' </summary>
        Public Shared Function SetTemplateInfoToExcelFile(ByVal [file] As String, ByVal info As TemplateInfo) As Boolean

            SyncLock Locker

                Try

                    ' Counts consecutive rows whose cells 1 and 2 are both empty; a new section
                    ' title resets it to 0.
                    Dim EmptyRowCount = 0
                    Dim SheetName As String = ""
                    Dim Sheet As Worksheet = Nothing
                    Dim ls As New Dictionary(Of String, String)

                    Dim wb As Workbook = Workbook.Load([file], Nothing)

                    ' "Settings" is tried before "Info". If neither exists nothing is written, but
                    ' the workbook is still converted and saved.
                    If FindSheet(New List(Of String) From {"Settings", "Info"}, wb, Sheet) Then

                        Dim i As Integer = 0
                        ' With a title at row 10 and rows 11 to 110 blank, the count reaches 100
                        ' at row 110 and the scan ends there.
                        While EmptyRowCount < 100

                            If Sheet.Rows.Item(i).Cells(1).Value IsNot Nothing Then

                                ' The title is kept untrimmed and compared case-sensitively below,
                                ' so only a title exactly "Template" enables writing.
                                SheetName = Sheet.Rows.Item(i).Cells(1).Value.ToString()
                                EmptyRowCount = 0

                            ElseIf Sheet.Rows.Item(i).Cells(1).Value Is Nothing And Sheet.Rows.Item(i).Cells(2).Value Is Nothing Then

                                EmptyRowCount += 1

                            ElseIf SheetName = "Template" Then

                                ' The empty renamings map ls means the field name is only trimmed,
                                ' never substituted.
                                Dim NamePropertyName As String = GetCellValue(Sheet.Rows.Item(i).Cells(2), True, ls)

                                If Not String.IsNullOrEmpty(NamePropertyName) Then

                                    ' Lower-casing and trimming let "Version " or "VERSION" match
                                    ' the "version" case.
                                    Dim sFieldName = NamePropertyName.ToLower().Trim()

                                    Select Case sFieldName

                                        Case "version"

                                            Sheet.Rows.Item(i).Cells(3).Value = info.Version

                                        Case "group"

                                            Sheet.Rows.Item(i).Cells(3).Value = info.Group

                                        Case "startup"

                                            ' Booleans are stored as the text "Yes" or "No", not
                                            ' as Excel booleans.
                                            If info.Startup = True Then
                                                Sheet.Rows.Item(i).Cells(3).Value = "Yes"
                                            Else
                                                Sheet.Rows.Item(i).Cells(3).Value = "No"
                                            End If

                                        Case "read only"

                                            ' Written as "No" in every case; nothing in info is
                                            ' consulted for this field.
                                            Sheet.Rows.Item(i).Cells(3).Value = "No"

                                        Case "name"

                                            Sheet.Rows.Item(i).Cells(3).Value = info.Name

                                        Case "key"

                                            Sheet.Rows.Item(i).Cells(3).Value = info.Key

                                        Case "description"

                                            Sheet.Rows.Item(i).Cells(3).Value = info.Description

                                        Case "author"

                                            Sheet.Rows.Item(i).Cells(3).Value = info.Author

                                        Case "link"
                                            ' A null link leaves whatever the cell already holds.
                                            If info.Link IsNot Nothing Then
                                                Sheet.Rows.Item(i).Cells(3).Value = info.Link.ToString
                                            End If

                                    End Select

                                End If

                            End If

                            i += 1

                        End While

                    End If

                    ' Template formats are switched to their non-template counterparts so that the
                    ' saved file is a regular workbook. Every other format is saved as loaded.
                    Select Case wb.CurrentFormat
                        Case WorkbookFormat.Excel2007Template
                            wb.SetCurrentFormat(WorkbookFormat.Excel2007)
                        Case WorkbookFormat.Excel2007MacroEnabledTemplate
                            wb.SetCurrentFormat(WorkbookFormat.Excel2007MacroEnabled)
                        Case WorkbookFormat.Excel97To2003Template
                            wb.SetCurrentFormat(WorkbookFormat.Excel97To2003)
                    End Select

                    ' Saves over the source path, so the original file content is replaced.
                    wb.Save([file], Nothing)
                    wb = Nothing

                    Return True

                Catch ex As Exception
                    ' Load, save and cell errors all collapse to False, and the caller can't tell
                    ' them apart.
                    Return False
                End Try

            End SyncLock

        End Function

        ''' <summary>
        ''' Writes a list of information sections to an Excel template.
        ''' </summary>
        ''' <param name="items">List with TemplateSectionBase objects containing the data to be written.</param>
        ''' <param name="template">String indicating the path of the source file.</param>
        ''' <param name="targetFile">String indicating the path of the target file.</param>
        ''' <returns>Boolean indicating if the reading succeeded without errors.</returns>
        Public Shared Function WriteSectionsToExcel(items As List(Of TemplateSection.TemplateSectionBase), template As String, targetFile As String) As Boolean

            ' Copies the template to targetFile, loads the copy and locates the template section
            ' row in its Settings sheet.
            Dim low As Workbook
            Dim sheet As Worksheet = Nothing
            Dim name As String = String.Empty

            Try

                ' File.Copy without an overwrite flag throws when targetFile already exists, which
                ' makes the method return False.
                File.Copy(template, targetFile)

                low = Workbook.Load(targetFile, Nothing)

                If FindSheet("Settings", low, sheet) Then

                    Dim targetRow As Integer

                    ' With offset 1, targetRow receives the title row index plus 2.
                    FindSectionRows("template", sheet, 1, targetRow, name)

                End If

            Catch ex As Exception
                Return False
            End Try

            ' Returns True once copy and load succeed, whether or not the sheet or section was
            ' found.
            Return True

        End Function

        ''' <summary>
        ''' Writes a section to the workbook file
        ''' </summary>
        ''' <param name="section">Section to be written</param>
        ''' <param name="workbook">Target workbook where the section will be added to.</param>
        ''' <returns>Boolean indicating if the reading succeeded without errors.</returns>
        Public Shared Function TryWriteSection(section As TemplateSection.TemplateSectionBase, workbook As Workbook) As Boolean

            ' Maps the section type to a sheet and a lowercase section title, finds that title,
            ' and walks the rows below it inside a report group.
            Dim sheetName As String = String.Empty
            Dim sectionName As String = String.Empty

            ' Rows to skip below the title before the first data row. TemplateInfo, ModelAuthor
            ' and ModelLicense use 0, the others 1; a title at zero-based row 20 with offset 1
            ' gives templateRowIndex 22.
            Dim headerOffset As Integer = 1

            Dim sheet As Worksheet = Nothing

            Dim templateRowIndex As Integer
            Dim templateRow As WorksheetRow
            Dim sectionRowName As String = String.Empty

            ' Row step of the walk, reset to 1 for each data row.
            Dim incrementFactor As Integer = 1

            Dim emptyRows As Integer = 0

            ' Records whether StartReportGroup ran, so Finally only closes a group that was
            ' opened.
            Dim isInGroup As Boolean = False

            Try

                GetTemplateVersion(workbook)

                ' Section types without a case here, such as Enrichment, leave sheetName empty, so
                ' FindSheet fails and the method returns False.
                Select Case section.SectionType

                    Case TemplateSections.TemplateInfo

                        sheetName = "Settings"
                        sectionName = "template"

                        headerOffset = 0

                    Case TemplateSections.ModelAuthor

                        sheetName = "Settings"
                        sectionName = "model author"

                        headerOffset = 0

                    Case TemplateSections.ModelLicense

                        sheetName = "Settings"
                        sectionName = "model license"

                        headerOffset = 0

                    Case TemplateSections.IfcExportSettings

                        sheetName = "Settings"
                        sectionName = "ifc export settings"

                    Case TemplateSections.AddIdentitySourcesToCube

                        sheetName = "Resources"
                        sectionName = "add identity source"

                    Case TemplateSections.AddIdentitiesToCube

                        sheetName = "Resources"
                        sectionName = "add identity"

                    Case TemplateSections.AddPropertySetIdentitiesToCube

                        sheetName = "Resources"
                        sectionName = "add identity (for ifc propertyset)"

                    Case TemplateSections.AddElementQuantityIdentitiesToCube

                        sheetName = "Resources"
                        sectionName = "add identity (for ifc element quantity)"


                    Case TemplateSections.AddMetadataToIdentitiesInCube

                        sheetName = "Resources"
                        sectionName = "add identity metadata"

                    Case TemplateSections.SetUnits

                        sheetName = "Model"
                        sectionName = "set units"

                    Case TemplateSections.AddColumnsToTables

                        sheetName = "Model"
                        sectionName = "add property to object"

                    Case TemplateSections.AddIdentitiesToTables

                        sheetName = "Model"
                        sectionName = "add identity to object"

                    Case TemplateSections.AddIdentitiesToColumns

                        sheetName = "Model"
                        sectionName = "add identity to property"

                    Case TemplateSections.SwapColumns

                        sheetName = "Model"
                        sectionName = "swap property values"

                    Case TemplateSections.TrimStringCellValues_BeforeCopy

                        sheetName = "Model"
                        sectionName = "trim text property values (before copy)"

                    Case TemplateSections.FindAndReplaceStringCellValues_BeforeCopy

                        sheetName = "Model"
                        sectionName = "find and replace text property values (before copy)"

                    Case TemplateSections.SetCellValuesBasedOnStringValues_BeforeCopy

                        sheetName = "Model"
                        sectionName = "set property values based on text property value (before copy)"

                    Case TemplateSections.CopyCellValues

                        sheetName = "Model"
                        sectionName = "copy property values"

                    Case TemplateSections.TrimStringCellValues_AfterCopy

                        sheetName = "Model"
                        sectionName = "trim text property values (after copy)"

                    Case TemplateSections.FindAndReplaceStringCellValues_AfterCopy

                        sheetName = "Model"
                        sectionName = "find and replace text property values (after copy)"

                    Case TemplateSections.SetCellValuesBasedOnStringValues_AfterCopy

                        sheetName = "Model"
                        sectionName = "set property values based on text property value (after copy)"

                    Case TemplateSections.MoveAndRotateSite

                        sheetName = "Model"
                        sectionName = "move and rotate site"

                    Case TemplateSections.MoveAndRotateProject

                        sheetName = "Model"
                        sectionName = "move and rotate project"

                    Case TemplateSections.IncludeExcludeRowViewsBasedOnTableView

                        sheetName = "ModelView"
                        sectionName = "include/exclude objects based on object class or group"

                    Case TemplateSections.IncludeExcludeRowViewsBasedOnStringValues

                        sheetName = "ModelView"
                        sectionName = "include/exclude objects based on text property value"

                    Case TemplateSections.IncludeExcludeRowViewsBasedOnBooleanValues

                        sheetName = "ModelView"
                        sectionName = "include/exclude objects based on yes/no property value"

                    Case TemplateSections.IncludeExcludeColumnViews

                        sheetName = "ModelView"
                        sectionName = "include/exclude property"

                    Case TemplateSections.SetAppearancesForRowViewsBasedOnTableView

                        sheetName = "ModelView"
                        sectionName = "set object color and transparency based on object class or group"

                    Case TemplateSections.SetAppearancesForRowViewsBasedOnStringValues

                        sheetName = "ModelView"
                        sectionName = "set object color and transparency based on text property value"

                    Case TemplateSections.SetAppearancesForRowViewsBasedOnBooleanValues

                        sheetName = "ModelView"
                        sectionName = "set object color and transparency based on yes/no property value"

                    Case TemplateSections.RequireTableViews

                        sheetName = "Validation"
                        sectionName = "required object classes"

                    Case TemplateSections.RequireColumnViews

                        sheetName = "Validation"
                        sectionName = "required properties"

                    Case TemplateSections.RulesForStringCellValues

                        sheetName = "Validation"
                        sectionName = "allowed text property values"

                End Select

                ' A missing sheet returns False before any report group is opened, so nothing is
                ' reported.
                If Not FindSheet(sheetName, workbook, sheet) Then
                    Return False
                End If

                ' Titles must match exactly after trimming and lower-casing, and titles starting
                ' with "*" are skipped.
                If Not FindSectionRows(sectionName, sheet, headerOffset, templateRowIndex, sectionRowName) Then
                    Return False
                End If

                ' The group heading combines the real sheet name with the matched lowercase title.
                StartReportGroup($"Writing template section {sheet.Name} / {sectionRowName}")

                isInGroup = True

                Select Case section.SectionType

                    ' These types have fixed layouts and skip the row walk. Enrichment can't reach
                    ' here, because it has no sheet mapping above.
                    Case TemplateSections.TemplateInfo, TemplateSections.ModelAuthor, TemplateSections.ModelLicense, TemplateSections.IfcExportSettings, TemplateSections.SetUnits, TemplateSections.Enrichment

                        'nothing to be done

                    Case Else

                        If section.ItemCount > 2 Then

                            templateRow = sheet.Rows(templateRowIndex + 1)

                            For i = 1 To section.ItemCount - 2
                            Next i

                        End If

                        ' Walks down from the first data row until the next section title appears
                        ' in cell 1 or 100 blank rows have been seen.
                        While True

                            templateRow = sheet.Rows(templateRowIndex)

                            ' A value in cell 1 marks the next section's title, which ends this
                            ' section.
                            If templateRow.Cells(1).Value Is Nothing Then

                                If templateRow.Cells(2).Value Is Nothing Then

                                    ' This count is never reset during the walk, so the limit
                                    ' applies to blank rows in total, not consecutive ones.
                                    emptyRows += 1

                                Else

                                    ' Every type case below is empty, so each row advances by
                                    ' exactly one.
                                    incrementFactor = 1

                                    Select Case section.SectionType

                                        Case TemplateSections.AddIdentitySourcesToCube

                                        Case TemplateSections.AddIdentitiesToCube

                                        Case TemplateSections.AddPropertySetIdentitiesToCube

                                        Case TemplateSections.AddElementQuantityIdentitiesToCube

                                        Case TemplateSections.AddMetadataToIdentitiesInCube

                                        Case TemplateSections.SetUnits

                                        Case TemplateSections.AddColumnsToTables

                                        Case TemplateSections.AddIdentitiesToTables

                                        Case TemplateSections.AddIdentitiesToColumns

                                        Case TemplateSections.SwapColumns

                                        Case TemplateSections.TrimStringCellValues_BeforeCopy

                                        Case TemplateSections.TrimStringCellValues_AfterCopy

                                        Case TemplateSections.FindAndReplaceStringCellValues_BeforeCopy

                                        Case TemplateSections.FindAndReplaceStringCellValues_AfterCopy

                                        Case TemplateSections.SetCellValuesBasedOnStringValues_BeforeCopy

                                        Case TemplateSections.SetCellValuesBasedOnStringValues_AfterCopy

                                        Case TemplateSections.CopyCellValues

                                        Case TemplateSections.MoveAndRotateSite

                                        Case TemplateSections.MoveAndRotateProject

                                        Case TemplateSections.IncludeExcludeRowViewsBasedOnTableView

                                        Case TemplateSections.IncludeExcludeRowViewsBasedOnStringValues

                                        Case TemplateSections.IncludeExcludeRowViewsBasedOnBooleanValues

                                        Case TemplateSections.IncludeExcludeColumnViews

                                        Case TemplateSections.SetAppearancesForRowViewsBasedOnTableView

                                        Case TemplateSections.SetAppearancesForRowViewsBasedOnStringValues

                                        Case TemplateSections.SetAppearancesForRowViewsBasedOnBooleanValues

                                        Case TemplateSections.RequireTableViews

                                        Case TemplateSections.RequireColumnViews

                                        Case TemplateSections.RulesForStringCellValues

                                    End Select

                                End If

                                ' Blank and data rows both advance the index by the current step.
                                templateRowIndex += incrementFactor

                            Else

                                Exit While

                            End If


                            If emptyRows >= 100 Then
                                Exit While
                            End If

                        End While


                End Select

            Catch ex As Exception

                ' Unlike SetTemplateInfoToExcelFile, failures here are reported with the exception
                ' message before returning False.
                ReportError($"Writing the template section failed with the following message: {ex.Message}")

                Return False

            Finally

                ' Finally also runs on the early Return paths, so an opened group is closed
                ' exactly once.
                If isInGroup Then
                    EndReportGroup()
                End If

            End Try

            Return True

        End Function

        ''' <summary>
        ''' Converts a numeric string to a short date through the workbook's own date system. Text
        ''' that doesn't parse as a Double, or a number that yields no date, is returned unchanged.
        ''' </summary>
        Private Shared Function ReadAndConvertDateCellValue(text As String, wb As Workbook) As String

            Dim textAsDouble As Double
            Dim checkDate As Date?

            checkDate = Nothing

            ' TryParse and ToShortDateString both use the current culture, so the accepted input
            ' and the output format depend on it.
            If Not Double.TryParse(text, textAsDouble) Then
                Return text
            Else
                checkDate = CalcEngine.ExcelCalcValue.ExcelDateToDateTime(wb, textAsDouble)
                If checkDate Is Nothing Then
                    Return text
                Else
                    Return checkDate.Value.ToShortDateString()
                End If
            End If

        End Function

        ''' <summary>
        ''' Wraps a single sheet name into a list for the list overload.
        ''' </summary>
        Friend Shared Function FindSheet(name As String, wb As Workbook, ByRef sheet As Worksheet) As Boolean
            Return FindSheet(New List(Of String) From {name}, wb, sheet)
        End Function

        ''' <summary>
        ''' Names are tried in list order and the first existing sheet is returned through sheet.
        ''' When none exists, sheet is left untouched and the result is False; exceptions also give
        ''' False.
        ''' </summary>
        Friend Shared Function FindSheet(name As List(Of String), wb As Workbook, ByRef sheet As Worksheet) As Boolean
            Try

                For Each s In name
                    If wb.Worksheets.Exists(s) Then
                        sheet = wb.Worksheets.Item(s)
                        Return True
                    End If
                Next

                Return False

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Wraps a single title into a list for the list overload.
        ''' </summary>
        Private Shared Function FindSectionRows(name As String, sheet As Worksheet, sectionOffset As Integer, ByRef index As Integer, ByRef sectionName As String) As Boolean
            Return FindSectionRows(New List(Of String) From {name}, sheet, sectionOffset, index, sectionName)
        End Function

        ''' <summary>
        ''' Scans the cell at index 1 from row 0 for a title that, once trimmed and lower-cased,
        ''' equals one of the names, so the names must already be lowercase. On a match, index is
        ''' title row + 1 + sectionOffset, so row 5 with offset 1 gives 7. After 100 consecutive
        ''' blank rows, or on an exception, it returns False.
        ''' </summary>
        Private Shared Function FindSectionRows(name As List(Of String), sheet As Worksheet, sectionOffset As Integer, ByRef index As Integer, ByRef sectionName As String) As Boolean

            Try

                Dim i As Integer = 0
                Dim emptyRows As Integer = 0

                While emptyRows < 100

                    If sheet.Rows.Item(i).Cells(1).Value IsNot Nothing Then

                        Dim value As String = sheet.Rows.Item(i).Cells(1).Value.ToString().Trim().ToLower()

                        ' Titles starting with "*" are ignored even when they match, but like any
                        ' other title they still reset the blank count.
                        If Not value.StartsWith("*") AndAlso name.Contains(value) Then

                            index = i + 1 + sectionOffset
                            sectionName = value

                            Return True

                        Else
                            'reset the empty rowcount
                            emptyRows = 0
                        End If

                    ElseIf sheet.Rows.Item(i).Cells(2).Value Is Nothing Then

                        ' A row counts as blank only when cells 1 and 2 are both empty.
                        emptyRows += 1

                    Else
                        'reset the empty rowcount
                        emptyRows = 0
                    End If

                    i += 1

                End While

            Catch ex As Exception

                ' Only the first candidate name appears in the warning.
                ReportWarning($"Finding the section {name(0)} failed with the following message: {ex.Message}")

            End Try

            Return False

        End Function

        ''' <summary>
        '''     Gets the background color of a cell with a solid fill
        ''' </summary>
        Private Shared Function GetColor(cell As WorksheetCell, ByRef value As Color) As Boolean

            ' Returns True only for a solid pattern fill whose resolved color isn't
            ' Color.Transparent; otherwise value is left unchanged.
            If Not cell.HasCellFormat Then
                Return False
            End If

            If Not (TypeOf (cell.CellFormat.Fill) Is CellFillPattern) Then
                Return False
            End If

            Dim fp As CellFillPattern = CType(cell.CellFormat.Fill, CellFillPattern)

            If fp.PatternStyle <> FillPatternStyle.Solid Then
                Return False
            End If

            ' Resolving against the workbook turns theme or indexed colors into a concrete Color.
            Dim resolvedColor As Color = fp.BackgroundColorInfo.GetResolvedColor(cell.Worksheet.Workbook)

            If resolvedColor = Color.Transparent Then
                Return False
            End If

            value = resolvedColor

            Return True

        End Function


        ''' <summary>
        '''     Gets the processed and replaced cell value
        ''' </summary>
        Friend Shared Function GetCellValue(cell As WorksheetCell, trim As Boolean, renamings As Dictionary(Of String, String)) As String

            ' An empty cell yields "" rather than Nothing, so callers can use IsNullOrEmpty
            ' checks.
            If cell.Value Is Nothing Then
                Return ""
            End If

            Dim text As String

            ' Doubles use Double.ToString in the current culture instead of the cell's display
            ' format, and trim is not applied; a cell showing "1.50" with value 1.5 yields "1.5".
            If TypeOf cell.Value Is Double Then
                Dim value As Double = CDbl(cell.Value)
                text = value.ToString()
            ElseIf trim Then
                ' Other values use the text as the cell displays it.
                text = cell.GetText().Trim()
            Else
                text = cell.GetText()
            End If

            ' Replacements run in dictionary enumeration order, and each one works on the previous
            ' result. With {"A"→"B", "B"→"C"} enumerated in that order, "A" becomes "C".
            For Each pair As KeyValuePair(Of String, String) In renamings
                text = text.Replace(pair.Key, pair.Value)
            Next

            Return text

        End Function

        ''' <summary>
        '''     Gets the processed and replaced cell value
        ''' </summary>
        Friend Shared Function TryGetCellValue(cell As WorksheetCell, trim As Boolean, renamings As Dictionary(Of String, String), ByRef name As String) As Boolean
            ' Empty text gives False and leaves name unchanged. With trim False, whitespace-only
            ' text counts as a value.
            Dim tmp As String = GetCellValue(cell, trim, renamings)
            If String.IsNullOrEmpty(tmp) Then
                Return False
            Else
                name = tmp
                Return True
            End If
        End Function

    End Class

End Namespace
