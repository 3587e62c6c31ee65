' Reads template sections out of an Infragistics Excel workbook. Enrichment tables are parsed from
' every worksheet whose name starts with "enrichment". Single-row loaders fill the model info,
' author, licensing, dependency, application configuration and IFC import sections. Each row
' loader reads column C, and usually D, through GetCellValue with the variables dictionary. It
' adds to the section it is given and returns True only when it stored something. Exceptions in
' the row loaders are passed to IgnoreException with the row index plus one, and the loader
' returns False.
Option Strict Off
Option Explicit On

Imports Infragistics.Documents.Excel

Namespace Excel
    Partial Public Class ExcelEngine

        ''' <summary>
        ''' Builds a fresh Enrichment section and appends the items of every matching sheet to it.
        ''' It returns True when all sheets parse, and False on any exception; result then keeps
        ''' only the items flushed before the failure.
        ''' </summary>
        Public Shared Function TryLoadEnrichmentSection(workbook As Workbook, substitution As Dictionary(Of String, List(Of String)), variables As Dictionary(Of String, String), ByRef result As TemplateSection.Enrichment) As Boolean
            Try
                result = New TemplateSection.Enrichment
                Dim sheet As Worksheet
                For Each sheet In workbook.Worksheets
                    ' The sheet name match ignores case, so both "Enrichment" and "ENRICHMENT 2"
                    ' are read.
                    If sheet.Name.ToLower.StartsWith("enrichment") Then
                        Dim rowIndex As Integer = 0
                        Dim emptyRowsCounter As Integer = 0
                        Dim columnIndex As Integer

                        ' Holds the current object group, keyed by object name. It is reset for
                        ' each sheet, and its items are copied into result when the next header
                        ' row appears or when the sheet ends.
                        Dim itemsDict As Dictionary(Of String, TemplateItem.Enrichment) = Nothing
                        ' Scanning stops after 100 consecutive rows whose columns B and C are both
                        ' empty; any non-empty row resets the counter.
                        While (emptyRowsCounter < 100)
                            ' A value in column B marks a keyword row. Text other than the two
                            ' header keywords is skipped, but it still counts as a non-empty row.
                            If sheet.Rows(rowIndex).Cells(1).Value IsNot Nothing Then
                                emptyRowsCounter = 0
                                Select Case sheet.Rows(rowIndex).Cells(1).Value.ToString.Trim.ToLower
                                    Case "object", "object or group [+]"

                                        ' Flushes the previous group before a new header starts,
                                        ' so each group is added to result exactly once.
                                        If itemsDict IsNot Nothing Then
                                            For Each item In itemsDict
                                                result.Items.Add(item.Value)
                                            Next
                                        End If
                                        itemsDict = Nothing

                                        '2rows
                                        Dim objects As List(Of String) = ReadSingleCellCollectionReplacing(sheet.Rows(rowIndex).Cells(2), True, False, substitution, variables)
                                        ' When column C yields no object names, itemsDict stays
                                        ' Nothing, and the value rows that follow are ignored
                                        ' until the next header.
                                        If objects.Count > 0 Then
                                            'create new enrichment items, and add columns...
                                            itemsDict = New Dictionary(Of String, TemplateItem.Enrichment)
                                            ' 3 ... foreach objects
                                            For Each object1 In objects
                                                ' Dictionary.Add throws on a repeated object name,
                                                ' so a duplicate in the header cell ends the whole
                                                ' load with False.
                                                itemsDict.Add(object1, New TemplateItem.Enrichment(object1))
                                            Next

                                            ' The header layout spans three rows: header at r,
                                            ' class ids at r+1, property ids at r+2. This step
                                            ' moves to r+1.
                                            rowIndex += 1 ' 4rd row

                                            columnIndex = 2 ' 3rd column
                                            ' Columns are read from D rightwards until the first
                                            ' empty class-id cell. Each property id is taken from
                                            ' the cell directly below its class id.
                                            While (sheet.Rows(rowIndex).Cells(columnIndex).Value IsNot Nothing)
                                                Dim classId As String = GetCellValue(sheet.Rows(rowIndex).Cells(columnIndex), True, variables)
                                                Dim propertyId As String = GetCellValue(sheet.Rows(rowIndex + 1).Cells(columnIndex), True, variables)

                                                For Each item In itemsDict
                                                    ' Each object gets its own column instance in the
                                                    ' same order. This keeps the column lists parallel,
                                                    ' so index countInner refers to the same class and
                                                    ' property for every item.
                                                    Dim column As New TemplateItem.EnrichmentColumn(classId, propertyId)
                                                    item.Value.Columns.Add(column)
                                                Next

                                                columnIndex += 1
                                            End While

                                            ' Moves to the property-id row r+2. The increment at
                                            ' the end of the loop then lands on r+3, the first
                                            ' value row.
                                            rowIndex += 1 ' 5th row
                                        End If
                                End Select

                            ElseIf sheet.Rows(rowIndex).Cells(2).Value IsNot Nothing Then
                                ' A value row has an empty column B and a filled column C. It is
                                ' applied to every object of the current group.
                                emptyRowsCounter = 0

                                ' 5th+ rows
                                If itemsDict IsNot Nothing Then

                                    ' properties values ... columns
                                    columnIndex = 2 ' 3rd column
                                    ' The column count is taken from the first item, which is
                                    ' valid because every item received the same columns. The
                                    ' group is never empty here, since it is only created when
                                    ' objects.Count > 0.
                                    For countInner As Integer = 0 To itemsDict.First.Value.Columns.Count - 1
                                        Dim value As String = GetCellValue(sheet.Rows(rowIndex).Cells(columnIndex), True, variables)

                                        ' The same cell is read as text, boolean, integer and
                                        ' number. Whichever readings succeed are kept side by side
                                        ' in one CellValue.
                                        Dim valueBool As Boolean? = ReadBoolean(sheet.Rows(rowIndex).Cells(columnIndex), Nothing, variables)
                                        Dim valueInt As Integer? = ReadInteger(sheet.Rows(rowIndex).Cells(columnIndex), Nothing, variables)
                                        Dim valueDbl As Double? = ReadCardinality(sheet.Rows(rowIndex).Cells(columnIndex), Nothing, variables)
                                        ' A date is derived only from a successful numeric read,
                                        ' using the workbook so its date system applies.
                                        Dim valueTime As DateTime? = If(valueDbl Is Nothing, New DateTime?, ReadDateTime(sheet.Workbook, CDbl(valueDbl)))

                                        ' A single CellValue instance is shared by the matching
                                        ' column of all objects in the group.
                                        Dim cell As New TemplateItem.CellValue(value, valueBool, valueInt, valueDbl, valueTime)

                                        Dim column As TemplateItem.EnrichmentColumn
                                        For Each item In itemsDict
                                            column = item.Value.Columns.Item(countInner)
                                            column.ColumnValues.Add(cell)
                                        Next

                                        columnIndex += 1
                                    Next
                                End If
                            Else
                                ' Only rows with both B and C empty count toward the 100-row stop.
                                emptyRowsCounter += 1
                            End If

                            rowIndex += 1
                        End While


                        ' Flushes the last group of the sheet, which has no following header row
                        ' to trigger the flush.
                        If itemsDict IsNot Nothing Then
                            For Each item In itemsDict
                                result.Items.Add(item.Value)
                            Next
                        End If

                    End If
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#Region " ModelInfo"

        ''' <summary>
        ''' Reads the key from column C and the value from column D, and both must be non-empty.
        ''' Returns True only if the item count grew, so an unknown key returns False. Exceptions
        ''' here are reported through IgnoreException.
        ''' </summary>
        Private Shared Function TryLoadModelInfoItem(e As WorksheetRow, o As TemplateSection.TemplateInfo, s As Dictionary(Of String, String)) As Boolean
            Try
                Dim key As String = GetCellValue(e.Cells(2), True, s)
                Dim value As String = GetCellValue(e.Cells(3), True, s)

                If String.IsNullOrEmpty(key) = False And String.IsNullOrEmpty(value) = False Then
                    key = key.Trim.ToLower
                    Dim itemsCount0 As Integer = o.Items.Count

                    ' Keys are compared after trimming and lowercasing, so " Read Only " matches
                    ' "read only". An unrecognised key falls through, and the count check returns
                    ' False.
                    Select Case key
                        Case "name"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Name, value)

                        Case "description"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Description, value)

                        Case "author"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Author, value)

                        Case "key"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Key, value)

                        Case "group"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Group, value)

                        Case "version"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Version, value)

                        Case "startup"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Startup, value)

                        Case "read only"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.ReadOnly, value)

                        Case "link"
                            o.AddItem(TemplateSection.TemplateInfo.Keys.Link, value)

                    End Select

                    If o.Items.Count > itemsCount0 Then
                        Return True
                    End If
                End If

                Return False
            Catch ex As Exception
                IgnoreException(e.Index + 1, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stores one author detail from a key in column C and a value in column D; both must be
        ''' non-empty. Keys are matched after trimming and lowercasing, so "Author Email" becomes
        ''' AuthorEmail. The function returns True only if AddItem increased the item count.
        ''' </summary>
        Private Shared Function TryLoadModelAuthorItem(e As WorksheetRow, o As TemplateSection.ModelAuthor, s As Dictionary(Of String, String)) As Boolean
            Try
                Dim key As String = GetCellValue(e.Cells(2), True, s)
                Dim value As String = GetCellValue(e.Cells(3), True, s)

                If String.IsNullOrEmpty(key) = False And String.IsNullOrEmpty(value) = False Then
                    key = key.Trim.ToLower
                    Dim itemsCount0 As Integer = o.Items.Count

                    Select Case key
                        Case "author"
                            o.AddItem(TemplateSection.ModelAuthor.Keys.AuthorName, value)

                        Case "author address"
                            o.AddItem(TemplateSection.ModelAuthor.Keys.AuthorAddress, value)

                        Case "author email"
                            o.AddItem(TemplateSection.ModelAuthor.Keys.AuthorEmail, value)

                        Case "author phone"
                            o.AddItem(TemplateSection.ModelAuthor.Keys.AuthorPhone, value)
                    End Select

                    If o.Items.Count > itemsCount0 Then
                        Return True
                    End If
                End If

                Return False
            Catch ex As Exception
                IgnoreException(e.Index + 1, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stores one licensing entry under the same rules as the author loader. For example,
        ''' "Validity Period" becomes ValidityPeriod; any other key leaves the count unchanged and
        ''' returns False.
        ''' </summary>
        Private Shared Function TryLoadModelLicensingItem(e As WorksheetRow, o As TemplateSection.ModelLicense, s As Dictionary(Of String, String)) As Boolean
            Try
                Dim key As String = GetCellValue(e.Cells(2), True, s)
                Dim value As String = GetCellValue(e.Cells(3), True, s)

                If String.IsNullOrEmpty(key) = False And String.IsNullOrEmpty(value) = False Then
                    key = key.Trim.ToLower
                    Dim itemsCount0 As Integer = o.Items.Count

                    Select Case key
                        Case "authorized uses"
                            o.AddItem(TemplateSection.ModelLicense.Keys.AuthorizedUses, value)

                        Case "authorized use context"
                            o.AddItem(TemplateSection.ModelLicense.Keys.AuthorizedUseContext, value)

                        Case "authorized users"
                            o.AddItem(TemplateSection.ModelLicense.Keys.AuthorizedUsers, value)

                        Case "contract"
                            o.AddItem(TemplateSection.ModelLicense.Keys.Contract, value)

                        Case "validity period"
                            o.AddItem(TemplateSection.ModelLicense.Keys.ValidityPeriod, value)
                    End Select

                    If o.Items.Count > itemsCount0 Then
                        Return True
                    End If
                End If

                Return False
            Catch ex As Exception
                IgnoreException(e.Index + 1, ex)
                Return False
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Reads only column C. The trimmed, lowercased name is added as a dependency, so "  Base "
        ''' is stored as "base". Every non-empty row adds an item, and names already present are
        ''' added again.
        ''' </summary>
        Private Shared Function TryLoadDependsOnItem(e As WorksheetRow, o As TemplateSection.DependsOnTemplates, s As Dictionary(Of String, String)) As Boolean
            Try
                Dim template As String = GetCellValue(e.Cells(2), True, s)
                If String.IsNullOrEmpty(template) Then
                    Return False
                End If

                template = template.Trim.ToLower
                Dim item As New TemplateItem.DependsOnTemplate(template)
                o.Items.Add(item)

                Return True
            Catch ex As Exception
                IgnoreException(e.Index + 1, ex)
                Return False
            End Try
        End Function

#Region " ApplicationConfigurations"

        ''' <summary>
        ''' Requires a name in column C; the value in column D may be empty and is then passed
        ''' through untrimmed. Unlike the keyed loaders, the name is trimmed but keeps its case.
        ''' </summary>
        Private Shared Function TryLoadAppConfigItem(e As Worksheet, o As WorksheetRow, s As TemplateSection.ApplicationConfigurations, v As Dictionary(Of String, String)) As Boolean
            Try
                Dim name As String = GetCellValue(o.Cells(2), True, v)
                Dim value As String = GetCellValue(o.Cells(3), True, v)

                If String.IsNullOrEmpty(name) Then
                    Return False
                End If

                name = name.Trim()
                If Not String.IsNullOrEmpty(value) Then
                    value = value.Trim()
                End If
                Dim item As New TemplateItem.ApplicationConfiguration(name, value)

                s.Items.Add(item)

                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
                Return False
            End Try
        End Function

#End Region

#Region "IfcImportSectionSettings"


        ''' <summary>
        ''' Maps the value in column D to a nullable boolean before storing it under one of two
        ''' known setting names. An unrecognised value such as "maybe" becomes Nothing and is still
        ''' passed to AddItem, so the result depends only on whether the item count grew.
        ''' </summary>
        Private Shared Function TryLoadIfcImportSectionSettingsItem(e As Worksheet, o As WorksheetRow, s As TemplateSection.IfcImportSettings, v As Dictionary(Of String, String)) As Boolean
            Try
                Dim name As String = GetCellValue(o.Cells(2), True, v)
                Dim value As String = GetCellValue(o.Cells(3), True, v)

                If String.IsNullOrEmpty(name) = False And String.IsNullOrEmpty(value) = False Then
                    name = name.Trim.ToLower
                    Dim valueBool As Boolean?
                    Dim itemsCountBefore As Integer = s.Items.Count
                    ' Matching ignores surrounding spaces and case, so " YES " gives True and
                    ' "False" gives False.
                    Select Case value.Trim.ToLower
                        Case "yes", "true" : valueBool = True
                        Case "no", "false" : valueBool = False
                        Case Else : valueBool = Nothing
                    End Select

                    Select Case name
                        Case "import 2d annotations"
                            s.AddItem(TemplateSection.IfcImportSettings.Keys.Import2dAnnotations, valueBool)
                        Case "import 3d faces"
                            s.AddItem(TemplateSection.IfcImportSettings.Keys.Import3DFaces, valueBool)

                    End Select
                    If s.Items.Count > itemsCountBefore Then
                        Return True
                    End If
                End If
                Return False
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
                Return False
            End Try
        End Function

#End Region


        ''' <summary>
        ''' Reads the name from column C, the value from D and the author from E; only the value is
        ''' required. The name is passed exactly as read, possibly empty, while the value and a
        ''' present author are trimmed.
        ''' </summary>
        Private Shared Function TryLoadIfcImportConfigItem(e As Worksheet, o As WorksheetRow, s As TemplateSection.IfcImportConfigurations, v As Dictionary(Of String, String)) As Boolean
            Try
                Dim name As String = GetCellValue(o.Cells(2), True, v)
                Dim value As String = GetCellValue(o.Cells(3), True, v)
                Dim author As String = GetCellValue(o.Cells(4), True, v)


                If String.IsNullOrEmpty(value) Then
                    Return False
                Else
                    value = value.Trim()
                End If

                If Not String.IsNullOrEmpty(author) Then
                    author = author.Trim()
                End If

                Dim item As New TemplateItem.IfcImportConfiguration(name, value, author)
                s.Items.Add(item)
                Return True
            Catch ex As Exception
                IgnoreException(o.Index + 1, ex)
                Return False
            End Try
        End Function

    End Class
End Namespace
