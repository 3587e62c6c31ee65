' Supplies the frame's file-level helpers: tearing down the loaded import state and views, showing
' open and save dialogs, GZip-compressing a stream to a file and back into a temporary file, and
' asking whether unsaved work should be saved before closing. Most helpers read the frame
' configuration, progress state and cube through the shared dock frame field, so that field must
' be set before they run. Dialog helpers return an empty string on cancel, which callers can test
' instead of a dialog result.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Common

Namespace Belritro.simplebim.Developer.Desktop.Frame

    Partial Public Class BuiltInFunctions

        ''' <summary>
        ''' Dock frame that most helpers here query for configuration, progress state, the cube and
        ''' the model player, and whose caption and interface they update.
        ''' </summary>
        Private m_dfMDIForm As DockFrame


        ''' <summary>
        ''' Clears every per-import reference and resets the caption, so a later import starts from
        ''' empty state; temp files are removed only when a temp-file module exists.
        ''' </summary>
        Private Sub ResetModules()
            Me._dravaRexequence = Nothing
            Me._cubifierModule = Nothing
            Me._cubeGuid = Guid.Empty
            Me._importFilePath = String.Empty
            Me._lastOpenedPath = String.Empty
            Me._model = Nothing
            If Me._tempFileCubifierModule IsNot Nothing Then
                CleanupTempFiles(Me._tempFileCubifierModule)
                Me._tempFileCubifierModule = Nothing
            End If
            ' A running progress indicator is finished here so it does not stay open after the
            ' state it tracked is gone.
            If ReadProgressIsRunning(GetDockFrameGuid(m_dfMDIForm)) Then
                FinishProgress(GetDockFrameGuid(m_dfMDIForm))
            End If
            ' The caption is set from the current default extension before that field is cleared;
            ' swapping these two lines would always pass an empty string.
            SetFormText(m_dfMDIForm, Me._defaultExtension)
            Me._defaultExtension = String.Empty
            ' The cube is optimized and garbage collection forced last, after all references above
            ' are dropped, so the released objects can be reclaimed.
            OptimizeCube(GetCubePlayerCube(GetCubePlayer(m_dfMDIForm)))
            ForceGarbageCollection()
        End Sub

        ''' <summary>
        ''' Drops the view-side references, closes any running progress and re-enables the frame
        ''' interface.
        ''' </summary>
        Private Sub ReleaseViews()
            Me._decubifierModule = Nothing
            Me._currentModelView = Nothing
            If ReadProgressIsRunning(GetDockFrameGuid(m_dfMDIForm)) Then
                FinishProgress(GetDockFrameGuid(m_dfMDIForm))
            End If
            EnableDockFrameInterface(m_dfMDIForm)
        End Sub


        ''' <summary>
        ''' Returns the chosen path, or an empty string when the dialog is not confirmed with OK.
        ''' </summary>
        Private Function ShowSaveFileDialog(ByVal strFilePath As String, ByVal strInitialDirectory As String, ByVal strExtension As String) As String
            Dim filedialogresult As DialogResult
            Dim fileinfo1 As FileInfo
            Dim retval As String
            Dim filedialog1 As New SaveFileDialog
            ' With strFilePath "C:\a\b.x" and no initial directory, the dialog opens in "C:\a"
            ' with "b.x" filled in; with an empty path neither property is set.
            If Not String.IsNullOrEmpty(strFilePath) Then
                fileinfo1 = New FileInfo(strFilePath)
                filedialog1.FileName = fileinfo1.Name
                If String.IsNullOrEmpty(strInitialDirectory) Then
                    filedialog1.InitialDirectory = fileinfo1.DirectoryName
                Else
                    filedialog1.InitialDirectory = strInitialDirectory
                End If
            End If
            filedialog1.Title = ResourceStrings.StringTable.GetString(14378)
            filedialog1.AddExtension = True
            ' An empty extension falls back to the native extension from the frame configuration,
            ' used for both the default extension and the filter text.
            If String.IsNullOrEmpty(strExtension) Then
                filedialog1.DefaultExt = ReadNativeFileExtension(GetFrameConfiguration(m_dfMDIForm))
                filedialog1.Filter = String.Format(CultureInfo.CurrentCulture, ResourceStrings.StringTable.GetString(14418), ReadNativeFileExtension(GetFrameConfiguration(m_dfMDIForm)))
            Else
                filedialog1.DefaultExt = strExtension
                filedialog1.Filter = String.Format(CultureInfo.CurrentCulture, ResourceStrings.StringTable.GetString(14396), strExtension)
            End If
            filedialog1.OverwritePrompt = True
            filedialogresult = filedialog1.ShowDialog()
            If (filedialogresult = Windows.Forms.DialogResult.OK) Then
                retval = filedialog1.FileName
            Else
                retval = String.Empty
            End If
            filedialog1 = Nothing
            Return retval
        End Function

        ''' <summary>
        ''' usePrimaryTitle only selects which of two title strings is shown; the extension handling
        ''' matches the save dialog.
        ''' </summary>
        Private Function ShowOpenFileDialog(ByVal strExtension As String, ByVal usePrimaryTitle As Boolean) As String
            Dim filedialogresult As DialogResult
            Dim retval As String
            Dim filedialog1 As New OpenFileDialog
            If usePrimaryTitle Then
                filedialog1.Title = ResourceStrings.StringTable.GetString(14440)
            Else
                filedialog1.Title = ResourceStrings.StringTable.GetString(14454)
            End If
            filedialog1.FileName = ""
            If String.IsNullOrEmpty(strExtension) Then
                filedialog1.DefaultExt = ReadNativeFileExtension(GetFrameConfiguration(m_dfMDIForm))
                filedialog1.Filter = String.Format(CultureInfo.CurrentCulture, ResourceStrings.StringTable.GetString(14466), ReadNativeFileExtension(GetFrameConfiguration(m_dfMDIForm)))
            Else
                filedialog1.DefaultExt = strExtension
                filedialog1.Filter = String.Format(CultureInfo.CurrentCulture, ResourceStrings.StringTable.GetString(14488), strExtension)
            End If
            filedialogresult = filedialog1.ShowDialog()
            If (filedialogresult = Windows.Forms.DialogResult.OK) Then
                retval = filedialog1.FileName
            Else
                retval = String.Empty
            End If
            filedialog1 = Nothing
            Return retval
        End Function

        ''' <summary>
        ''' The filter string is passed through unchanged, so it must use the dialog's
        ''' "description|pattern" format.
        ''' </summary>
        Private Function BrowseOpenFile(ByVal strFilter As String) As String
            Dim filedialogresult As DialogResult
            Dim retval As String
            Dim filedialog1 As New OpenFileDialog
            filedialog1.Title = ResourceStrings.StringTable.GetString(14510)
            filedialog1.FileName = ""
            filedialog1.Filter = strFilter
            filedialogresult = filedialog1.ShowDialog()
            If (filedialogresult = Windows.Forms.DialogResult.OK) Then
                retval = filedialog1.FileName
            Else
                retval = String.Empty
            End If
            filedialog1 = Nothing
            Return retval
        End Function


        ''' <summary>
        ''' strDefault pre-fills the file name and strExtension is appended when the user types a
        ''' name without one.
        ''' </summary>
        Private Function BrowseSaveFile(ByVal strFilter As String, ByVal strDefault As String, ByVal strExtension As String) As String
            Dim dr As DialogResult
            Dim retval As String
            Dim filedialog1 As New SaveFileDialog
            filedialog1.Title = ResourceStrings.StringTable.GetString(14526)
            filedialog1.FileName = strDefault
            filedialog1.Filter = strFilter
            filedialog1.AddExtension = True
            filedialog1.DefaultExt = strExtension
            filedialog1.OverwritePrompt = True
            dr = filedialog1.ShowDialog()
            If (dr = Windows.Forms.DialogResult.OK) Then
                retval = filedialog1.FileName
            Else
                retval = String.Empty
            End If
            filedialog1 = Nothing
            Return retval
        End Function

        ''' <summary>
        ''' Writes the whole input stream, from position 0 whatever the caller's position was, as
        ''' GZip data to a new or truncated file.
        ''' </summary>
        Private Sub CompressToFile(ByVal filestreamin As FileStream, ByVal strZipFileName As String)
            Dim inputlength As Integer
            Dim buffersize As Integer = 84000
            Dim filestreamzip As New FileStream(strZipFileName, FileMode.Create, FileAccess.ReadWrite)
            ' leaveOpen is True, so the file stream survives the GZip stream and is closed
            ' separately below.
            Dim zipstream As New GZipStream(filestreamzip, CompressionMode.Compress, True)
            ' A Visual Basic array bound is an upper index, so this buffer holds 84001 bytes.
            Dim inputbuffer(buffersize) As Byte
            filestreamin.Position = 0
            Do
                inputlength = filestreamin.Read(inputbuffer, 0, inputbuffer.Length)
                zipstream.Write(inputbuffer, 0, inputlength)
            Loop While inputlength > 0
            ' Closing the GZip stream first flushes the remaining compressed data and trailer into
            ' the still-open file stream.
            zipstream.Close()
            zipstream.Dispose()
            filestreamzip.Close()
            filestreamzip.Dispose()
        End Sub

        ''' <summary>
        ''' Expands a GZip file into a new temporary file and returns that file's open stream.
        ''' </summary>
        Private Function DecompressFile(ByVal strZipFileName As String) As FileStream
            Dim filestreamresult As FileStream
            Dim filestreamout As FileStream = Nothing
            Dim inputlength As Integer
            Dim tempFile As String = Nothing
            Dim zipstream As GZipStream = Nothing
            Dim buffersize As Integer = 84000
            ' A missing file is rejected before any temp file is created, so nothing is left to
            ' clean up.
            If Not File.Exists(strZipFileName) Then
                Throw New FileNotFoundException()
            End If
            Try
                ' leaveOpen is False, so closing the GZip stream also closes the source file.
                zipstream = New GZipStream(File.OpenRead(strZipFileName), CompressionMode.Decompress, False)
                tempFile = Path.GetTempFileName()
                filestreamout = File.Create(tempFile)
                Dim inputbuffer(buffersize) As Byte
                Do
                    inputlength = zipstream.Read(inputbuffer, 0, inputbuffer.Length)
                    filestreamout.Write(inputbuffer, 0, inputlength)
                Loop While inputlength > 0
                zipstream.Close()
                zipstream.Dispose()
                ' The returned stream is positioned at the end of the written data, so the caller
                ' must seek to 0 before reading it.
                filestreamresult = filestreamout
            Catch ex As Exception
                If zipstream IsNot Nothing Then
                    zipstream.Close()
                    zipstream.Dispose()
                End If
                If filestreamout IsNot Nothing Then
                    filestreamout.Close()
                    filestreamout.Dispose()
                End If
                If Not String.IsNullOrEmpty(tempFile) Then
                    File.Delete(tempFile)
                End If
                Throw ex
            End Try
            Return filestreamresult
        End Function

        ''' <summary>
        ''' Returns False only when the user cancels the prompt; every other path lets the close go
        ''' ahead.
        ''' </summary>
        Friend Function ConfirmClose() As Boolean
            Dim returned As DialogResult
            ' No prompt is shown when the configuration flag is off, there is no cube, the cube
            ' flag is set, or the cube holds no models.
            If Not ReadConfigurationFlag(GetFrameConfiguration(m_dfMDIForm)) Then
                Return True
            End If
            If GetCube(m_dfMDIForm) Is Nothing Then
                Return True
            End If
            If ReadCubeFlag(GetCube(m_dfMDIForm)) Then
                Return True
            End If
            If GetItemCount(GetCubeModels(GetCube(m_dfMDIForm))) <= 0 Then
                Return True
            End If
            returned = ShowQuestionDialog(ResourceStrings.StringTable.GetString(14542), ResourceStrings.StringTable.GetString(14566), m_dfMDIForm)
            Select Case returned
                Case Windows.Forms.DialogResult.Yes
                    ' Yes saves to the path held in the dock frame state if there is one,
                    ' otherwise opens Save As when the active model has no name, otherwise runs
                    ' the model collection operation with a name built from the model name and
                    ' native extension.
                    If Not String.IsNullOrEmpty(GetDockFrameState(m_dfMDIForm)) Then
                        SaveCube(Me, GetDockFrameState(m_dfMDIForm))
                    ElseIf String.IsNullOrEmpty(GetModelName(GetActiveModel(GetModelPlayer(m_dfMDIForm)))) Then
                        SaveCubeAs(Me)
                    Else
                        RunModelCollectionOperation(Me, String.Format(CultureInfo.CurrentCulture, ResourceStrings.StringTable.GetString(14658), GetModelName(GetActiveModel(GetModelPlayer(m_dfMDIForm))), ReadNativeFileExtension(GetFrameConfiguration(m_dfMDIForm))), True, String.Empty, Nothing)
                    End If
                Case Windows.Forms.DialogResult.No
                    Return True
                Case Windows.Forms.DialogResult.Cancel
                    Return False
            End Select
            ' Reached after Yes once saving has been started, and for any other dialog result.
            Return True
        End Function

        ''' <summary>
        ''' Runs the state check, the active view action and the completion call, in that order.
        ''' </summary>
        Private Sub CleanUp()
            IsStateValid(ReadDockFrameStatus(m_dfMDIForm))
            InvokeTertiaryAction(GetActiveModelView(m_dfMDIForm))
            CompleteBuiltInAction(Me)
        End Sub

    End Class

End Namespace
