' Opens and saves data-cube files for the desktop frame, with gzip as the preferred format on both
' sides. Opening gets a path (through a dialog if none is given) and checks the file's cube
' version. A quiet open merges the file into the current cube; an interactive open replaces the
' cube, then picks the model and model view to activate and records the file. Saving picks or asks
' for a target, runs the configured save layer, writes a compressed or plain stream and notifies
' the cube player. Both share _previousMaximizedDockState to restore the wait cursor; a failed
' open falls back to ResetCube, and a failed save restores the earlier metadata.
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Partial Public Class BuiltInFunctions

    ''' <summary>
    ''' Holds the frame's UseWaitCursor value from before an open or save so it can be put back
    ''' afterwards; it is written only once the operation has passed its early cancel and failure
    ''' checks.
    ''' </summary>
    Private _previousMaximizedDockState As Boolean

#Region "  Methods  "

    ''' <summary> Open cube file. </summary>
    Private Function OpenCubeFromFileInternal(
        filePath As String,
        fileName As String,
        quiet As Boolean,
        layer As ICubeLayer,
        modelLayer As Belritro.Simplebim.Developer.Core.DataCube.Layers.ICubeModelLayer,
        isFrameCube As Boolean) As OperationResultInfo

        Dim result As OperationResultInfo = Nothing
        Dim fileStream As FileStream = Nothing
        Dim dataModel As Core.DataCube.DataModel.Model = Nothing
        Dim modelView As Core.DataCube.DataModelView.ModelView = Nothing
        Dim modelViewGuid As Guid
        ' Set while an interactive load has replaced the cube but no model view has been activated
        ' yet; if it is still set in Finally, the half-loaded cube is replaced by a fresh one.
        Dim needCreateModelView As Boolean = False
        Dim needDisposeFileStream As Boolean = False
        Dim openException As Exception = Nothing
        Dim cubeVersion As String = String.Empty
        ' Guards the cursor restore so an early return, before the cursor was changed, does not
        ' overwrite UseWaitCursor with an old field value.
        Dim waitCursorSaved As Boolean = False

        Try

            ' Refuses to start while another progress operation runs. Quiet and interactive opens
            ' get different warnings, but both return Failed without touching the cube.
            If Belritro.Simplebim.Developer.Core.Application.Progress.IsRunning Then
                If quiet Then
                    Messages.ShowWarning(FRAME_CAPTION_10001, FRAME_MESSAGE_10001, Me._parentFrame)
                Else
                    Messages.ShowWarning(FRAME_CAPTION_10001, FRAME_MESSAGE_10002, Me._parentFrame)
                End If

                result = New OperationResultInfo(OperationResult.Failed)
                Return result
            End If

            ' An empty path asks the user through a dialog with fileName as the suggestion; a path
            ' that is still empty afterwards means the user cancelled.
            If String.IsNullOrEmpty(filePath) Then
                filePath = Me.OpenFileDialogEx(fileName, quiet)
            End If

            If String.IsNullOrEmpty(filePath) Then

                result = New OperationResultInfo(OperationResult.Cancel)
                Return result
            Else
                ' Only the frame's own cube gets replaced, so only then must pending changes be
                ' handled first; a refusal cancels the open.
                If isFrameCube AndAlso Not Me.SaveModifiedCube() Then
                    result = New OperationResultInfo(OperationResult.Cancel)
                    Return result
                End If
            End If

            'Open the cube file.

            Dim fileInfo As New FileInfo(filePath)

            ReportInformation(String.Concat(FRAME_TEXT_10001, filePath))

            ' OpenStream is tried first; only a stream it returns sets needDisposeFileStream.
            Try
                fileStream = Me.DecompressFromGZipFile(filePath)
                ' Rewinds the stream so the version check reads from its start.
                fileStream.Position = 0

                needDisposeFileStream = True

                ReportInformation(FRAME_TEXT_10003)

            Catch ex As Exception

                Try
                    fileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)
                    ReportInformation(FRAME_TEXT_10005)

                Catch ex2 As Exception
                    ' When neither the gzip read nor the plain open works, the gzip error is the
                    ' one passed on to the outer handlers.
                    Throw ex
                End Try

            End Try

            ' The version is read before anything is loaded. An unreadable header returns Failed
            ' with a fixed message, and a different version returns Failed with the found version
            ' appended. Both paths close the stream first and leave the cube untouched.
            If Core.DataCube.Cube.TryGetCubeVersionFromFileStream(fileStream, cubeVersion) = False Then

                fileStream.Close()

                If needDisposeFileStream Then
                    fileStream.Dispose()
                End If

                fileStream = Nothing

                result = New OperationResultInfo(OperationResult.Failed, FRAME_EXCEPTION_10001)
                Return result

            ElseIf cubeVersion <> Core.DataCube.Cube.CUBE_VERSION Then

                fileStream.Close()

                If needDisposeFileStream Then
                    fileStream.Dispose()
                End If

                fileStream = Nothing

                result = New OperationResultInfo(OperationResult.Failed, String.Concat(FRAME_EXCEPTION_10002, cubeVersion))
                Return result

            Else

                If quiet = False Then

                    ' The cursor and progress display are changed only for interactive opens; a
                    ' quiet merge runs without visible progress.
                    Me._previousMaximizedDockState = Me._parentFrame.UseWaitCursor
                    waitCursorSaved = True
                    Me._parentFrame.UseWaitCursor = True

                    Belritro.Simplebim.Developer.Core.Application.Progress.Start(String.Concat(FRAME_TEXT_10002, fileInfo.Name), 0)
                End If

                If modelLayer Is Nothing AndAlso Me._parentFrame.Configuration.DefaultCubeOpenModelLayer IsNot Nothing Then
                    modelLayer = Me._parentFrame.Configuration.DefaultCubeOpenModelLayer
                End If

                ' Quiet mode merges the file into the existing cube and ignores modelLayer.
                ' Interactive mode replaces the cube through the player with modelLayer, and from
                ' here on a failure must reset the cube.
                If quiet Then
                    Me._parentFrame.Cube.MergeStream(fileStream, Me._parentFrame.CubePlayer, Me._parentFrame.Configuration.ValidateReferencesInCubeStream, Me._parentFrame.Configuration.DropInvalidReferencesInCubeStream)
                Else
                    needCreateModelView = True
                    Me._parentFrame.CubePlayer.OpenCube(fileStream, Me._parentFrame.Configuration.ReferenceGeometryStorageType, Me._parentFrame.Configuration.ValidateReferencesInCubeStream, Me._parentFrame.Configuration.DropInvalidReferencesInCubeStream, modelLayer)
                End If

                fileStream.Close()

                If needDisposeFileStream Then
                    fileStream.Dispose()
                End If

                fileStream = Nothing

                ' Stores the file's directory, with its trailing separator, under "modelView": for
                ' C:\data\site.cube the 9-character name is cut off, leaving C:\data\. Saving
                ' reads and rewrites the same key.
                Me._parentFrame.Cube.Metadata.SetItem("modelView", filePath.Substring(0, filePath.Length - fileInfo.Name.Length))
                ReportInformation(FRAME_TEXT_10017)

                If layer Is Nothing AndAlso Me._parentFrame.Configuration.DefaultCubeOpenLayer IsNot Nothing Then
                    layer = Me._parentFrame.Configuration.DefaultCubeOpenLayer
                End If

                ' Errors from the layer are only reported; the open still succeeds with the cube
                ' as loaded.
                If layer IsNot Nothing Then
                    ReportInformation(FRAME_TEXT_10018)
                    Try
                        layer.Process(Me._parentFrame.Cube)
                        ReportInformation(FRAME_TEXT_10020)
                    Catch ex As Exception
                        ReportError(String.Concat(FRAME_TEXT_10019, ex.Message))
                    End Try
                End If

                If quiet = False Then
                    Belritro.Simplebim.Developer.Core.Application.Progress.Done()
                    Me._parentFrame.UseWaitCursor = Me._previousMaximizedDockState
                End If

                If quiet = False Then

                    ReportInformation("")

                    'Set the datacube's active area.
                    Dim ucubeLayer As Core.DataCube.Cube = Me._parentFrame.Cube

                    ' Restores the last active model from metadata: a stored value "3" gives
                    ' ModelKey(3) if the cube holds that model. A non-numeric or unknown id falls
                    ' through to a new model.
                    If ucubeLayer.Metadata.Contains("DataModel.CurrentModelID") Then
                        Dim dataModelID As Integer
                        If Integer.TryParse(ucubeLayer.Metadata("DataModel.CurrentModelID").Value, dataModelID) Then
                            Dim modelKey As New ModelKey(dataModelID)
                            If ucubeLayer.Models.Contains(modelKey) Then
                                dataModel = ucubeLayer.Models.Item(modelKey)
                            End If
                        End If
                    End If

                    If dataModel Is Nothing Then

                        dataModel = Me._parentFrame.CubePlayer.NewModel()

                    End If

                    ReportInformation("")

                    ' Picks the view to activate in this order: the id saved in metadata if that
                    ' view belongs to the chosen model, otherwise the model's first view,
                    ' otherwise a newly added default view.
                    Dim isModelViewJumpOut As Boolean = False
                    If ucubeLayer.Metadata.Contains("Modelview.LatestModelViewId") Then
                        If Core.Application.TryGetGuid(ucubeLayer.Metadata("Modelview.LatestModelViewId").Value, modelViewGuid) Then
                            If dataModel.ModelViews.Contains(modelViewGuid) Then
                                Me._parentFrame.ModelPlayer.ActivateModelView(modelViewGuid)
                                isModelViewJumpOut = True
                            End If
                        End If
                    End If
                    If isModelViewJumpOut = False Then
                        For Each modelView In dataModel.ModelViews
                            Me._parentFrame.ModelPlayer.ActivateModelView(modelView.InstanceGuid)
                            isModelViewJumpOut = True
                            Exit For
                        Next
                    End If

                    If isModelViewJumpOut = False Then
                        modelView = Me._parentFrame.CubePlayer.AddModelView(Me._parentFrame.Configuration.DefaultModelViewGuid, dataModel)
                        ' The player gives Nothing when no loaded module provides that view type.
                        If modelView IsNot Nothing Then
                            Me._parentFrame.ModelPlayer.ActivateModelView(modelView.InstanceGuid)
                        End If
                    End If

                    ' Setup is complete, so Finally must not reset the cube.
                    needCreateModelView = False

                    ' Only interactive opens are recorded as the frame's file.
                    Me._parentFrame.FileRecord.RecordOpened(filePath)

                End If

            End If

        Catch ex As InvalidDataException

            ' Each handler shows its own message and stores the exception, so the code after
            ' Finally turns it into the returned result instead of letting it propagate.
            Messages.ShowError(FRAME_CAPTION_10002, String.Concat(FRAME_EXCEPTION_10003, filePath), Me._parentFrame)

            openException = ex

        Catch ex As CubeStreamVersionException

            Messages.ShowError(FRAME_CAPTION_10003, String.Format("{0} ({1} / {2})", ex.Message, ex.ExpectedVersion, ex.ActualVersion), Me._parentFrame)

            openException = ex

        Catch ex As CubeStreamParseException

            Messages.ShowError(FRAME_CAPTION_10003, String.Format("", ex.Message, Core.DataCube.Cube.CUBE_VERSION, ex.InnerException.Message), Me._parentFrame)

            openException = ex

        Catch ex As Exception

            Messages.ShowError(FRAME_CAPTION_10003, ex.Message, Me._parentFrame)

            openException = ex

        Finally

            ' Runs on every exit path, including the early returns, so the cursor comes back
            ' whenever it was changed.
            If quiet = False Then
                Belritro.Simplebim.Developer.Core.Application.Progress.Done()
                If waitCursorSaved Then Me._parentFrame.UseWaitCursor = Me._previousMaximizedDockState
            End If

            If needCreateModelView Then
                Me.ResetCube()
                Me._parentFrame.Refresh()
            End If

            ' The stream is still set here only when an exception left it open, and errors while
            ' closing are swallowed so they cannot replace the original exception.
            If fileStream IsNot Nothing Then
                Try
                    fileStream.Close()
                    fileStream.Dispose()
                Catch ex As Exception
                End Try
            End If

        End Try

        ' On any stored exception the cube is reset, also after a failed quiet merge, and the
        ' exception is returned wrapped in the result.
        If openException Is Nothing Then

            ReportInformation(FRAME_TEXT_10004)

            RaiseEvent CubeOpenCompleted(Me, New EventArgs)

            result = New OperationResultInfo(OperationResult.Success)
            Return result
        End If

        Me.ResetCube()

        result = New OperationResultInfo(openException)
        Return result
    End Function

    ''' <summary> Save cube file as. </summary>
    Private Function SaveCubeToFileInternal(
        filePath As String,
        prompt As Boolean,
        layerName As String,
        models As Core.DataCube.DataModel.ModelCollection) As OperationResultInfo

        Dim result As OperationResultInfo = Nothing
        Dim fileDir As String = String.Empty
        Dim saveException As Exception = Nothing
        ' Marks that a dialog chose the path, which later selects NotifyCubeSavedAs over
        ' NotifyCubeSaved.
        Dim needSave As Boolean = False
        Dim previousFileDir As String = Nothing
        Dim previousCubeName As String = Nothing
        Dim waitCursorSaved As Boolean = False

        Try

            Dim fileStream As FileStream
            Dim fileName As String

            If String.IsNullOrEmpty(filePath) Then
                needSave = True

                If String.IsNullOrEmpty(Me._parentFrame.CubeName) = False Then
                    fileName = Me._parentFrame.CubeName
                    fileDir = Me._parentFrame.CubePath
                ElseIf String.IsNullOrEmpty(Me._parentFrame.ActiveModelName) = False Then
                    If String.IsNullOrEmpty(layerName) = False Then
                        fileName = String.Format(
                        MODIFIED, Me._parentFrame.ActiveModelName, layerName)
                    Else

                        fileName = String.Format(
                        MODIFIED, Me._parentFrame.ActiveModelName, String.Empty)
                    End If

                    fileDir = Me._parentFrame.ModelPath
                Else
                    fileName = String.Empty
                End If

                filePath = Me.SaveFileDialogEx(
                fileName, fileDir, layerName)
            ElseIf prompt Then
                needSave = True
                filePath = Me.SaveFileDialogEx(filePath, String.Empty, layerName)
            End If

            If String.IsNullOrEmpty(filePath) Then
                result = New OperationResultInfo(OperationResult.Cancel)
                Return result
            End If

            Me._previousMaximizedDockState = Me._parentFrame.UseWaitCursor
            waitCursorSaved = True
            Me._parentFrame.UseWaitCursor = True

            Dim fileInfo As New FileInfo(filePath)
            Belritro.Simplebim.Developer.Core.Application.Progress.Start(String.Concat(FRAME_TEXT_10006, fileInfo.Name), 0)

            Dim cube = Me._parentFrame.Cube
            ' The old directory and file name are kept so a failed save can put them back.
            cube.Metadata.TryGetValue("modelView", previousFileDir)
            previousCubeName = Me._parentFrame.FileName
            cube.Metadata.SetItem("modelView", filePath.Substring(0, filePath.Length - fileInfo.Name.Length))
            Me._parentFrame.FileName = filePath

            ' Errors from the save layer are reported without stopping the write, so the file is
            ' written with whatever the layer managed to change.
            If Me._parentFrame.Configuration.DefaultCubeSaveLayer IsNot Nothing Then
                ReportInformation(FRAME_TEXT_10018)
                Try
                    Me._parentFrame.Configuration.DefaultCubeSaveLayer.Process(Me._parentFrame.Cube)
                    ReportInformation(FRAME_TEXT_10020)
                Catch ex As Exception
                    ReportError(String.Concat(FRAME_TEXT_10019, ex.Message))
                End Try
            End If

            ' Compressed saves take a stream with no target path, gzip it into filePath, then
            ' delete the file that backed the uncompressed stream. Plain saves pass filePath to
            ' GetStream, which writes to the target directly, and only close the stream.
            If Me._parentFrame.Configuration.CompressCubeFile Then

                If models Is Nothing Then
                    fileStream = Me._parentFrame.Cube.GetStream()
                Else
                    fileStream = Me._parentFrame.Cube.GetStream(models)
                End If

                Try
                    Me.CompressToGZipFile(fileStream, filePath)
                Finally
                    fileStream.Close()
                    fileStream.Dispose()
                    File.Delete(fileStream.Name)
                End Try
                fileStream = Nothing

            Else

                If models Is Nothing Then
                    fileStream = Me._parentFrame.Cube.GetStream(filePath)
                Else
                    fileStream = Me._parentFrame.Cube.GetStream(filePath, models)
                End If

                fileStream.Close()
                fileStream.Dispose()
                fileStream = Nothing
            End If

            ' Reached only after the write succeeded, so a failed save leaves the file record
            ' unchanged.
            Me._parentFrame.FileRecord.RecordSaved(filePath)

            If needSave Then
                Me._parentFrame.CubePlayer.NotifyCubeSavedAs()
            Else
                Me._parentFrame.CubePlayer.NotifyCubeSaved()
            End If

        Catch ex As Exception

            ReportError(ex.Message)

            saveException = ex

        Finally
            Belritro.Simplebim.Developer.Core.Application.Progress.Done()
            ' Progress is always ended here, but the cursor is restored only if it was changed,
            ' which a cancel before the dialog result does not do.
            If waitCursorSaved Then Me._parentFrame.UseWaitCursor = Me._previousMaximizedDockState

        End Try

        If saveException Is Nothing Then
            result = New OperationResultInfo(OperationResult.Success)
            Return result
        End If

        ' Rolls back only when a directory was read before the failure; a failure earlier than
        ' that point has nothing to undo.
        If previousFileDir IsNot Nothing Then
            Me._parentFrame.Cube.Metadata.SetItem("modelView", previousFileDir)
            Me._parentFrame.FileName = previousCubeName
        End If

        result = New OperationResultInfo(saveException)
        Return result

    End Function

    ''' <summary>
    ''' Replaces the frame's cube with a new one built from the configured baseline layer. It is
    ''' used when an open fails or stops before a model view was activated.
    ''' </summary>
    Private Sub ResetCube()

        ' The new cube starts empty before the baseline layer runs; the file record is cleared
        ' last so the frame names no file for it.
        Me._parentFrame.CubePlayer.NewCube()

        Me.CreateNewCube(Me._parentFrame.Configuration.BaselineCubeLayer)

        Me._parentFrame.FileRecord.Clear()

    End Sub

#End Region
End Class
End Namespace
