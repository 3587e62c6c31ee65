' Each shared function turns one template worksheet row into template items, reading fixed cell
' positions from index 2 onward through GetCellValue or ReadSingleCellCollectionReplacing with the
' dictionaries passed in. Where a cell yields a list, one item is built per category, or per
' category and property pair, and appended to the section's Items. Problems are reported through
' Application.ReportWarning using the 1-based row number (o.Index + 1), and any exception is
' passed to IgnoreException and turns into False. Two functions pick their cell layout from a
' version string, and one picks it from a Version.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.Workbook.TemplateCategories.Products
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Tables
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Table
Imports Belritro.Simplebim.Developer.Core.IO.Files
Imports Infragistics.Documents.Excel

#End Region

Namespace Excel

    Partial Public Class ExcelEngine

        ''' <summary>
        ''' Reads a unit definition from cells 2 to 4 (type name, unit name, format) and adds it to
        ''' the SetUnits section. Returns True only when the section's item count grew, so an
        ''' unknown type name, blank cells or an exception all give False.
        ''' </summary>
        Private Shared Function AddUnit(ByVal e As Worksheet,
                                        ByVal o As WorksheetRow,
                                        ByVal s As TemplateSection.SetUnits,
                                        ByVal v As Dictionary(Of String, String)) As Boolean
            Try
                'Unit Column header
                Dim unitTypeName As String = GetCellValue(o.Cells(2), True, v)
                Dim unitName As String = GetCellValue(o.Cells(3), True, v)
                Dim unitFormat As String = GetCellValue(o.Cells(4), True, v)
                ' The type name is required, plus at least one of unit name or format. A row with
                ' type "Length" and only a format still passes, but a row with only a unit name
                ' does not.
                If Not String.IsNullOrEmpty(unitTypeName) And (Not String.IsNullOrEmpty(unitName) Or Not String.IsNullOrEmpty(unitFormat)) Then
                    ' Normalising the name makes the match below tolerant of case and surrounding
                    ' spaces, so " Area " becomes "area" and matches.
                    unitTypeName = unitTypeName.Trim().ToLower()
                    ' The count is taken before AddItem so the function can tell afterwards
                    ' whether anything was added, instead of relying on AddItem's own result.
                    Dim itemCountBefore As Integer = s.Items.Count
                    ' Any type name not listed here matches no case, adds nothing and leads to a
                    ' False return.
                    Select Case unitTypeName
                        Case "length"
                            s.AddItem(Developer.Core.Units.UnitType.Length, unitName, unitFormat)
                        Case "area"
                            s.AddItem(Developer.Core.Units.UnitType.Area, unitName, unitFormat)
                        Case "volume"
                            s.AddItem(Developer.Core.Units.UnitType.Volume, unitName, unitFormat)
                        ' The sheet's "weight" label maps to UnitType.Mass; no other case uses a
                        ' different word from its enum member.
                        Case "weight"
                            s.AddItem(Developer.Core.Units.UnitType.Mass, unitName, unitFormat)
                        Case "angle"
                            s.AddItem(Developer.Core.Units.UnitType.Angle, unitName, unitFormat)
                        Case "power"
                            s.AddItem(Developer.Core.Units.UnitType.Power, unitName, unitFormat)
                        Case "temperature"
                            s.AddItem(Developer.Core.Units.UnitType.Temperature, unitName, unitFormat)
                        Case "time"
                            s.AddItem(Developer.Core.Units.UnitType.Time, unitName, unitFormat)
                        ' Currency units are added with an empty format whatever cell 4 holds.
                        Case "currency"
                            s.AddItem(Developer.Core.Units.UnitType.Monetary, unitName, String.Empty)
                        Case "thermal transmittance"
                            s.AddItem(Developer.Core.Units.UnitType.ThermalTransmittance, unitName, unitFormat)
                        Case "volumetric flowrate"
                            s.AddItem(Developer.Core.Units.UnitType.VolumetricFlowrate, unitName, unitFormat)
                    End Select

                    If s.Items.Count > itemCountBefore Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                ' The exception is reported against the row's 1-based number and the row is
                ' treated as not added.
                IgnoreException(o.Index + 1, ex)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Builds one AddIdentityToTable item for every pair of category (cell 2) and identity
        ''' (cell 3), all sharing the single value from cell 4. Two categories and three identities
        ''' give six items.
        ''' </summary>
        Private Shared Function AddIdentitiesToTables(ByVal e As Worksheet,
                                                      ByVal o As WorksheetRow,
                                                      ByVal s As TemplateSection.AddIdentitiesToTables,
                                                      ByVal v As Dictionary(Of String, List(Of String)),
                                                      ByVal w As Dictionary(Of String, String)) As Boolean
            Try
                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, v, w)
                Dim identities As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(3), True, False, v, w)
                Dim identityValue As String = GetCellValue(o.Cells(4), True, w)
                For Each categoryName In categoryNames
                    For Each identity In identities
                        Dim addIdentityToTable As New TemplateItem.AddIdentityToTable(categoryName, identity, identityValue)
                        s.Items.Add(addIdentityToTable)
                    Next
                Next
                ' The warnings run after the loops. An empty list just means no items were added,
                ' and the function still returns True.
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object")
                End If
                If identities.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Identity to Add")
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Reads an add-column row and appends one AddColumnToTable item per category and property
        ''' pair. Unlike the other readers here, a missing category, property or type stops the row
        ''' with False before any item is added.
        ''' </summary>
        Private Shared Function AddColumnsToTables(ByVal o As WorksheetRow,
                                                   ByVal s As TemplateSection.AddColumnsToTables,
                                                   ByVal v As Dictionary(Of String, List(Of String)),
                                                   ByVal w As Dictionary(Of String, String),
                                                   ByVal y As Developer.Core.Version) As Boolean
            ' Holds whether the row's warning checks have run; it starts False, so the checks run
            ' on the first item built.
            Dim singleWarningDone As Boolean
            ' Declared outside the Try because only the older layout fills it and the warning
            ' checks below read it. In the newer layout it stays Nothing.
            Dim unitTypeColumnIndex As String = Nothing
            Try
                Dim addColumns As TemplateItem.AddColumnToTable
                ' Version 7.0 and later drop the unit type column, so the named property set moves
                ' from cell 7 to cell 6. For version 6.5, cell 6 is the unit type and cell 7 the
                ' property set.
                Dim add801SyntaxChange As Boolean = y >= New Developer.Core.Version("7.0")

                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, v, w)
                Dim propertyNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(3), True, False, v, w)
                Dim propertyTypeName As String = GetCellValue(o.Cells(4), True, w)
                Dim masterProperty As String = GetCellValue(o.Cells(5), True, w)
                Dim namedPropertySet As String
                If add801SyntaxChange Then
                    namedPropertySet = GetCellValue(o.Cells(6), True, w)
                Else
                    unitTypeColumnIndex = GetCellValue(o.Cells(6), True, w)
                    namedPropertySet = GetCellValue(o.Cells(7), True, w)
                End If

                ' The checks run in order and only the first missing field is reported, so a row
                ' missing both category and property warns only about the category.
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object Class or Group")
                    Return False
                ElseIf propertyNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Property")
                    Return False
                ElseIf String.IsNullOrEmpty(propertyTypeName) Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Property Type")
                    Return False
                Else
                    For Each categoryName In categoryNames
                        For Each propertyName In propertyNames
                            If add801SyntaxChange Then
                                ' The constructor without a unit type is used for the newer
                                ' layout, matching the cells read above.
                                addColumns = New TemplateItem.AddColumnToTable(categoryName, propertyName, propertyTypeName, masterProperty, namedPropertySet)
                            Else
                                addColumns = New TemplateItem.AddColumnToTable(categoryName, propertyName, propertyTypeName, masterProperty, unitTypeColumnIndex, namedPropertySet)
                            End If

                            ' Type checks run only on the first item of the row, so a row with
                            ' three categories and four properties gives at most one type warning
                            ' instead of twelve.
                            If Not singleWarningDone Then
                                Select Case addColumns.ColumnTypeResolved
                                    Case ColumnType.Unknown
                                        Application.ReportWarning($"Row {o.Index + 1}: unknown Property Type {propertyTypeName}")
                                    ' Unit type checks apply only to the older layout, where the
                                    ' unit type comes from cell 6. An empty cell and an unresolved
                                    ' name give different warnings.
                                    Case ColumnType.MeasureValue
                                        If Not add801SyntaxChange Then
                                            If String.IsNullOrEmpty(unitTypeColumnIndex) Then
                                                Application.ReportWarning($"Row {o.Index + 1}: missing Unit Type for Measure type property")
                                            ElseIf addColumns.ColumnUnitTypeResolved = Developer.Core.Units.UnitType.Unknown Then
                                                Application.ReportWarning($"Row {o.Index + 1}: unknown Unit Type {unitTypeColumnIndex}")
                                            End If
                                        End If
                                    Case Else
                                        'do nothing with the other properties
                                End Select
                                ' Set even when no warning was raised, so later items in the row
                                ' are never checked.
                                singleWarningDone = True
                            End If

                            ' The item is added even after an unknown-type warning; the warning
                            ' does not block it.
                            s.Items.Add(addColumns)
                        Next
                    Next
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Builds one AddIdentityToColumn item per category from cell 2. The existing property, the
        ''' identity and the default value are single cells shared by every item.
        ''' </summary>
        Private Shared Function AddIdentitiesToColumns(ByVal e As Worksheet,
                                          ByVal o As WorksheetRow,
                                          ByVal s As TemplateSection.AddIdentitiesToColumns,
                                          ByVal v As Dictionary(Of String, List(Of String)),
                                          ByVal w As Dictionary(Of String, String)) As Boolean
            Try
                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, v, w)
                Dim existingPropertyName As String = GetCellValue(o.Cells(3), True, w)
                Dim addIdentity As String = GetCellValue(o.Cells(4), True, w)
                Dim defaultVal As String = GetCellValue(o.Cells(5), True, w)
                For Each categoryName In categoryNames
                    Dim addIdentityToColumn As New TemplateItem.AddIdentityToColumn(categoryName, existingPropertyName, addIdentity, defaultVal)
                    s.Items.Add(addIdentityToColumn)
                Next
                ' Missing fields only raise warnings. Items are still added with empty values, and
                ' the function returns True.
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object")
                End If
                If String.IsNullOrEmpty(existingPropertyName) Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Existing Property")
                End If
                If String.IsNullOrEmpty(addIdentity) Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Identity to Add")
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Builds one SwapColumns item per category, each naming the same two properties from cells
        ''' 3 and 4.
        ''' </summary>
        Private Shared Function SwapColumns(ByVal e As Worksheet,
                                      ByVal o As WorksheetRow,
                                      ByVal s As TemplateSection.SwapColumns,
                                      ByVal v As Dictionary(Of String, List(Of String)),
                                      ByVal w As Dictionary(Of String, String)) As Boolean
            Try
                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, v, w)
                Dim property1 As String = GetCellValue(o.Cells(3), True, w)
                Dim property2 As String = GetCellValue(o.Cells(4), True, w)
                For Each categoryName In categoryNames
                    Dim swapItem As New TemplateItem.SwapColumns(categoryName, property1, property2)
                    s.Items.Add(swapItem)
                Next
                ' As in the other readers, empty fields warn but do not stop the row; a row with
                ' no categories adds nothing and still returns True.
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object")
                End If
                If String.IsNullOrEmpty(property1) Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Property1")
                End If
                If String.IsNullOrEmpty(property2) Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Property2")
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Builds a TrimStringCellValues item for every category and property pair, passing on the
        ''' trim type, the text list from cell 6, the characters from cell 5 and the section's
        ''' BeforeOrAfterCopy setting.
        ''' </summary>
        Private Shared Function TrimStringCellValues(ByVal e As Worksheet,
                                      ByVal o As WorksheetRow,
                                      ByVal s As TemplateSection.TrimStringCellValues,
                                      ByVal v As Dictionary(Of String, List(Of String)),
                                      ByVal w As Dictionary(Of String, String)) As Boolean
            ' Limits the unknown-trim-type warning to the first item built, so it appears at most
            ' once per row.
            Dim warningDone As Boolean = False
            Try
                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, v, w)
                Dim trimProperty As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(3), True, False, v, w)
                Dim trimType As String = GetCellValue(o.Cells(4), True, w)
                Dim charsToTrim As String = GetCellValue(o.Cells(5), True, w)
                Dim textToTrim As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(6), True, False, v, w)
                For Each categoryName In categoryNames
                    For Each propertyName In trimProperty
                        Dim trimItem As New TemplateItem.TrimStringCellValues(categoryName, propertyName, trimType, textToTrim, charsToTrim, s.BeforeOrAfterCopy)
                        s.Items.Add(trimItem)

                        If Not warningDone Then
                            ' The unresolved trim type is read from the item after it has been
                            ' constructed, and the item has already been added to the section.
                            If trimItem.TrimTypeResolved = StringTrimType.Unknown Then
                                Application.ReportWarning($"Row {o.Index + 1}: Unknown Trim Type {trimType}")
                            End If
                            warningDone = True
                        End If
                    Next
                Next
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object")
                End If
                If trimProperty.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Trim Property")
                End If
                ' An empty text list is warned about even when characters to trim are given in
                ' cell 5.
                If textToTrim.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Text to Trim")
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Builds FindAndReplaceStringCellValues items for every category and property pair. The
        ''' cell layout after cell 3 depends on v: "OLD" and "3.1" read different columns, and any
        ''' other value leaves the operator, values and replacement empty.
        ''' </summary>
        Private Shared Function FindAndReplaceStringCellValues(ByVal e As Worksheet,
                                      ByVal o As WorksheetRow,
                                      ByVal s As TemplateSection.FindAndReplaceStringCellValues,
                                      ByVal v As String,
                                      ByVal w As Dictionary(Of String, List(Of String)),
                                      ByVal x As Dictionary(Of String, String)) As Boolean
            ' Only the "3.1" layout reads the match mode. In the other layouts it stays empty, so
            ' matching within text stays off.
            Dim findMatchByCharacter As String = String.Empty
            Dim findMatchCharacter As Boolean = False
            Dim warningDone As Boolean
            Try
                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, w, x)
                Dim findProperty As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(3), True, False, w, x)
                Dim findValues As List(Of String), findOperator As String, findStringValue As String, replaceValue As String

                ' In the "OLD" layout cell 4 is skipped, the operator is read from cell 5 and the
                ' replacement from cell 8. "3.1" moves the operator to cell 4 and the replacement
                ' to cell 5.
                If v = "OLD" Then
                    findOperator = GetCellValue(o.Cells(5), True, x)
                    findValues = ReadSingleCellCollectionReplacing(o.Cells(6), True, False, w, x)
                    findStringValue = GetCellValue(o.Cells(7), True, x)
                    replaceValue = GetCellValue(o.Cells(8), True, x)
                ElseIf v = "3.1" Then
                    findOperator = GetCellValue(o.Cells(4), True, x)
                    replaceValue = GetCellValue(o.Cells(5), True, x)
                    findValues = ReadSingleCellCollectionReplacing(o.Cells(6), True, False, w, x)
                    findStringValue = GetCellValue(o.Cells(7), True, x)
                    findMatchByCharacter = GetCellValue(o.Cells(8), True, x)
                Else
                    findOperator = String.Empty
                    replaceValue = String.Empty
                    findValues = New List(Of String)
                    findStringValue = String.Empty
                End If

                ' Only the exact phrase "within text", in any case, turns on character matching.
                ' Any other text, such as "whole cell", leaves it off.
                If Not String.IsNullOrWhiteSpace(findMatchByCharacter) AndAlso findMatchByCharacter.Equals("within text", StringComparison.OrdinalIgnoreCase) Then
                    findMatchCharacter = True
                End If

                For Each categoryName In categoryNames
                    For Each propertyName In findProperty
                        ' The target is always SetCellValueTarget.Resolve for rows read here.
                        Dim findReplaceItem As New TemplateItem.FindAndReplaceStringCellValues(TemplateItem.SetCellValueTarget.Resolve, categoryName, propertyName, findOperator, findValues, findStringValue, replaceValue, findMatchCharacter, s.BeforeOrAfterCopy)
                        s.Items.Add(findReplaceItem)

                        ' The operator checks use the first item's resolved operator and run once
                        ' per row.
                        If Not warningDone Then
                            If findReplaceItem.FindStringOperatorResolved = Query.StringOperator.Unresolved Then
                                Application.ReportWarning($"Row {o.Index + 1}: Unknown Operator {findOperator}")
                            End If
                            ' An empty find list is accepted without warning only for EqualTo and
                            ' NotEqualTo. For example, a Contains-style operator with an empty
                            ' cell 6 gives the warning.
                            If Not (findReplaceItem.FindStringOperatorResolved = Query.StringOperator.EqualTo Or
                                    findReplaceItem.FindStringOperatorResolved = Query.StringOperator.NotEqualTo) AndAlso findValues.Count = 0 Then
                                Application.ReportWarning($"Row {o.Index + 1}: empty Find Value is only allowed if operator is Equal or NotEqual")
                            End If
                            warningDone = True
                        End If
                    Next
                Next
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object")
                End If
                If findProperty.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Find Property")
                End If
                If String.IsNullOrEmpty(findOperator) Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Operator")
                End If
                ' Warns only when both the find list and the find string from cell 7 are empty.
                ' Either one on its own is enough to avoid it.
                If findValues.Count = 0 AndAlso String.IsNullOrEmpty(findStringValue) Then
                    Application.ReportWarning($"Row {o.Index + 1}: Find Value and Replace Value cannot both be empty")
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Builds SetCellValuesBasedOnStringValues items for every category and set property pair,
        ''' using a cell layout chosen by v like the find-and-replace reader. Besides the string
        ''' form of the find value, the same cell is also read as a Boolean, an Integer and a Double
        ''' and handed to each item.
        ''' </summary>
        Private Shared Function SetCellValuesBasedOnStringValues(ByVal e As Worksheet,
                                                             ByVal o As WorksheetRow,
                                                             ByVal s As TemplateSection.SetCellValuesBasedOnStringValues,
                                                             ByVal v As String,
                                                             ByVal w As Dictionary(Of String, List(Of String)),
                                                             ByVal x As Dictionary(Of String, String)) As Boolean
            ' The nullable values start as Nothing and stay so for an unrecognised layout. Each
            ' layout reads them from the same cell as findStringValue, so one cell is offered in
            ' all four forms.
            Dim setBooleanValue As Boolean? = Nothing, setIntegerValue As Integer? = Nothing, setRealValue As Double? = Nothing
            Dim warningDone As Boolean = False
            Try
                Dim categoryNames As List(Of String) = ReadSingleCellCollectionReplacing(o.Cells(2), True, False, w, x)
                Dim setProperty As List(Of String), setOperator As String, findValues As List(Of String), setValue As String
                Dim findProperty As String, findStringValue As String
                ' In the "OLD" layout the find property and value sit in cells 3 and 4 and the set
                ' property in cell 5, skipping cell 6. "3.1" moves the set property to cell 3 and
                ' the find property and value to cells 7 and 8.
                If v = "OLD" Then
                    findProperty = GetCellValue(o.Cells(3), True, x)
                    findStringValue = GetCellValue(o.Cells(4), True, x)
                    setBooleanValue = ReadBoolean(o.Cells(4), Nothing, x)
                    setIntegerValue = ReadInteger(o.Cells(4), Nothing, x)
                    ' The Double value comes from ReadCardinality, the same reader the "3.1"
                    ' layout uses for cell 8.
                    setRealValue = ReadCardinality(o.Cells(4), Nothing, x)
                    setProperty = ReadSingleCellCollectionReplacing(o.Cells(5), True, False, w, x)
                    setOperator = GetCellValue(o.Cells(7), True, x)
                    findValues = ReadSingleCellCollectionReplacing(o.Cells(8), True, False, w, x)
                    setValue = GetCellValue(o.Cells(9), True, x)
                ElseIf v = "3.1" Then
                    setProperty = ReadSingleCellCollectionReplacing(o.Cells(3), True, False, w, x)
                    setOperator = GetCellValue(o.Cells(4), True, x)
                    setValue = GetCellValue(o.Cells(5), True, x)
                    findValues = ReadSingleCellCollectionReplacing(o.Cells(6), True, False, w, x)
                    findProperty = GetCellValue(o.Cells(7), True, x)
                    findStringValue = GetCellValue(o.Cells(8), True, x)
                    setBooleanValue = ReadBoolean(o.Cells(8), Nothing, x)
                    setIntegerValue = ReadInteger(o.Cells(8), Nothing, x)
                    setRealValue = ReadCardinality(o.Cells(8), Nothing, x)
                Else
                    setProperty = New List(Of String)
                    setOperator = String.Empty
                    setValue = String.Empty
                    findValues = New List(Of String)
                    findProperty = String.Empty
                    findStringValue = String.Empty
                End If

                For Each categoryName In categoryNames
                    For Each propertyName In setProperty
                        Dim setValueItem As New TemplateItem.SetCellValuesBasedOnStringValues(TemplateItem.SetCellValueTarget.Resolve, categoryName, propertyName, setOperator, findValues, setValue, s.BeforeOrAfterCopy,
                                                findProperty, findStringValue, setBooleanValue, setIntegerValue, setRealValue)
                        s.Items.Add(setValueItem)

                        ' Items with an empty property name are still added but skipped for the
                        ' checks. warningDone is set only once a named property has been checked,
                        ' so the first non-empty property decides the row's operator warnings.
                        If Not warningDone AndAlso Not String.IsNullOrEmpty(propertyName) Then
                            ' The checks run in order, so a blank operator reports "missing
                            ' Operator" and never goes on to the unresolved-operator or find-value
                            ' checks.
                            If String.IsNullOrEmpty(setOperator) Then
                                Application.ReportWarning($"Row {o.Index + 1}: missing Operator")
                            ElseIf setValueItem.FindStringOperatorResolved = Query.StringOperator.Unresolved Then
                                Application.ReportWarning($"Row {o.Index + 1}: Unknown Operator {setOperator}")
                            Else
                                If setValueItem.FindStringOperatorResolved = Query.StringOperator.EqualTo Or
                                    setValueItem.FindStringOperatorResolved = Query.StringOperator.NotEqualTo Then
                                    'equality is necessary
                                Else
                                    ' OrElse keeps findValues(0) from being read when the list is
                                    ' empty. A list whose first entry is empty counts as empty
                                    ' too, so "" alone still warns for non-equality operators.
                                    If findValues.Count = 0 OrElse String.IsNullOrEmpty(findValues(0)) Then
                                        Application.ReportWarning($"Row {o.Index + 1}: empty Find Value is only allowed if operator is Equal or NotEqual")
                                    End If
                                End If
                            End If
                            warningDone = True
                        End If
                    Next
                Next
                If categoryNames.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Object or Group")
                End If
                If setProperty.Count = 0 Then
                    Application.ReportWarning($"Row {o.Index + 1}: missing Set Property")
                End If
                ' Like the find-and-replace reader, this warns only when both the find list and
                ' the single find value are empty.
                If findValues.Count = 0 AndAlso String.IsNullOrEmpty(findStringValue) Then
                    Application.ReportWarning($"Row {o.Index + 1}: Find Value and Set Value cannot both be empty")
                End If
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
            End Try
            Return False
        End Function
    End Class

End Namespace
