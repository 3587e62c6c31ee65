' Reads template metadata such as name, key, flags, link and image from an Excel workbook.
' GetTemplateInfoFromExcelFile holds a shared lock while it copies the file to a temporary path.
' It loads the workbook from that copy, then closes and deletes the copy before handing the
' workbook to LoadTemplateInfoFromExcelFile. That method walks the label and value rows of the
' Template section on a sheet located by FindSheet among the names Settings and Info.
' GetTemplateVersion separately reads a version label from the first cell of the Settings sheet.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Infragistics.Documents.Excel
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Template.Definitions
Imports Belritro.Simplebim.Developer.IFC4
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports Belritro.Simplebim.Developer.Utilities
Imports Belritro.Simplebim.Developer.Common


Namespace Excel

    Partial Public Class ExcelEngine

        ''' <summary>
        ''' Shared lock object; every call of GetTemplateInfoFromExcelFile copies, loads and deletes
        ''' its temporary file under it, so those steps never interleave between threads.
        ''' </summary>
        Private Shared [Sync] As New Object

        ''' <summary>
        ''' All members are shared, and this private constructor keeps the class from being
        ''' instantiated outside itself.
        ''' </summary>
        Private Sub New()
            ' Dummy method.
        End Sub

        Public Shared Function GetTemplateInfoFromExcelFile(file As String, temporary As Boolean) As TemplateInfo

            Dim tempFile As String
            Dim tempStream As FileStream
            Dim templateInfo As TemplateInfo

            SyncLock [Sync]

                ' Copy template file to temporary file.
                tempFile = Belritro.Simplebim.Developer.Core.DataCube.Cube.GetTempFile(IO.Path.GetExtension(file).TrimStart("."c))
                ' Loading from a copy means the workbook is never parsed from the caller's file
                ' itself.
                System.IO.File.Copy(file, tempFile)

                ' Open the temporary file as a read only stream
                tempStream = System.IO.File.OpenRead(tempFile)

                ' Load excel template file.
                Dim workbook As Workbook
                ' The Finally closes the stream and deletes the copy even when Workbook.Load
                ' throws; the exception then leaves the method and SyncLock releases the lock.
                Try
                    workbook = Workbook.Load(tempStream, Nothing)
                Finally
                    tempStream.Close()
                    System.IO.File.Delete(tempFile)
                End Try

                ' Load template information from excel file.
                templateInfo = LoadTemplateInfoFromExcelFile(workbook, file, tempFile, temporary)

            End SyncLock

            Return templateInfo

        End Function

        ''' <summary>
        ''' Fills a TemplateInfo from the workbook and returns it, or returns Nothing when no key is
        ''' found and temporary is False.
        ''' </summary>
        Friend Shared Function LoadTemplateInfoFromExcelFile(workbook As Workbook, file As String, tempFile As String, temporary As Boolean) As TemplateInfo

            Dim worksheet As Worksheet = Nothing
            Dim section As String = String.Empty
            Dim dist As New Dictionary(Of String, String)

            ' Load template information from excel file.
            Dim templateInfo As New TemplateInfo(tempFile, file)

            ' Read template information from excel file.
            If (FindSheet(New List(Of String) From {"Settings", "Info"}, workbook, worksheet)) Then
                Dim rowIdx As Integer = 0
                Dim emptyRows As Integer = 0
                ' Scanning stops after 100 consecutive rows with zero-based columns 1 and 2 both
                ' empty. A filled column 1 starts a new section and resets the count. Example: a
                ' section header followed by 100 blank rows ends the loop at the 100th blank row.
                ' A row with only column 2 filled neither resets nor increments the count.
                While (emptyRows < 100)

                    If (worksheet.Rows(rowIdx).Cells(1).Value IsNot Nothing) Then

                        ' Start of a new section.
                        section = worksheet.Rows(rowIdx).Cells(1).Value.ToString
                        emptyRows = 0

                    ElseIf (worksheet.Rows(rowIdx).Cells(1).Value Is Nothing And worksheet.Rows(rowIdx).Cells(2).Value Is Nothing) Then

                        ' Count empty rows.
                        emptyRows = emptyRows + 1

                    ElseIf (section = "Template") Then

                        ' Despite the variable names, value holds the setting label from column 2
                        ' and name holds that setting's text from column 3.
                        Dim value As String = GetCellValue(worksheet.Rows(rowIdx).Cells(2), True, dist)
                        Dim name As String = GetCellValue(worksheet.Rows(rowIdx).Cells(3), True, dist)

                        If (Not String.IsNullOrEmpty(value) And Not String.IsNullOrEmpty(name)) Then

                            ' Labels are matched after lowercasing and trimming, so " Read Only "
                            ' selects the read only case. Unrecognised labels are ignored.
                            Select Case (value.ToLower.Trim)

                                Case "name"
                                    templateInfo.Name = name.Trim

                                Case "description"
                                    templateInfo.Description = TemplateEngine.GetDescriptionValueFromExcelValue(name)

                                Case "author"
                                    templateInfo.Author = name.Trim

                                Case "key"
                                    templateInfo.Key = name.Trim

                                Case "group"
                                    templateInfo.Group = name.Trim

                                Case "version"
                                    templateInfo.Version = name.Trim

                                Case "startup"
                                    ' UNKNOWN is treated like OFF, so text that cannot be parsed
                                    ' as a logical leaves Startup False.
                                    Select Case (TemplateEngine.ParseLogical(name.Trim))

                                        Case LogicalType.OFF
                                            templateInfo.Startup = False

                                        Case LogicalType.ON
                                            templateInfo.Startup = True

                                        Case LogicalType.UNKNOWN
                                            templateInfo.Startup = False

                                    End Select

                                Case "read only"
                                    Dim enable As LogicalType = TemplateEngine.ParseLogical(name.Trim)
                                    ' As with startup, an unparseable value gives ReadOnly False.
                                    Select Case (enable)

                                        Case LogicalType.OFF
                                            templateInfo.ReadOnly = False

                                        Case LogicalType.ON
                                            templateInfo.ReadOnly = True

                                        Case LogicalType.UNKNOWN
                                            templateInfo.ReadOnly = False

                                    End Select

                                Case "link"
                                    Dim link As String
                                    link = TemplateEngine.GetDescriptionValueFromExcelValue(name)
                                    Dim linkUri As Uri
                                    Try
                                        ' New Uri(String) throws for relative or malformed text.
                                        ' The catch then leaves Link at whatever it held before.
                                        linkUri = New Uri(link)
                                        templateInfo.Link = linkUri
                                    Catch exception As Exception
                                        ' Dummy catch, do nothing when the uri is not valid.
                                    End Try

                            End Select

                        End If
                    End If

                    rowIdx = rowIdx + 1

                End While

                ' Read template image
                Dim shape As WorksheetShape
                ' Only the first image shape on the sheet is taken; Exit For skips any later ones.
                For Each shape In worksheet.Shapes

                    If (TypeOf (shape) Is WorksheetImage) Then

                        Dim image As WorksheetImage
                        image = shape

                        ' Load and show image.
                        templateInfo.Image = image.Image
                        Exit For

                    End If

                Next

            End If

            ' A missing key is replaced by a random GUID only for temporary templates. For
            ' non-temporary templates the whole result is discarded and Nothing is returned.
            If (String.IsNullOrEmpty(templateInfo.Key)) Then

                ' Create new template key.
                If (temporary) Then
                    templateInfo.Key = Guid.NewGuid.ToString
                Else
                    Return Nothing
                End If

            End If

            Return templateInfo

        End Function

        ''' <summary>
        ''' Returns the text after the label "template version" in cell A1 of Settings, lowercased
        ''' and trimmed. For example, "Template Version 2.1" yields "2.1".
        ''' </summary>
        Public Shared Function GetTemplateVersion(workbook As Workbook) As String

            Dim version As String
            Dim description As String
            Dim values As Dictionary(Of String, String)
            description = Nothing
            values = New Dictionary(Of String, String)()

            Try
                If (workbook.Worksheets.Exists("Settings")) Then
                    ' AndAlso makes sure description is inspected only when TryGetCellValue
                    ' reported success. The label search ignores case.
                    If (TryGetCellValue(workbook.Worksheets("Settings").Rows(0).Cells(0), True, values, description) AndAlso description.ToLower.Contains("template version")) Then
                        version = description.ToLower.Replace("template version", String.Empty).Trim
                        Return version
                    End If
                End If
            Catch exception As Exception
            End Try

            ' Reached when the Settings sheet is absent or the label is not found. It is also
            ' reached when any exception was swallowed above, so older workbooks report "OLD".
            version = "OLD"
            Return version

        End Function

    End Class

End Namespace
