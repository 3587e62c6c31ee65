' Detects what kind of template a file is, checks it, loads it, and works out the ordered stack of
' Excel templates it depends on and the IFC import configuration those templates define.
' GetTemplateType drives the other entry points: validation, signature checks and
' LoadTemplateFromFile all branch on its result. An .sba archive is opened with the shared archive
' password and classified by its first workbook entry. Excel workbooks are always read from a
' temporary copy through LoadWorkbookFromCopy. ResolveTemplateStackFromExcelFile produces a file
' list with dependencies first, which GetIfcImportConfigurationFromExcelFileStack can then fold,
' in list order, into one ModuleConfiguration.
Imports System.IO
Imports System.Xml
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template.Excel
Imports Infragistics.Documents.Excel

Partial Public Class TemplateEngine
    ''' <summary>
    ''' Classification tries IsExcelFile first, then the extension. An .sba archive that cannot be
    ''' opened, or that holds no .xls/.xlsx/.xlsm entry, stays Unknown, as does any other extension.
    ''' </summary>
    Public Shared Function GetTemplateType(fileName As String) As TemplateType
        Dim result As TemplateType = TemplateType.Unknown
        Dim extension As String
        Dim password As String = Nothing
        Dim archive As ArchiveModel.Archive = Nothing
        Dim entryName As String = Nothing
        Dim error_ As String = Nothing

        extension = Path.GetExtension(fileName)

        If IsExcelFile(fileName) Then
            result = TemplateType.Excel
        ElseIf extension.Equals(".sbt", StringComparison.OrdinalIgnoreCase) Then
            result = TemplateType.Xml
        ElseIf extension.Equals(".sba", StringComparison.OrdinalIgnoreCase) Then
            ' The Boolean result is ignored; when no password is available, password is passed to
            ' TryCreate as Nothing.
            ArchiveModel.Archive.TryGetArchivePassword(password)
            If ArchiveModel.Archive.TryCreate(fileName, True, password, error_, archive) Then
                ' Try to detect the template type by the first file wth the *.xls*|.. extension
                If archive.TryGetFirstEntryName("*.xls|*.xlsx|*.xlsm", entryName) Then
                    ' Recursing on the entry name maps Excel to ArchiveExcel and Xml to
                    ' ArchiveXml; any other type leaves the result Unknown.
                    Select Case GetTemplateType(entryName)
                        Case TemplateType.Xml
                            result = TemplateType.ArchiveXml
                        Case TemplateType.Excel
                            result = TemplateType.ArchiveExcel
                    End Select
                End If
                ' The archive is disposed only on the path where TryCreate produced one.
                archive.Dispose()
            End If
        End If

        ' Return the template type
        Return result

    End Function
    ''' <summary>
    ''' Errors are reported rather than rethrown, so the caller gets whatever was resolved before a
    ''' failure. The whole walk sits in one report group, so nested errors appear under it.
    ''' </summary>
    Public Shared Function ResolveTemplateStackFromExcelFile(fileName As String) As List(Of String)
        Dim templateStack As List(Of String) = Nothing

        Application.StartReportGroup($"Resolving template stack for {fileName}")

        Try
            templateStack = New List(Of String)
            ResolveTemplateStack(fileName, templateStack)
        Catch ex As Exception
            Application.ReportError($"Resolving template stack failed with the following message: {ex.Message}")
        Finally
            ' Ending the group in Finally keeps report groups balanced even when resolution
            ' throws.
            Application.EndReportGroup()
        End Try

        Return templateStack
    End Function

    ''' <summary>
    ''' Loads the workbook from a copy of the file. The stream is closed and the copy deleted
    ''' once loading has finished, also when it fails.
    ''' </summary>
    Private Shared Function LoadWorkbookFromCopy(fileName As String) As Workbook
        Dim tempfile As String = Cube.GetTempFile()
        File.Copy(fileName, tempfile)
        Try
            Using workbookStream = File.OpenRead(tempfile)
                Return Workbook.Load(workbookStream)
            End Using
        Finally
            ' Finally runs after the Using block has closed the stream, so the temporary file is
            ' no longer open when it is deleted.
            File.Delete(tempfile)
        End Try
    End Function

    ''' <summary>
    ''' Depth-first walk that places each template's dependencies ahead of the template itself in
    ''' templateStack. The list also serves as the set of files already visited.
    ''' </summary>
    Private Shared Sub ResolveTemplateStack(fileName As String, templateStack As List(Of String))
        Try
            ' The file is listed while its dependencies resolve, so a dependency cycle ends here.
            templateStack.Add(fileName)

            ' Open the workbook
            Dim templateWorkbook As Workbook = LoadWorkbookFromCopy(fileName)

            Dim worksheets As New Dictionary(Of String, List(Of String))
            Dim errors As New Dictionary(Of String, String)
            Dim section As TemplateSection.TemplateSectionBase = Nothing

            ' ***
            ' *** Load template dependencies
            ' ***
            If ExcelEngine.TryLoadSection(TemplateSections.DependsOnTemplates, templateWorkbook, worksheets, errors, section) Then
                For Each dependency As TemplateItem.DependsOnTemplate In DirectCast(section, TemplateSection.DependsOnTemplates).Items

                    Dim foundTemplate As TemplateInfo = Nothing

                    ' A dependency is matched first by exact key. Failing that, it matches the
                    ' first template whose name is equal after trimming and lower-casing, so "
                    ' Base " finds a template named "base".
                    If Templates.ContainsKey(dependency.keyOrName) Then
                        foundTemplate = Templates(dependency.keyOrName)
                    Else
                        For Each item In Templates
                            If item.Value.Name.Trim().ToLower() = dependency.keyOrName.Trim().ToLower() Then
                                foundTemplate = item.Value
                                Exit For
                            End If
                        Next
                    End If

                    If foundTemplate Is Nothing Then
                        ' The template was not found
                        ReportAppError(String.Format("Cannot find template with the name or key : {0}", dependency.keyOrName), dependency)
                    Else
                        ' The template was found. Resolve its stack
                        If Not templateStack.Contains(foundTemplate.FileName) Then
                            ' Skipping files already in the list stops cycles and duplicates. For
                            ' example, when A needs B and B needs A, B sees A listed and does not
                            ' recurse.
                            ResolveTemplateStack(foundTemplate.FileName, templateStack)
                        End If
                    End If
                Next
            End If

            ' Moving the file to the end after its dependencies gives post-order. Example: A needs
            ' B and B needs C; the list grows to [A,B,C], C is moved to the end, B then gives
            ' [A,C,B], and A gives [C,B,A].
            templateStack.Remove(fileName)
            If Not templateStack.Contains(fileName) Then
                templateStack.Add(fileName)
            End If

        Catch ex As Exception
            ' On failure only this file is dropped; dependencies already resolved stay in the
            ' list. The error is reported instead of reaching the caller.
            templateStack.Remove(fileName)
            Application.ReportError($"Resolving template stack for {fileName} failed with the following message: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Files are processed in list order into one configuration, so with a stack from
    ''' ResolveTemplateStackFromExcelFile, dependencies are applied before their dependents. A
    ''' failure in any workbook stops the loop, and the configuration built so far is returned.
    ''' </summary>
    Public Shared Function GetIfcImportConfigurationFromExcelFileStack(fileNames As List(Of String)) As Developer.Core.ModuleConfiguration
        Dim templateImportConfiguration As Developer.Core.ModuleConfiguration = New Developer.Core.ModuleConfiguration

        Try
            ' Open the workbooks
            For Each fileName In fileNames
                Dim templateWorkbook As Workbook = LoadWorkbookFromCopy(fileName)

                ' These are created fresh for each file, and both section loads for that workbook
                ' share them.
                Dim worksheets As New Dictionary(Of String, List(Of String))
                Dim errors As New Dictionary(Of String, String)
                Dim section As TemplateSection.TemplateSectionBase = Nothing

                ' ***
                ' *** Load IFC import settings
                ' ***
                If ExcelEngine.TryLoadSection(TemplateSections.IfcImportSettings, templateWorkbook, worksheets, errors, section) Then
                    Dim templateImportSettings As TemplateSection.IfcImportSettings = DirectCast(section, TemplateSection.IfcImportSettings)
                    For Each setting In templateImportSettings.Items

                        Dim settingValue = setting.Value.Value

                        ' A setting with no value leaves the configuration untouched.
                        If settingValue.HasValue Then
                            Select Case setting.Value.Key

                                ' The sense is inverted: importing annotations sets
                                ' SKIPANNOTATIONS to OFF, while not importing them adds the key
                                ' with no value.
                                Case TemplateSection.IfcImportSettings.Keys.Import2dAnnotations
                                    Dim key As String = "SKIPANNOTATIONS"
                                    If settingValue.GetValueOrDefault() Then
                                        templateImportConfiguration.Add(key, "OFF")
                                    Else
                                        templateImportConfiguration.Add(key)
                                    End If

                                ' Here the sense is direct: true adds IMPORTFACES with no value,
                                ' and false sets it to OFF.
                                Case TemplateSection.IfcImportSettings.Keys.Import3DFaces
                                    Dim key As String = "IMPORTFACES"
                                    If settingValue.GetValueOrDefault() Then
                                        templateImportConfiguration.Add(key)
                                    Else
                                        templateImportConfiguration.Add(key, "OFF")
                                    End If
                            End Select
                        End If
                    Next
                End If

                ' ***
                ' *** Load template import configurations
                ' ***
                If ExcelEngine.TryLoadSection(TemplateSections.IfcImportConfiguration, templateWorkbook, worksheets, errors, section) Then
                    For Each item As TemplateItem.IfcImportConfiguration In DirectCast(section, TemplateSection.IfcImportConfigurations).Items
                        Select Case item.ActionResolved
                            Case IfcImportAction.Set
                                If String.IsNullOrEmpty(item.Value) Then
                                    templateImportConfiguration.Add(item.Key)
                                Else
                                    templateImportConfiguration.Add(item.Key, item.Value)
                                End If

                            Case IfcImportAction.Remove
                                ' Removal is recorded as a marker value rather than by deleting
                                ' the key, so the key stays in the configuration carrying
                                ' [REMOVE_KEY].
                                templateImportConfiguration.Add(item.Key, "[REMOVE_KEY]")

                            Case IfcImportAction.Append
                                If Not templateImportConfiguration.Contains(item.Key) Then
                                    templateImportConfiguration.Add(item.Key, item.Value)
                                Else
                                    ' Append concatenates with no separator: an existing value "A"
                                    ' and an item value "B" give "AB".
                                    templateImportConfiguration.Add(item.Key, templateImportConfiguration.Item(item.Key).Value + item.Value)
                                End If

                        End Select
                    Next item
                End If
            Next
        Catch ex As Exception
            Application.ReportError($"Resolving IFC import configuration failed with the following message: {ex.Message}")
        End Try

        Return templateImportConfiguration

    End Function

    ''' <summary>
    ''' XML and ArchiveXml files pass without inspection. A plain Excel file passes only when
    ''' TryGetArchiveRequiredSignature reports that no signature is required.
    ''' </summary>
    Friend Shared Function IsValidTemplateFile(fileName As String) As Boolean

        Dim archive As ArchiveModel.Archive = Nothing
        Dim valid As Boolean
        Dim password As String = Nothing

        Select Case GetTemplateType(fileName)

            Case TemplateType.Excel
                Dim requiredSignature As String = Nothing
                If ArchiveModel.Archive.TryGetArchiveRequiredSignature(requiredSignature) Then
                    Return False
                End If
                Return True

            Case TemplateType.Xml
                Return True

            Case TemplateType.ArchiveExcel
                ' We have to validate the archive and its templates here
                ArchiveModel.Archive.TryGetArchivePassword(password)
                Dim error_ As String = Nothing
                ' An Excel archive is valid only if it opens and its first valid workbook entry
                ' passes ValidateEntry. When there is no such entry, valid keeps its default of
                ' False.
                If Not ArchiveModel.Archive.TryCreate(fileName, True, password, error_, archive) Then
                    Return False
                End If
                Dim entry As ArchiveModel.ArchiveEntry = Nothing
                If archive.TryGetFirstValidEntry("*.xls|*.xlsx|*.xlsm", entry) Then
                    valid = archive.ValidateEntry(entry, error_)
                End If
                ' The archive is released before the result is returned, whichever way validation
                ' went.
                archive.Dispose()
                Return valid

            Case TemplateType.ArchiveXml
                Return True

            ' Unknown types are never valid.
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Checked for every template of a stack before any is applied. When no archive signature is
    ''' required every template passes; when one is, only an archive that Archive.TryCreate opens
    ''' (it refuses any other signer) passes, and plain Excel or XML files fail.
    ''' </summary>
    Friend Shared Function ValidateTemplateSignature(fileName As String) As Boolean
        Dim requiredSignature As String = Nothing
        If Not ArchiveModel.Archive.TryGetArchiveRequiredSignature(requiredSignature) Then Return True
        Select Case GetTemplateType(fileName)
            Case TemplateType.ArchiveExcel, TemplateType.ArchiveXml
                Dim password As String = Nothing
                ArchiveModel.Archive.TryGetArchivePassword(password)
                Dim archive As ArchiveModel.Archive = Nothing
                Dim message As String = Nothing
                ' The archive is opened only to check that TryCreate accepts it, and it is
                ' released at once.
                If Not ArchiveModel.Archive.TryCreate(fileName, True, password, message, archive) Then Return False
                archive.Dispose()
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Overload that loads with an empty variable set.
    ''' </summary>
    Public Function LoadTemplateFromFile(fileName As String) As Boolean

        Return LoadTemplateFromFile(fileName, New Dictionary(Of String, String))

    End Function

    ''' <summary>
    ''' Dispatches on GetTemplateType. ArchiveXml and Unknown files fall to Case Else and return
    ''' False, so only Excel files, XML files and Excel archives load here.
    ''' </summary>
    Public Function LoadTemplateFromFile(fileName As String, variables As Dictionary(Of String, String)) As Boolean

        Dim success As Boolean
        Dim error_ As String = Nothing

        Select Case GetTemplateType(fileName)

            Case TemplateType.Excel
                success = LoadTemplateFromExcelFile(fileName, variables)
                Return success

            Case TemplateType.Xml
                success = LoadTemplateFromXmlFile(fileName, variables)
                Return success

            Case TemplateType.ArchiveExcel
                Dim archive As ArchiveModel.Archive = Nothing
                Dim password As String = Nothing
                ArchiveModel.Archive.TryGetArchivePassword(password)
                If Not ArchiveModel.Archive.TryCreate(fileName, True, password, error_, archive) Then
                    Return False
                End If
                Dim templateWorkbook As Workbook = Nothing
                Dim result As Boolean
                ' result stays False when the archive yields no workbook; the archive is disposed
                ' after the load either way.
                If TryGetArchiveWorkbook(archive, templateWorkbook) Then
                    result = LoadTemplateFromExcelWorkbook(templateWorkbook, variables)
                End If
                archive.Dispose()
                Return result

            Case Else
                Return False
        End Select
    End Function

    Public Function LoadTemplateFromExcelFile(fileName As String) As Boolean

        Return LoadTemplateFromExcelFile(fileName, New Dictionary(Of String, String))

    End Function

    ''' <summary>
    ''' Any failure while copying or loading the workbook is reported and returned as False instead
    ''' of being thrown.
    ''' </summary>
    Public Function LoadTemplateFromExcelFile(fileName As String, variables As Dictionary(Of String, String)) As Boolean

        Try
            ' Open the workbook
            Dim templateWorkbook As Workbook = LoadWorkbookFromCopy(fileName)


            Return LoadTemplateFromExcelWorkbook(templateWorkbook, variables)
        Catch ex As Exception
            Application.ReportError("Opening the template failed", ex)
            Return False
        End Try

    End Function

End Class
