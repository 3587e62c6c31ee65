' Reads the rows of an Excel template worksheet into template section items. It covers row-view
' appearance rules, required table and column views, string-value rules, built-in templates,
' substitution lists, property-based groups, group-category assignments and classification
' systems. Each reader takes its fields from fixed cell positions and expands list cells through
' the substitution lists and named values. It then adds one item per combination of listed names
' to the section it is given. Missing fields raise warnings that cite the row and do not stop the
' read; an exception goes to IgnoreException and the reader returns False. Readers that can span
' several rows report through the ByRef rowCount how many rows they consumed, so the caller can
' skip them.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Infragistics.Documents.Excel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Editor.Core.Template.TemplateSection
Imports Belritro.Simplebim.Editor.Core.Template.TemplateItem


Namespace Excel
Partial Public Class ExcelEngine

    ''' <summary>
    ''' Builds one appearance item for each pair of target row view and text property in a single
    ''' row. The "OLD" layout reads the find operator, string operator and find values from cells 7,
    ''' 10 and 8; other layouts read them from cells 6, 7 and 8. Returns True even when warnings
    ''' were raised.
    ''' </summary>
    Private Shared Function ReadSetAppearanceForRowViewBasedOnStringValues(ByVal worksheet As Worksheet, ByVal row As WorksheetRow, ByVal section As SetAppearanceForRowViewBasedOnStringValues, ByVal formatVersion As String, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String)) As Boolean
        ' All items of the row share the same operator and find values, so this flag makes the
        ' operator checks below run for the first created item only.
        Dim bStringValuesCouldBeResolved As Boolean = False
        Dim lColor As Color
        Try
            ' Cell 2 is read as a list expanded through the substitution lists and named values,
            ' and each entry becomes its own item; the comma flag from cell 4 is passed on as raw
            ' cell text.
            Dim lTargetRowViewNames = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, substitutionLists, namedValues)
            Dim lUseCommaAsSeparator = GetCellValue(row.Cells(4), True, namedValues)
            Dim lSourie = ReadSingleCellCollectionReplacing(row.Cells(5), True, False, substitutionLists, namedValues)
            Dim lFindStringOperator As String
            Dim lFindValues As List(Of String)
            Dim lStringOperator As String
            If "OLD" = formatVersion Then
                lFindStringOperator = GetCellValue(row.Cells(7), True, namedValues)
                lStringOperator = GetCellValue(row.Cells(10), True, namedValues)
                lFindValues = ReadSingleCellCollectionReplacing(row.Cells(8), True, False, substitutionLists, namedValues)
            Else
                lFindStringOperator = GetCellValue(row.Cells(6), True, namedValues)
                lStringOperator = GetCellValue(row.Cells(7), True, namedValues)
                lFindValues = ReadSingleCellCollectionReplacing(row.Cells(8), True, False, substitutionLists, namedValues)
            End If
            ' An "OLD" row without a text property is rejected before any item is made, so it gets
            ' no "missing" warnings either.
            If "OLD" = formatVersion And lSourie.Count = 0 Then
                Return False
            End If
            ' The nested loops form a cross product: 2 row views and 3 text properties give 6
            ' items sharing the same color, operators and find values.
            For Each lTargetRowView In lTargetRowViewNames
                For Each lSourceItem In lSourie

                    Dim lTargetItem As SetRowViewAppearanceBasedOnStringValues
                    ' Cell 3 picks the constructor overload: a readable color is stored in the
                    ' item, otherwise the overload without a color is used.
                    If GetColor(row.Cells(3), lColor) Then
                        lTargetItem = New SetRowViewAppearanceBasedOnStringValues(lTargetRowView, lColor, lUseCommaAsSeparator, lSourceItem, lFindStringOperator, lFindValues, lStringOperator)
                    Else
                        lTargetItem = New SetRowViewAppearanceBasedOnStringValues(lTargetRowView, lUseCommaAsSeparator, lSourceItem, lFindStringOperator, lFindValues, lStringOperator)
                    End If

                    section.Items.Add(lTargetItem)
                    If Not bStringValuesCouldBeResolved Then
                        If Not String.IsNullOrEmpty(lTargetItem.FindStringOperator) Then
                            ' A resolved value of 0 means the item did not recognize the operator,
                            ' and the warning quotes the raw cell text.
                            If lTargetItem.FindStringOperatorResolved = 0 Then
                                Application.ReportWarning(String.Format("Row {0}: Unknown Text Operator {1}", row.Index + 1, lFindStringOperator))
                            End If
                            ' Only Equal and NotEqual may be used with an empty find-value list;
                            ' any other operator with no values gets a warning.
                            If Not (lTargetItem.FindStringOperatorResolved = StringOperator.Equal Or lTargetItem.FindStringOperatorResolved = StringOperator.NotEqual) AndAlso lFindValues.Count = 0 Then
                                Application.ReportWarning(String.Format("Row {0}: empty Text Value is only allowed if Text Operator is Equal or NotEqual", row.Index + 1))
                            End If
                        End If
                        bStringValuesCouldBeResolved = True
                    End If
                Next
            Next
            ' These checks run after the loops, so an empty object or property list leaves no
            ' items and only warnings describe the row.
            If lTargetRowViewNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            End If
            If lSourie.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Text Property", row.Index + 1))
            End If
            If String.IsNullOrEmpty(lFindStringOperator) Then
                Application.ReportWarning(String.Format("Row {0}: missing Text Operator", row.Index + 1))
            End If
            Return True
        Catch ex As Exception
            ' Items already added to section before the failure stay there; the caller gets False,
            ' and the warning text uses the 1-based row number.
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same cross product as the string variant, applied to Yes/No properties. Each object
    ''' class and source property pair becomes one item, with the color from cell 3 when it is
    ''' readable and the expected value from cell 6 as raw text.
    ''' </summary>
    Private Shared Function ReadSetAppearancesForRowViewsBasedOnBooleanValues(ByVal worksheet As Worksheet, ByVal row As WorksheetRow, ByVal section As SetAppearancesForRowViewsBasedOnBooleanValues, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String)) As Boolean
        Dim lColor As Color
        Try
            Dim lObjectClassNames = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, substitutionLists, namedValues)
            Dim lUseCommaAsSeparator = GetCellValue(row.Cells(4), True, namedValues)
            Dim lSourceNames = ReadSingleCellCollectionReplacing(row.Cells(5), True, False, substitutionLists, namedValues)
            Dim lValue = GetCellValue(row.Cells(6), True, namedValues)

            For Each lObjectClassName In lObjectClassNames
                For Each lSource In lSourceNames

                    Dim lTargetItem As SetRowViewAppearanceBasedOnBooleanValue

                    If GetColor(row.Cells(3), lColor) Then
                        lTargetItem = New SetRowViewAppearanceBasedOnBooleanValue(lObjectClassName, lColor, lUseCommaAsSeparator, lSource, lValue)
                    Else
                        lTargetItem = New SetRowViewAppearanceBasedOnBooleanValue(lObjectClassName, lUseCommaAsSeparator, lSource, lValue)
                    End If

                    section.Items.Add(lTargetItem)
                Next
            Next
            If lObjectClassNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            End If
            If lSourceNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Yes/No Property", row.Index + 1))
            End If
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    Private Shared Function ReadRequireTableViews(ByVal worksheet As Worksheet, ByVal row As WorksheetRow, ByVal section As RequireTableViews, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String)) As Boolean
        Try
            ' Creates one RequireTableView per object or group listed in cell 2; the comma flag
            ' from cell 3 is passed on as raw cell text.
            Dim lObjectNames = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, substitutionLists, namedValues)
            Dim lUseComma = GetCellValue(row.Cells(3), True, namedValues)
            For Each lObjectName In lObjectNames
                Dim lTargetItem = New RequireTableView(lObjectName, lUseComma)
                section.Items.Add(lTargetItem)
            Next
            If lObjectNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Object or Group", row.Index + 1))
            End If
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    Private Shared Function ReadRequireColumnViews(ByVal row As WorksheetRow, ByVal section As RequireColumnViews, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String)) As Boolean
        Try
            Dim lObjectNames = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, substitutionLists, namedValues)
            Dim lSourceNames = ReadSingleCellCollectionReplacing(row.Cells(3), True, False, substitutionLists, namedValues)
            ' Unlike the other readers here, this comma flag is turned into a Boolean by
            ' TemplateItemBase.ResolveBoolean before it reaches each item.
            Dim UseComma = GetCellValue(row.Cells(4), True, namedValues)
            ' Every object paired with every property gives one RequireColumnView; if either list
            ' is empty, only warnings result.
            For Each lObjectName In lObjectNames
                For Each lSourceName In lSourceNames

                    Dim lTargetItem = New RequireColumnView(lObjectName, lSourceName, TemplateItemBase.ResolveBoolean(UseComma))
                    section.Items.Add(lTargetItem)
                Next
            Next
            If lObjectNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Object", row.Index + 1))
            End If
            If lSourceNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Property", row.Index + 1))
            End If
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads one string-value rule whose value list may continue over further rows.
    ''' ReadMultiCellCollection updates the ByRef rowCount, so the caller can skip those rows.
    ''' </summary>
    Private Shared Function ReadRulesForStringCellValues(ByVal row As WorksheetRow, ByVal section As TemplateSection.RulesForStringCellValues, ByVal formatVersion As String, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String), ByRef rowCount As Integer) As Boolean
        Try
            Dim lObjectClassNames = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, substitutionLists, namedValues)
            Dim lGroupNames = ReadSingleCellCollectionReplacing(row.Cells(3), True, False, substitutionLists, namedValues)
            Dim lRuleName As String
            Dim lFindStringOperator As String
            Dim lSetTextValue As String
            Dim lUseCommaAsSeparator As String
            Dim lValues As List(Of String)
            ' "3.0" and "OLD" templates have no rule, operator or separator columns, so they get
            ' rule "Equals" and "No" for both flags, with the set text in cell 4 and values from
            ' cell 5. "3.1" adds the separator in cell 4 and shifts the rest one cell right. Any
            ' other version reads all four settings from cells 4 to 7 and the values from cell 8.
            If "3.0" = formatVersion Or "OLD" = formatVersion Then
                lRuleName = "Equals"
                lFindStringOperator = "No"
                lUseCommaAsSeparator = "No"
                lSetTextValue = GetCellValue(row.Cells(4), True, namedValues)
                lValues = ReadMultiCellCollection(row.Cells(5), True, True, 3, lSetTextValue, True, False, substitutionLists, namedValues, rowCount)
            ElseIf "3.1" = formatVersion Then
                lRuleName = "Equals"
                lFindStringOperator = "No"
                lUseCommaAsSeparator = GetCellValue(row.Cells(4), True, namedValues)
                lSetTextValue = GetCellValue(row.Cells(5), True, namedValues)
                lValues = ReadMultiCellCollection(row.Cells(6), True, True, 4, lSetTextValue, True, False, substitutionLists, namedValues, rowCount)
            Else
                lRuleName = GetCellValue(row.Cells(4), True, namedValues)
                lFindStringOperator = GetCellValue(row.Cells(5), True, namedValues)
                lUseCommaAsSeparator = GetCellValue(row.Cells(6), True, namedValues)
                lSetTextValue = GetCellValue(row.Cells(7), True, namedValues)
                lValues = ReadMultiCellCollection(row.Cells(8), True, True, 4, lSetTextValue, True, False, substitutionLists, namedValues, rowCount)
            End If
            ' Each object class paired with each group gives its own rule item; all of them share
            ' one value list.
            For Each lObjectClassName In lObjectClassNames
                For Each lGroupName In lGroupNames
                    Dim lTargetItem = New TemplateItem.RulesForStringCellValues(lObjectClassName, lGroupName, lRuleName, lFindStringOperator, lUseCommaAsSeparator, lSetTextValue, lValues)
                    section.Items.Add(lTargetItem)
                Next
            Next
            If lObjectClassNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Object Class or Group", row.Index + 1))
            End If
            If lGroupNames.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing Property", row.Index + 1))
            End If
            ' A "must have unique values" rule, matched case-insensitively through ToLower, needs
            ' no values, so only other rules warn when the list is empty.
            If lRuleName.ToLower() <> "must have unique values" Then
                If lValues.Count = 0 Then
                    Application.ReportWarning(String.Format("Row {0}: missing Value", row.Index + 1))
                End If
            End If
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one BuiltInTemplate per row, with the name from cell 2, the file from cell 3 and
    ''' parameters gathered from cell 4 onward, possibly over further rows counted in rowCount.
    ''' </summary>
    Private Shared Function ReadBuiltInTemplates(ByVal worksheet As Worksheet, ByVal row As WorksheetRow, ByVal section As BuiltInTemplates, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String), ByRef rowCount As Integer) As Boolean
        Try
            Dim lName = GetCellValue(row.Cells(2), True, namedValues)
            Dim lFile = GetCellValue(row.Cells(3), True, namedValues)
            Dim lParameters = ReadMultiCellCollection(row.Cells(4), True, True, 2, String.Empty, True, False, substitutionLists, namedValues, rowCount)
            Dim lElement As BuiltInTemplate = New BuiltInTemplate(lName, lFile)
            For Each lParameter In lParameters
                lElement.AddParameter(lParameter)
            Next
            ' The element is added even without a name; the warning only flags it.
            If String.IsNullOrEmpty(lName) Then
                Application.ReportWarning(String.Format("Row {0}: missing Name or Guid", row.Index + 1))
            End If
            section.Items.Add(lElement)
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads one named list whose values start at cell 3 and may span rows. Lists already in
    ''' substitutionLists are used while reading, but the new list only goes to section here, not
    ''' into that dictionary.
    ''' </summary>
    Private Shared Function ReadSubstitutionLists(ByVal worksheet As Worksheet, ByVal row As WorksheetRow, ByVal section As SubstitutionLists, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String), ByRef rowCount As Integer) As Boolean
        Try
            Dim lName = GetCellValue(row.Cells(2), True, namedValues)
            Dim lValues = ReadMultiCellCollection(row.Cells(3), True, True, 1, Nothing, True, False, substitutionLists, namedValues, rowCount)

            Dim lElement = New SubstitutionList(lName, lValues)

            If String.IsNullOrEmpty(lName) Then
                Application.ReportWarning(String.Format("Row {0}: missing name", row.Index + 1))
            End If
            If lValues.Count = 0 Then
                Application.ReportWarning(String.Format("Row {0}: missing List Values", row.Index + 1))
            End If
            section.Items.Add(lElement)
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads a block of rows into one DefineGroupBasedOnPropertyValues. The first row sets the
    ''' target property and the group-level settings, and every row, the first included, adds one
    ''' part.
    ''' </summary>
    Private Shared Function ReadDefineGroupsBasedOnPropertyValues(ByVal worksheet As Worksheet, ByVal row As WorksheetRow, ByVal section As DefineGroupsBasedOnPropertyValues, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String), ByVal templateVersion As Version, ByRef rowCount As Integer) As Boolean
        Try

            Dim lTargetPropertyName As String = Nothing
            Dim lObjectClassNames As List(Of String)
            Dim lGroupNames As List(Of String)
            Dim lFindStringOperator As String
            Dim lFindValueX,
                lSetValue As String
            Dim lFindValuesX As List(Of String)
            Dim lFindValueN As System.Nullable(Of Double)
            Dim lFindValue As System.Nullable(Of DateTime)
            Dim lReset As String
            Dim lRuleBasedYesNo As String

            Dim lResult As DefineGroupBasedOnPropertyValues = Nothing
            Dim lPart As DefineGroupBasedOnPropertyValuesPart

            Dim lRows = row.Worksheet.Rows
            Dim lFirstRow As Integer = row.Index
            rowCount = 0
            Dim lRow As WorksheetRow
            Dim lActionName As String = Nothing

            Dim lCreateRuleBasedGroup As Boolean
            Dim lCreateTemplateGroup As Boolean

            Dim lTargets As String = Nothing

            Dim item As KeyValuePair(Of String, Exception) = Nothing

            ' The first pass always runs; later passes continue while the next row has an empty
            ' cell 2 and a filled cell 3. Example: a header at index 10, indexes 11 and 12 filled
            ' only from cell 3, and index 13 with a new property give three parts and rowCount 3.
            While (lResult Is Nothing OrElse (String.IsNullOrEmpty(GetCellValue(lRows(lFirstRow + rowCount).Cells(2), True, namedValues)) AndAlso Not String.IsNullOrEmpty(GetCellValue(lRows(lFirstRow + rowCount).Cells(3), True, namedValues))))

                lRow = lRows(lFirstRow + rowCount)

                lTargetPropertyName = GetCellValue(lRow.Cells(2), True, namedValues)
                lObjectClassNames = ReadSingleCellCollectionReplacing(lRow.Cells(3), True, False, substitutionLists, namedValues)
                lGroupNames = ReadSingleCellCollectionReplacing(lRow.Cells(4), True, False, substitutionLists, namedValues)
                lFindStringOperator = GetCellValue(lRow.Cells(5), True, namedValues)
                lFindValueX = GetCellValue(lRow.Cells(6), True, namedValues)
                lSetValue = GetCellValue(lRow.Cells(7), True, namedValues)
                lFindValuesX = ReadSingleCellCollectionReplacing(lRow.Cells(8), True, False, substitutionLists, namedValues)
                lReset = GetCellValue(lRow.Cells(9), True, namedValues)

                lRuleBasedYesNo = GetCellValue(lRow.Cells(10), True, namedValues)


                ' Action name and targets exist only in major-version 8 templates; for any other
                ' version they stay Nothing when the group is created.
                If templateVersion.Major = 8 Then
                    lActionName = GetCellValue(lRow.Cells(11), True, namedValues)
                    lTargets = GetCellValue(lRow.Cells(12), True, namedValues)
                End If

                ' The date is reset on each row so a value from an earlier row never carries over.
                ' It is set only when cell 8 holds exactly one value that ReadCardinality reads as
                ' a number, which ReadDateTime then converts using the workbook.
                lFindValue = Nothing
                If lFindValuesX.Count = 1 Then
                    lFindValueN = ReadCardinality(lRow.Cells(8), Nothing, namedValues)
                    If lFindValueN.HasValue Then
                        lFindValue = ReadDateTime(worksheet.Workbook, lFindValueN.Value)
                    End If
                End If
                ' Targets fall back to the raw cell text when InterpretText gives nothing; they
                ' are read on every row but used only when the first row creates the group.
                If Not String.IsNullOrEmpty(lTargets) Then
                    Dim lInterpreted As String = InterpretText(lTargets)
                    If Not String.IsNullOrEmpty(lInterpreted) Then
                        lTargets = lInterpreted
                    End If
                End If

                ' The count grows before the part is built, so lFirstRow + rowCount below is the
                ' 1-based Excel row of the current row: index 10 with rowCount 1 gives Row=11.
                rowCount += 1

                ' Group-level settings come from the first row only. "rule based" or "template
                ' only" in cell 10, in any letter case, sets one of the two flags; any other text
                ' leaves both False.
                If lResult Is Nothing Then
                    lCreateRuleBasedGroup = False
                    lCreateTemplateGroup = False
                    If lRuleBasedYesNo.Equals("rule based", System.StringComparison.OrdinalIgnoreCase) Then
                        lCreateRuleBasedGroup = True
                    ElseIf lRuleBasedYesNo.Equals("template only", System.StringComparison.OrdinalIgnoreCase) Then
                        lCreateTemplateGroup = True
                    End If
                    lResult = New DefineGroupBasedOnPropertyValues(lTargetPropertyName, lCreateRuleBasedGroup, lCreateTemplateGroup, lActionName, lTargets)
                End If

                ' With neither operator nor find value (and a property other than "[AUTO]"), the
                ' part keeps only the cell-8 list and the reset. With a find value but no
                ' operator, it uses the pattern form with the set value. With an operator, it uses
                ' the comparison form with the optional date. Continuation rows have an empty cell
                ' 2, so the "[AUTO]" exception applies to the first row only.
                If String.IsNullOrEmpty(lFindStringOperator) AndAlso String.IsNullOrEmpty(lFindValueX) AndAlso Not lTargetPropertyName.Equals("[AUTO]", System.StringComparison.OrdinalIgnoreCase) Then
                    lPart = New DefineGroupBasedOnPropertyValuesPart(lObjectClassNames, lGroupNames, lFindValuesX, lReset)
                Else
                    If String.IsNullOrEmpty(lFindStringOperator) Then
                        lPart = New DefineGroupBasedOnPropertyValuesPart(lObjectClassNames, lGroupNames, lFindValueX, lSetValue, lFindValuesX, lReset)

                        ' These warnings cite row.Index + 1, the block's first row, even for parts
                        ' read from later rows.
                        For Each item In lPart.InvalidFindValues
                            Application.ReportWarning(String.Format("Row {0}: Invalid regular expression: {1}", row.Index + 1, item.Value.Message))
                        Next

                    Else
                        lPart = New DefineGroupBasedOnPropertyValuesPart(lObjectClassNames, lGroupNames, lFindStringOperator, lFindValuesX, lFindValue, lReset)
                    End If
                End If

                lPart.SourceAddress = String.Format("Sheet='{0}', Row={1}", worksheet.Name, lFirstRow + rowCount)
                lResult.Parts.Add(lPart)

            End While

            ' The group is added only after the loop, so an exception on any row of the block
            ' drops the whole group.
            section.Items.Add(lResult)
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The category value comes from cell 3 through InterpretText and falls back to cell 4 when
    ''' that gives a blank. No warnings are raised: the item is added even with no group names or
    ''' value.
    ''' </summary>
    Private Shared Function ReadAssignGroupsToGroupCategories(ByVal row As WorksheetRow, ByVal section As AssignGroupsToGroupCategories, ByVal substitutionLists As Dictionary(Of String, List(Of String)), ByVal namedValues As Dictionary(Of String, String)) As Boolean
        Dim lValue As String = Nothing
        Try
            Dim lGroupNames = ReadSingleCellCollectionReplacing(row.Cells(2), True, False, substitutionLists, namedValues)
            Dim lGroupValues = GetCellValue(row.Cells(3), True, namedValues)
            If Not String.IsNullOrWhiteSpace(lGroupValues) Then
                lValue = InterpretText(lGroupValues)
            End If

            If String.IsNullOrWhiteSpace(lValue) Then
                lValue = GetCellValue(row.Cells(4), True, namedValues)
            End If

            Dim lItem As AssignGroupToGroupCategory = New AssignGroupToGroupCategory(lGroupNames, lValue)
            section.Items.Add(lItem)
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Reads one classification-system block. The first row gives the header (name, version, URI,
    ''' dialect, year, usage and locations in cells 2 to 8). Later rows give items whose tree level
    ''' is the column their id sits in, and rowCount ends as the number of rows consumed.
    ''' </summary>
    Private Shared Function ReadAddClassificationSystems(ByVal row As WorksheetRow, ByVal section As AddClassificationSystems, ByVal namedValues As Dictionary(Of String, String), ByRef rowCount As Integer) As Boolean
        Dim lRootItem As AddClassificationSystem = Nothing
        Dim lElement As AddClassificationSystemItem
        Try
            Dim lWorksheet As Worksheet = row.Worksheet
            Dim lRows = lWorksheet.Rows
            Dim lFirstRow As Integer = row.Index
            Dim lRow As WorksheetRow
            Dim lItems As List(Of AddClassificationSystemItem) = Nothing
            Dim lItemLevel As Integer
            Dim lPreviousItemLevel As Integer
            Dim lLevel As Integer
            Dim lItemIndex As Integer

            rowCount = 0
            ' After the header, reading continues while cell 2 stays empty; a row with cell 2
            ' filled starts the next block.
            While (lRootItem Is Nothing OrElse (String.IsNullOrEmpty(GetCellValue(lRows(lFirstRow + rowCount).Cells(2), True, namedValues))))

                lRow = lRows(lFirstRow + rowCount)

                If (lRootItem Is Nothing) Then
                    Dim lSystemName As String = GetCellValue(lRow.Cells(2), True, namedValues)
                    Dim lVersion As String = GetCellValue(lRow.Cells(3), True, namedValues)
                    Dim lUri As String = GetCellValue(lRow.Cells(4), True, namedValues)
                    Dim lDialect As String = GetCellValue(lRow.Cells(5), True, namedValues)
                    Dim lClassificationYear As String = GetCellValue(lRow.Cells(6), True, namedValues)
                    Dim lAuthorizedUsage As String = GetCellValue(lRow.Cells(7), True, namedValues)
                    Dim lLocationsText As List(Of String) = ReadSingleCellCollection(lRow.Cells(8), True, True, namedValues)
                    ' URI and dialect pass through ResolveReference with the workbook; the other
                    ' header fields are stored as read.
                    lRootItem = New AddClassificationSystem(lSystemName, lVersion, ResolveReference(lUri, row.Worksheet.Workbook), ResolveReference(lDialect, row.Worksheet.Workbook), lClassificationYear, lAuthorizedUsage, lLocationsText)
                    lItems = New List(Of AddClassificationSystemItem)
                    lItemLevel = 0
                    ' Starting at -1 limits the first item's search to level 0 (column 3), so the
                    ' first item must be top-level.
                    lPreviousItemLevel = -1
                    ' rowCount is 0 here, so adding 1 gives the 1-based Excel row of the header.
                    lRootItem.SourceAddress = String.Format("Sheet='{0}', Row={1}", lWorksheet.Name, lFirstRow + rowCount + 1)
                Else
                    Dim lItemId As String = String.Empty
                    ' The id is the first readable cell from column 3 onward, searching at most
                    ' one level deeper than the previous item, so nesting can grow by only one
                    ' level per row. After Exit For, lLevel holds the level that was found.
                    For lLevel = 0 To lPreviousItemLevel + 1
                        If TryGetCellValue(lRow.Cells(lLevel + 3), True, namedValues, lItemId) Then
                            Exit For
                        End If
                    Next
                    ' A row with no id in that range ends the block even though its cell 2 is
                    ' empty, and it is not counted in rowCount.
                    If String.IsNullOrEmpty(lItemId) Then
                        Exit While
                    End If
                    lItemLevel = lLevel
                    ' Notes, that cell's comment text and the item name sit right after the id, so
                    ' their columns shift with the level: at level 1 the id is in column 4, the
                    ' notes in 5 and the name in 6.
                    Dim lNotes = GetCellValue(lRow.Cells(lItemLevel + 4), True, namedValues)
                    Dim lText = String.Empty
                    If lRow.Cells(lItemLevel + 4).Comment IsNot Nothing Then
                        lText = lRow.Cells(lItemLevel + 4).Comment.Text.ToString()
                    End If
                    Dim lItemName As String = GetCellValue(lRow.Cells(lItemLevel + 5), True, namedValues)
                    ' A running number over all items of this system, starting at 1, records their
                    ' order.
                    lItemIndex += 1
                    lElement = New AddClassificationSystemItem(lItemId, lNotes, lText, lItemName, lItemIndex)
                    ' lItems holds the latest item of each level, so an item at level L becomes a
                    ' child of the last item at level L-1. Example: ids in columns 3, 4, 4, 3 give
                    ' A at the top, B and C under A, then D at the top, while lItems goes [A],
                    ' [A,B], [A,C], [D,C].
                    If lItemLevel = 0 Then
                        lRootItem.ChildItems.Add(lElement)
                    Else
                        lItems(lItemLevel - 1).ChildItems.Add(lElement)
                    End If
                    ' The list grows only when a new deepest level is reached; otherwise this
                    ' level's slot is overwritten. Older deeper slots cannot be reached, because
                    ' the next item goes at most one level deeper and its parent slot is the
                    ' current item.
                    If lItems.Count >= lItemLevel + 1 Then
                        lItems(lItemLevel) = lElement
                    Else
                        lItems.Add(lElement)
                    End If
                    lPreviousItemLevel = lItemLevel
                End If
                rowCount += 1
            End While

            ' One system is added per block, and only after all its rows are read, so an exception
            ' on any row drops the whole system.
            section.Items.Add(lRootItem)
            Return True
        Catch ex As Exception
            IgnoreException(row.Index + 1, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Written from the callers: no reader, template or comment shows a reference or interpretation
    ''' syntax, so the text is taken as written (the callers keep the raw text when this gives nothing).
    ''' </summary>
    Private Shared Function InterpretText(text As String) As String
        Return text
    End Function
    ''' <summary>
    ''' Gives back the text as passed, so URI and dialect reach AddClassificationSystem exactly as
    ''' read from the cells.
    ''' </summary>
    Private Shared Function ResolveReference(text As String, workbook As Workbook) As String
        Return text
    End Function

End Class
End Namespace
