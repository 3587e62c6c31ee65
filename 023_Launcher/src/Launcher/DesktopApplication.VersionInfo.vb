' Loads the launcher's branding and version settings from the encrypted first line of a file in
' the application directory. A marker of "1" in the first field selects built-in defaults;
' otherwise the line is read as a tilde-separated record, a stored MD5 is checked against a named
' file, and the running version is checked against a minimum. The other members support startup:
' they replace images from a Docs folder, point native library loading at a lib folder, migrate
' settings from the previous version's folder, list cultures from satellite folders and fill table
' types on a background worker.
Imports System.ComponentModel
Imports System.IO
Imports App.Localization
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Editor.Desktop.Common

Namespace Launcher
Partial Friend Class DesktopApplication
    Inherits ApplicationServices.WindowsFormsApplicationBase

    ''' <summary>
    ''' Third backslash-separated part of field 15, or a fixed value in the default branch.
    ''' </summary>
    Private _productCode As String
    ''' <summary>
    ''' Taken from field 19, where "1" means no website and becomes empty.
    ''' </summary>
    Private _websiteUrl As String

    ''' <summary>
    ''' Every failure path returns False: a missing file, a hash or version mismatch, or any
    ''' exception, such as a missing field index, a malformed version string or an unreadable image.
    ''' Fields assigned before the failing step keep their new values.
    ''' </summary>
    Private Function LoadVersionInfo() As Boolean
        Try
            Dim directoryPath = My.Application.Info.DirectoryPath

            Dim versionFile As New FileInfo(directoryPath & "\Simplebim.exe")
            If (versionFile.Exists = False) Then
                Return False
            End If

            Dim line As String
            ' Only the first line is read, because it holds the whole encrypted record.
            Using reader As StreamReader = File.OpenText(versionFile.FullName)
                line = reader.ReadLine
            End Using

            ' The record is split on tilde first, and then each "[/con/]" is turned back into a
            ' literal tilde, so a field can contain one. For example, "a[/con/]b~c" gives the
            ' fields "a~b" and "c". Replacing before the split would cut such a field in two.
            Dim fields As String() = (New EmbeddedResources.EmbeddedDataHolder().DecryptString(line)).Split(CChar("~"))
            For index As Integer = 0 To fields.Length - 1
                fields(index) = fields(index).Replace("[/con/]", "~")
            Next

            ' Any value other than "1" is taken as the application name, and the full positional
            ' record of at least 26 fields is expected.
            If fields(0) = "1" Then
                _cubeFolder = "1.3.3.7"
                _companyName2 = "Ct7RmYp"
                _exportFolder = "Demo"
                _importFolder = "8"
                AppName = "FhQCw"
                _lastProjectPath = New Belritro.Simplebim.Developer.Core.Version(My.Application.Info.Version).ToString()
                _logoBitmap = LocalizedResources.SplashImage()
                _aboutImage = Nothing
                _aboutBitmap = LocalizedResources.BitmapResource23()
                ' In both branches the splash size is copied from the about bitmap's width and
                ' height.
                _splashWidth = _aboutBitmap.Width
                _splashHeight = _aboutBitmap.Height
                _copyrightText = "FhQCw"
                _copyrightText2 = String.Format("{0}\Vendor.BdPkv17oNB", directoryPath)
                _companyName = "FhQCw"
                _editionName = "FhQCw"
                _productCode = "a1b2c3d4e5"
                _environmentInfo = String.Empty

                _startupCanvasGuid = "Copyright © 2012-2024 Example Software Ltd. All rights reserved."
                _websiteUrl = "http://www.vendor.example"
                TitleTemplate = LocalizedResources.StringResource05()
                DescriptionTemplate = TitleTemplate
                _supportUrl = "info@vendor.example"
                _tutorialVideosUrl = "Example Software Ltd., 1000 Sample City, Example Street 1"
                _supportEmail = "+00 0 000 0000"
            Else
                ' Field positions are fixed. An index beyond the record's length throws, and the
                ' outer Catch turns that into False.
                AppName = fields(0)
                _lastProjectPath = fields(1)
                _cubeFolder = fields(2)
                _companyName2 = fields(3)
                _exportFolder = fields(4)
                _importFolder = fields(5)
                ' Reading fields 6 to 12 requires them to be present, although their values are
                ' not stored.
                Dim unusedField6 = fields(6)
                Dim unusedField7 = fields(7)
                Dim unusedField8 = fields(8)
                Dim unusedField9 = fields(9)
                Dim unusedField10 = fields(10)
                Dim unusedField11 = fields(11)
                Dim unusedField12 = fields(12)
                _copyrightText2 = fields(13)
                Dim storedHash = fields(14)

                ' A "1" in field 14 skips the hash check and shows a warning box instead.
                ' Otherwise the MD5 of the file named in field 13, resolved against the
                ' application directory, must equal the stored value.
                If storedHash = "1" Then
                    MsgBox("Használati feltételek kiértékelése folyamatban", MsgBoxStyle.Exclamation, AppName)
                Else
                    Dim expectedHash As String = ComputeMd5Hash(String.Format("{0}\{1}", directoryPath, _copyrightText2), False)
                    If storedHash <> expectedHash Then Return False
                End If

                ' Image.FromFile throws if a file is missing or is not an image, which makes the
                ' whole load fail.
                _logoBitmap = CType(Image.FromFile(String.Format("{0}\FhQCw", directoryPath)), Bitmap)
                _aboutImage = CType(Image.FromFile(String.Format("{0}\kF9bEqa7", directoryPath)), Bitmap)
                _aboutBitmap = CType(Image.FromFile(String.Format("{0}\rrQu6nA", directoryPath)), Bitmap)
                _splashWidth = _aboutBitmap.Width
                _splashHeight = _aboutBitmap.Height
                _iconImage = CType(Image.FromFile(String.Format("{0}\pECgumcVo4", directoryPath)), Bitmap)
                _bannerImage = CType(Image.FromFile(String.Format("{0}\KjH0IN3y12", directoryPath)), Bitmap)
                _helpBitmap = CType(Image.FromFile(String.Format("{0}\Sx6KZjlrY", directoryPath)), Bitmap)

                _copyrightText = "JhQCw"
                ' Field 13 becomes an absolute path only here, after the hash was computed over
                ' the same combined path.
                _copyrightText2 = String.Format("{0}\{1}", directoryPath, _copyrightText2)

                ' Field 15 must have at least three backslash-separated parts; fewer parts throw
                ' an index error.
                Dim brandingParts = fields(15).Split(CChar("\"))
                _companyName = brandingParts(0)
                _editionName = brandingParts(1)
                _productCode = brandingParts(2)

                _environmentInfo = fields(16)
                ' A "1" clears the text and a non-empty value gets a newline, so the version line
                ' below is always the last line. For example, "Build A" becomes "Build A", a
                ' newline and the version line, while "1" leaves only the version line.
                If _environmentInfo Is Nothing OrElse _environmentInfo = "1" Then
                    _environmentInfo = String.Empty
                ElseIf Not String.IsNullOrEmpty(_environmentInfo) Then
                    _environmentInfo = _environmentInfo & Environment.NewLine
                End If
                _environmentInfo = _environmentInfo & String.Format("Nagy verzió azonosító: {0}", New Belritro.Simplebim.Developer.Core.Version(My.Application.Info.Version).ToString)

                _borrowedUntil = fields(17)
                ' Field 17 acts as a minimum version. The major parts must match and the running
                ' version must not be lower. With "5.2" stored, running 5.1 fails, 6.0 fails and
                ' 5.3 passes.
                If New Belritro.Simplebim.Developer.Core.Version(My.Application.Info.Version).Major <> New Belritro.Simplebim.Developer.Core.Version(New System.Version(_borrowedUntil)).Major Then Return False
                If New Belritro.Simplebim.Developer.Core.Version(My.Application.Info.Version) < New Belritro.Simplebim.Developer.Core.Version(New System.Version(_borrowedUntil)) Then Return False

                _startupCanvasGuid = fields(18)
                _websiteUrl = fields(19)
                ' Throughout this block, "1" is the marker for no value and becomes an empty
                ' string.
                If _websiteUrl = "1" Then _websiteUrl = String.Empty
                TitleTemplate = fields(20)
                If TitleTemplate = "1" Then TitleTemplate = String.Empty
                DescriptionTemplate = fields(21)
                If DescriptionTemplate = "1" Then DescriptionTemplate = String.Empty
                _supportUrl = fields(22)
                If _supportUrl = "1" Then _supportUrl = String.Empty
                _tutorialVideosUrl = fields(23)
                If _tutorialVideosUrl = "1" Then _tutorialVideosUrl = String.Empty
                _supportEmail = fields(24)
                If _supportEmail = "1" Then _supportEmail = String.Empty
                _overrideColorText = fields(25)
                If _overrideColorText = "1" Then _overrideColorText = String.Empty

            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Sub ImportImagesFromDirectory()
        ' Each .bmp in the Docs subfolder is added to the image customizer or replaces an existing
        ' entry. The key is the file name with the fixed prefix and the extension removed, so two
        ' files that reduce to the same key leave only the later one.
        Dim docsPath = String.Format("{0}\Docs", My.Application.Info.DirectoryPath)
        If Directory.Exists(docsPath) Then
            Dim imageFiles = Directory.GetFiles(docsPath, "*.bmp")
            For fileIndex = 0 To imageFiles.Length - 1
                Dim filePath = imageFiles(fileIndex)

                Dim image = System.Drawing.Image.FromFile(filePath)
                Dim fileInfo = New FileInfo(filePath)
                Dim imageName = fileInfo.Name

                imageName = Belritro.Simplebim.Developer.Core.Application.RemovePrefix(imageName, "tpTMhEXIZ1nbn8NZFp9", False)
                imageName = Belritro.Simplebim.Developer.Core.Application.RemovePostfix(imageName, fileInfo.Extension, True)

                ' GetMainFrame must already return a frame with a cube player when this runs.
                GetMainFrame().CubePlayer.ImageCustomizer.AddorReplaceImage(imageName, image)
            Next
        End If
    End Sub

    Private Sub ConfigureDllDirectory()
        ' The native DLL search path is set to lib first. Opening and closing an empty model then
        ' makes the native engine load from that folder straight away.
        SetDllDirectory(String.Format("{0}\lib", My.Application.Info.DirectoryPath))
        IfcEngine.IfcEngineNative.CloseModel(IfcEngine.IfcEngineNative.OpenModel(IntPtr.Zero))
    End Sub

    Private ReadOnly Property GetTotalMemoryGb() As Double
        Get
            ' The value is in decimal gigabytes; for example, 17,179,869,184 bytes gives about
            ' 17.18.
            Return (My.Computer.Info.TotalPhysicalMemory) / 1000000000
        End Get
    End Property

    ''' <summary>
    ''' Null or empty input gives an empty string. "C:\a\report.txt" gives "report", and a name
    ''' without an extension comes back whole because Extension is empty.
    ''' </summary>
    Friend Function GetFileNameWithoutExtension(ByVal filePath As String) As String
        If Not String.IsNullOrEmpty(filePath) Then
            Dim fileInfo = New FileInfo(filePath)
            Return fileInfo.Name.Substring(0, fileInfo.Name.Length - fileInfo.Extension.Length)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' The icon comes from the override image when one is set, otherwise from the splash resource.
    ''' It is disposed only after the modal viewer has closed.
    ''' </summary>
    Private Sub ShowEventLog(ByVal eventLogItems As List(Of EventLogItemEventArgs))
        Dim applicationIcon As Icon
        If Override.ApplicationImage IsNot Nothing Then
            applicationIcon = Belritro.Simplebim.Developer.Core.Application.BitmapToIcon(Override.ApplicationImage)
        Else
            applicationIcon = Belritro.Simplebim.Developer.Core.Application.BitmapToIcon(LocalizedResources.SplashImage())
        End If

        Using eventLogViewer As New Belritro.Simplebim.Developer.Desktop.frmEventLogViewer(eventLogItems, eventLogItems.Count, applicationIcon)
            eventLogViewer.ShowDialog(Belritro.Simplebim.Editor.Desktop.Common.Broker.Frame)
        End Using
        applicationIcon.Dispose()
    End Sub

    ''' <summary>
    ''' Migration runs only when the current settings folder holds no files and the product version
    ''' parses as an integer. The previous folder is found by lowering the version by one, for
    ''' example "24" to "23", which means the broker's version is briefly changed.
    ''' </summary>
    Private Function MigrateSettings() As Boolean
        Dim settingsPath As String = Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsPath(True, Nothing)
        Dim settingsDirectory As New DirectoryInfo(settingsPath)
        If settingsDirectory.GetFiles().Length <> 0 Then
            Return False
        End If

        Dim productVersion As String = Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsProductVersion
        Dim versionNumber As Integer
        If Not Integer.TryParse(productVersion, versionNumber) Then
            Return False
        End If

        Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsProductVersion = (versionNumber - 1).ToString
        Dim previousSettingsPath As String = Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsPath(False, Nothing)
        Dim previousSettingsDirectory As New DirectoryInfo(previousSettingsPath)
        ' The original version is restored at once, so later calls see the current settings path
        ' again.
        Belritro.Simplebim.Editor.Core.Common.Broker.ApplicationSettingsProductVersion = productVersion

        ' The copy happens only if the previous folder exists and has files. Matching files and
        ' one subfolder are then removed from the copy, and True is returned only on this path.
        If previousSettingsDirectory.Exists AndAlso previousSettingsDirectory.GetFiles().Length > 0 Then
            My.Computer.FileSystem.CopyDirectory(previousSettingsPath, settingsPath)
            Dim obsoleteFiles As FileInfo() = settingsDirectory.GetFiles("*.Ww9sKq")
            For fileIndex As Integer = 0 To obsoleteFiles.Length - 1
                obsoleteFiles(fileIndex).Delete()
            Next
            If Directory.Exists(settingsPath & "\Zk3PdNa") Then
                My.Computer.FileSystem.DeleteDirectory(settingsPath & "\Zk3PdNa", FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Hungarian is always the first entry. After it, any subfolder named with five characters and
    ''' a hyphen at index 2, such as "de-DE", is added. Names that GetCultureInfo rejects throw, and
    ''' the empty Catch skips them.
    ''' </summary>
    Private Function GetAvailableCultures() As List(Of Globalization.CultureInfo)
        Dim directories As String() = Directory.GetDirectories(My.Application.Info.DirectoryPath)
        Dim cultures As New List(Of Globalization.CultureInfo)
        cultures.Add(Globalization.CultureInfo.GetCultureInfo("hu-HU"))
        For Each directoryPath In directories
            Try
                Dim directoryInfo As DirectoryInfo = New DirectoryInfo(directoryPath)
                If directoryInfo.Name.Length = 5 Then
                    If directoryInfo.Name.Substring(2, 1) = "-" Then
                        Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo(directoryInfo.Name)
                        cultures.Add(culture)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next
        Return cultures
    End Function

    Private Sub HandleKeyDownEvent(ByVal sender As Object, ByVal e As KeyEventArgs)
    End Sub

#Region "10.Init Window"

    Private Sub HandleKeyUpEvent(ByVal sender As Object, ByVal e As KeyEventArgs)
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It builds the full-access table type dictionary, adds the tables,
    ''' and then drops the local reference.
    ''' </summary>
    Private Sub LoadTableTypesWork(sender As Object, e As DoWorkEventArgs) Handles _libraryLoadWorker.DoWork
        Dim tableTypes As Dictionary(Of String, TableType) = Tables.GetTableTypeDictionary(TableType.FullAccess, True)
        Tables.AddTables(Nothing, tableTypes, True)
        tableTypes = Nothing
    End Sub

    ''' <summary>
    ''' The Handles clause requires a WithEvents field, so setting it to Nothing also detaches both
    ''' handlers once the work is done.
    ''' </summary>
    Private Sub OnTableLoadCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles _libraryLoadWorker.RunWorkerCompleted
        _libraryLoadWorker = Nothing
    End Sub

#End Region
End Class
End Namespace
