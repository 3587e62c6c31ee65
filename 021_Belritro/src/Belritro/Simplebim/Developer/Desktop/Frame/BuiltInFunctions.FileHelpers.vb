' Wraps the standard Windows Forms open and save dialogs, gzip compression and decompression of
' files, and the save prompt for a modified cube. The dialog helpers each build a fresh dialog,
' show it modally and return the chosen path, or String.Empty when the user does not confirm. The
' gzip helpers copy data in fixed-size blocks. The compress helper reads from a caller-owned
' stream. The decompress helper hands back an open temporary file stream that the caller then
' owns.
Imports System.IO
Imports System.IO.Compression
Imports System.Globalization
Imports Belritro.Lorrevan.Developer.Desktop.Common

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class BuiltInFunctions


        ''' <summary>
        ''' When defaultFile is given, only its name part fills the dialog. Its folder is the
        ''' fallback start folder when initialDir is blank. initialDir is ignored when defaultFile
        ''' is blank. Any result other than OK, including Cancel, yields String.Empty.
        ''' </summary>
        Private Function SaveFileDialogEx(defaultFile As String, initialDir As String, defaultExtension As String) As String
            Dim ofileDlgSaveDialogue As SaveFileDialog
            Dim ofInfo As FileInfo
            Dim result As String

            ofileDlgSaveDialogue = New SaveFileDialog()
            If Not String.IsNullOrWhiteSpace(defaultFile) Then
                ofInfo = New FileInfo(defaultFile)
                ofileDlgSaveDialogue.FileName = ofInfo.Name
                If Not String.IsNullOrWhiteSpace(initialDir) Then
                    ofileDlgSaveDialogue.InitialDirectory = initialDir
                Else
                    ofileDlgSaveDialogue.InitialDirectory = ofInfo.DirectoryName
                End If
            End If
            ofileDlgSaveDialogue.Title = My.Resources.SaveDialogTitleLabel
            ofileDlgSaveDialogue.OverwritePrompt = True
            ' A blank extension falls back to the parent frame's configured native file format
            ' extension.
            If Not String.IsNullOrWhiteSpace(defaultExtension) Then
                ofileDlgSaveDialogue.DefaultExt = defaultExtension
                ofileDlgSaveDialogue.Filter = String.Format(CultureInfo.InvariantCulture, "", defaultExtension)
            Else
                ofileDlgSaveDialogue.DefaultExt = _parentFrame.Configuration.NativeFileFormatExtension
                ofileDlgSaveDialogue.Filter = String.Format(CultureInfo.InvariantCulture, "", _parentFrame.Configuration.NativeFileFormatExtension)
            End If
            ofileDlgSaveDialogue.AddExtension = True

            If ofileDlgSaveDialogue.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                result = ofileDlgSaveDialogue.FileName
            Else
                result = String.Empty
            End If
            ofileDlgSaveDialogue = Nothing
            Return result
        End Function

        ''' <summary>
        ''' forFolder only switches the title. The dialog is still a file picker and returns a file
        ''' path.
        ''' </summary>
        Private Function OpenFileDialogEx(defaultExtension As String, forFolder As Boolean) As String
            Dim ofileDlgOpenFile As OpenFileDialog
            Dim result As String

            ofileDlgOpenFile = New OpenFileDialog
            If Not forFolder Then
                ofileDlgOpenFile.Title = My.Resources.OpenDialogTitleLabel
            Else
                ofileDlgOpenFile.Title = My.Resources.FolderDialogTitleLabel
            End If
            ofileDlgOpenFile.FileName = String.Empty
            ' Uses the same extension fallback as SaveFileDialogEx: a blank value uses the
            ' configured native extension.
            If Not String.IsNullOrWhiteSpace(defaultExtension) Then
                ofileDlgOpenFile.DefaultExt = defaultExtension
                ofileDlgOpenFile.Filter = String.Format(CultureInfo.InvariantCulture, "", defaultExtension)
            Else
                ofileDlgOpenFile.DefaultExt = _parentFrame.Configuration.NativeFileFormatExtension
                ofileDlgOpenFile.Filter = String.Format(CultureInfo.InvariantCulture, "", _parentFrame.Configuration.NativeFileFormatExtension)
            End If
            If ofileDlgOpenFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                result = ofileDlgOpenFile.FileName
            Else
                result = String.Empty
            End If
            ofileDlgOpenFile = Nothing
            Return result

        End Function


        ''' <summary>
        ''' The filter string is passed to the dialog unchanged, so it must already be in the
        ''' dialog's description|pattern form.
        ''' </summary>
        Private Function OpenFileDialogEx2(filters As String) As String
            Dim ofileDlgOpenFile As OpenFileDialog
            Dim result As String

            ofileDlgOpenFile = New OpenFileDialog
            ofileDlgOpenFile.Title = My.Resources.OpenDialogTitleLabel
            ofileDlgOpenFile.FileName = String.Empty
            ofileDlgOpenFile.Filter = filters
            If ofileDlgOpenFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                result = ofileDlgOpenFile.FileName
            Else
                result = String.Empty
            End If
            ofileDlgOpenFile = Nothing
            Return result
        End Function

        ''' <summary>
        ''' Unlike SaveFileDialogEx, nothing is checked for blankness here. The caller's values go
        ''' straight into the dialog, and AddExtension appends defaultExtension when the typed name
        ''' lacks one.
        ''' </summary>
        Private Function SaveFileDialogEx2(filter As String, defaultFileName As String, defaultExtension As String) As String
            Dim ofileDlgSaveDialogue As SaveFileDialog
            Dim result As String

            ofileDlgSaveDialogue = New SaveFileDialog()
            ofileDlgSaveDialogue.Title = My.Resources.SaveDialogTitleLabel
            ofileDlgSaveDialogue.FileName = defaultFileName
            ofileDlgSaveDialogue.Filter = filter
            ofileDlgSaveDialogue.OverwritePrompt = True
            ofileDlgSaveDialogue.DefaultExt = defaultExtension
            ofileDlgSaveDialogue.AddExtension = True
            If ofileDlgSaveDialogue.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                result = ofileDlgSaveDialogue.FileName
            Else
                result = String.Empty
            End If
            ofileDlgSaveDialogue = Nothing
            Return result
        End Function

        ''' <summary>
        ''' Writes a gzip copy of the whole input stream to targetFile, creating or truncating it.
        ''' streamIn is rewound but never closed, so the caller keeps ownership of it.
        ''' </summary>
        Private Sub CompressToGZipFile(streamIn As FileStream, targetFile As String)
            Dim zipStream As GZipStream
            Dim targetStream As FileStream
            Dim buffer As Byte()
            Dim messageBytes As Integer
            Dim maxBlock As Integer

            maxBlock = 84000
            zipStream = Nothing
            targetStream = New FileStream(targetFile, FileMode.Create, FileAccess.ReadWrite)
            Try
                ' leaveOpen is True, so closing the gzip stream flushes its compressed tail but
                ' leaves targetStream open. The inner Finally below closes targetStream itself.
                zipStream = New GZipStream(targetStream, CompressionMode.Compress, True)
                ' VB array bounds are inclusive, so this allocates maxBlock + 1 = 84001 bytes.
                ReDim buffer(maxBlock)
                ' Rewinding means the full content is compressed, wherever the caller left the
                ' position.
                streamIn.Position = 0
                ' The last pass reads 0 bytes and writes 0 bytes, which has no effect, before the
                ' loop ends.
                Do
                    messageBytes = streamIn.Read(buffer, 0, buffer.Length)
                    zipStream.Write(buffer, 0, messageBytes)
                Loop While messageBytes > 0
            Finally
                ' The nested Finally makes sure the target file is closed even if closing the gzip
                ' stream throws while flushing.
                Try
                    If Not zipStream Is Nothing Then
                        zipStream.Close()
                        zipStream.Dispose()
                    End If
                Finally
                    targetStream.Close()
                    targetStream.Dispose()
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Unpacks a gzip file into a new temporary file and returns that file's stream, still
        ''' open. The caller must close the stream and delete the temporary file.
        ''' </summary>
        Private Function DecompressFromGZipFile(targetFile As String) As FileStream
            Dim zipStream As GZipStream
            Dim targetStream As FileStream
            Dim buffer As Byte()
            Dim messageBytes As Integer
            Dim maxBlock As Integer
            Dim tempFile As String

            zipStream = Nothing
            targetStream = Nothing
            tempFile = Nothing
            maxBlock = 84000
            ' Checked up front so a missing file fails with FileNotFoundException before any
            ' temporary file is created.
            If Not File.Exists(targetFile) Then
                Throw New FileNotFoundException()
            End If
            Try
                ' leaveOpen is False, so closing zipStream also closes the file handle opened by
                ' File.OpenRead.
                zipStream = New GZipStream(File.OpenRead(targetFile), CompressionMode.Decompress, False)
                tempFile = Path.GetTempFileName()
                targetStream = New FileStream(tempFile, FileMode.Create, FileAccess.ReadWrite)
                buffer = New Byte(maxBlock) {}
                Do
                    messageBytes = zipStream.Read(buffer, 0, buffer.Length)
                    targetStream.Write(buffer, 0, messageBytes)
                Loop While messageBytes > 0
                zipStream.Close()
                zipStream.Dispose()
                ' After the copy loop the position sits at the end of the data, so a caller must
                ' seek back before reading.
                Return targetStream
            Catch ex As Exception
                If Not zipStream Is Nothing Then
                    zipStream.Close()
                    zipStream.Dispose()
                End If
                If Not targetStream Is Nothing Then
                    targetStream.Close()
                    targetStream.Dispose()
                End If
                If Not tempFile Is Nothing Then
                    File.Delete(tempFile)
                End If
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns False only when the user chooses Cancel. Every other path, including a completed
        ''' save, returns True.
        ''' </summary>
        Friend Function SaveModifiedCube() As Boolean
            Dim ucMessage As System.Windows.Forms.DialogResult

            ' The ElseIf order guards later lookups: Cube.Models is only read once a cube exists,
            ' and Tables only once an active model exists. In each of these empty cases the user
            ' is not asked at all.
            If Not _parentFrame.CubePlayer.HasCube Then
                SaveModifiedCube = True
            ElseIf _parentFrame.Cube.Models.Count = 0 Then
                SaveModifiedCube = True
            ElseIf _parentFrame.ModelPlayer.ActiveModel Is Nothing Then
                SaveModifiedCube = True
            ElseIf _parentFrame.ModelPlayer.ActiveModel.Tables.Count <= 0 Then
                SaveModifiedCube = True
            Else
                ucMessage = Messages.ShowYesNoCancelQuestion(My.Resources.SaveCubeMessageTitleCaption, My.Resources.SaveNewCubeFileQuestion, _parentFrame)
                If ucMessage = System.Windows.Forms.DialogResult.Cancel Then
                    SaveModifiedCube = False
                ElseIf ucMessage = System.Windows.Forms.DialogResult.Yes Then
                    ' The save target is chosen in order: the known cube file name, then a path
                    ' formatted from the cube name and the native extension, then the
                    ' parameterless SaveCubeToFile.
                    If Not String.IsNullOrWhiteSpace(_parentFrame.CubeFileName) Then
                        SaveCubeToFile(_parentFrame.CubeFileName)
                    ElseIf Not String.IsNullOrWhiteSpace(_parentFrame.CubeName) Then
                        SaveCubeToFileInternal(String.Format(CultureInfo.InvariantCulture, "", _parentFrame.CubeName, _parentFrame.Configuration.NativeFileFormatExtension), True, String.Empty, Nothing)
                    Else
                        SaveCubeToFile()
                    End If
                    SaveModifiedCube = True
                ElseIf ucMessage = System.Windows.Forms.DialogResult.No Then
                    SaveModifiedCube = True
                Else
                    SaveModifiedCube = True
                End If
            End If
        End Function

    End Class
End Namespace
