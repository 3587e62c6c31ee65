' Opens, saves and resets the cube held by the dock frame's cube player. OpenCube2 resolves a file
' path and tries a stream from ResolveModelFile first, then a plain read-only FileStream. It
' checks the cube version in the stream, then either merges the stream into the current cube
' (background) or opens it as the cube, applies an import layer, and picks or creates a model view
' to activate. SaveCube resolves a target name, records it in the cube metadata, applies the
' default save layer and writes the cube, restoring the previous metadata value on failure. Both
' methods save the frame busy flag into the shared _hasUnsavedChanges field before changing it and
' restore it in Finally.
Option Strict On
Option Explicit On

Imports System.IO
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace Belritro.simplebim.Developer.Desktop.Frame

    Partial Public Class BuiltInFunctions

        ''' <summary>
        ''' Subscriber invoked at the end of a successful OpenCube2; it is copied into a local
        ''' before the null check so the check and the call use the same value.
        ''' </summary>
        Private _cubeOpenCompleted As CubeOpenCompletedEventHandler

        ''' <summary>
        ''' Returns Failed when the frame status is ready or the version check fails, Undefined when
        ''' no file results or a requested completion event has no pending request, Successful when
        ''' no exception was caught, and otherwise a result built from the caught exception.
        ''' fromBackgound selects merge instead of open and skips all progress, busy flag and view
        ''' handling; importCubeLayer and importModelLayers fall back to the configured defaults
        ''' when Nothing.
        ''' </summary>
        Private Function OpenCube2(cubeFile As String, password As String, fromBackgound As Boolean, importCubeLayer As ICubeLayer, importModelLayers As ICubeModelLayer,
                                   raiseCubeOpenCompletedEvent As Boolean) As OperationResultInfo

            'helper variables
            Dim restoreCubeProperties As Boolean
            ' Stays Nothing until a stream is opened; the Finally block uses it to close a stream
            ' left open by an exception.
            Dim cubeFileStream As FileStream = Nothing
            Dim cubeVersion As String
            ' True only when ResolveModelFile supplied the stream; every release path then also
            ' deletes the file named by that stream, while a direct FileStream on the user's file
            ' is only closed.
            Dim compressedStream As Boolean
            Dim openException As Exception
            Dim modelToView As Model
            Dim view As ModelView
            Dim mkey As ModelKey
            Dim handler As CubeOpenCompletedEventHandler
            ' Set only after the busy flag has been saved, so Finally restores the flag only if
            ' this method changed it.
            Dim frameBusySaved As Boolean

            modelToView = Nothing
            openException = Nothing
            cubeVersion = String.Empty

            Try
                ' An open is refused while the frame status is ready, with different warnings for
                ' background and foreground requests.
                If ReadDockFrameStatus(_dockFrame) IsNot Nothing AndAlso IsStateReady(ReadDockFrameStatus(_dockFrame)) Then
                    If fromBackgound Then
                        ShowWarningMessage(ResourceStrings.StringTable.GetString(10654), ResourceStrings.StringTable.GetString(10692), _dockFrame)
                    Else
                        ShowWarningMessage(ResourceStrings.StringTable.GetString(10888), ResourceStrings.StringTable.GetString(10926), _dockFrame)
                    End If
                    Return New OperationResultInfo(OperationResult.Failed)
                End If

                'let the user choose a file
                If IsNullOrEmptyString(cubeFile) Then
                    ' An empty path is replaced by ResolveFilePath; if that also yields an empty
                    ' string the open ends as Undefined rather than Failed.
                    cubeFile = CStr(ResolveFilePath(Me, password, fromBackgound))
                End If

                If IsNullOrEmptyString(cubeFile) Then Return New OperationResultInfo(OperationResult.Undefined)

                ' When the caller asks for the completion event but HasPendingRequest is False,
                ' the method returns Undefined before touching the file.
                If raiseCubeOpenCompletedEvent AndAlso Not HasPendingRequest(Me) Then
                    Return New OperationResultInfo(OperationResult.Undefined)
                End If

                Dim info As New FileInfo(cubeFile)

                'log
                ReportInformationMessage(ConcatStrings(ResourceStrings.StringTable.GetString(11120), cubeFile))
                Try
                    ' If ResolveModelFile throws, the file is opened directly read-only; if that
                    ' also throws, the first exception, not the second, is rethrown to the outer
                    ' handlers.
                    cubeFileStream = CType(ResolveModelFile(Me, cubeFile), FileStream)
                    compressedStream = True
                    ReportInformationMessage(ResourceStrings.StringTable.GetString(11168))
                Catch ex As Exception
                    Try
                        cubeFileStream = New FileStream(cubeFile, FileMode.Open, FileAccess.Read)
                        ReportInformationMessage(ResourceStrings.StringTable.GetString(11208))
                    Catch ex2 As Exception
                        Throw ex
                    End Try
                End Try

                ' Both version failures close the stream, delete it when it came from
                ' ResolveModelFile, and clear the variable so Finally does not release it a second
                ' time.
                If Not Cube.TryGetCubeVersionFromFileStream(cubeFileStream, cubeVersion) Then
                    CloseStream(cubeFileStream)
                    If compressedStream Then DeleteFile(GetFileStreamName(cubeFileStream))

                    cubeFileStream = Nothing
                    Return New OperationResultInfo(OperationResult.Failed, ResourceStrings.StringTable.GetString(11298))
                End If
                ' The version read from the stream must compare equal (result 0) to a resource
                ' string; any other version fails with a message that includes the version found.
                If CompareStrings(cubeVersion, ResourceStrings.StringTable.GetString(11344), False) <> 0 Then
                    CloseStream(cubeFileStream)
                    If compressedStream Then DeleteFile(GetFileStreamName(cubeFileStream))

                    cubeFileStream = Nothing
                    Return New OperationResultInfo(OperationResult.Failed, _
                                                   CStr(FormatString(ResourceStrings.StringTable.GetString(11360), cubeVersion)))
                End If

                ' Foreground opens save the busy flag into _hasUnsavedChanges, clear it and start
                ' a progress item named after the file; these are undone after the import layer
                ' and again in Finally.
                If fromBackgound = False Then
                    _hasUnsavedChanges = IsFrameBusy(_dockFrame)
                    frameBusySaved = True
                    SetFrameBusy(_dockFrame, False)
                    IsStateActive(ReadDockFrameStatus(_dockFrame))
                    StartProgress(GetDockFrameGuid(_dockFrame), ConcatStrings(ResourceStrings.StringTable.GetString(11420), GetFileInfoName(info)), 0)
                End If

                ' A caller-supplied model layer takes precedence over the configured default, and
                ' only the foreground OpenCubeFromStream receives it.
                If importModelLayers Is Nothing AndAlso GetDefaultCubeOpenModelLayer(GetFrameConfiguration(_dockFrame)) IsNot Nothing Then
                    importModelLayers = CType(GetDefaultCubeOpenModelLayer(GetFrameConfiguration(_dockFrame)), ICubeModelLayer)
                End If
                ' Background opens merge into the existing cube; foreground opens replace it and
                ' set restoreCubeProperties, which stays True if anything fails before a view is
                ' activated, so Finally runs the pending action.
                If fromBackgound Then
                    MergeCubeStream(GetCubePlayerCube(GetCubePlayer(_dockFrame)), cubeFileStream, GetCubePlayer(_dockFrame), GetValidateReferencesSetting(GetFrameConfiguration(_dockFrame)), GetDropInvalidReferencesSetting(GetFrameConfiguration(_dockFrame)))
                Else
                    restoreCubeProperties = True
                    OpenCubeFromStream(GetCubePlayer(_dockFrame), cubeFileStream, GetReferenceGeometryStorageType(GetFrameConfiguration(_dockFrame)), GetValidateReferencesSetting(GetFrameConfiguration(_dockFrame)), GetDropInvalidReferencesSetting(GetFrameConfiguration(_dockFrame)), importModelLayers)
                End If

                'release resources
                CloseStream(cubeFileStream)
                ' The stream name is read after closing to locate the file to delete.
                If compressedStream Then DeleteFile(GetFileStreamName(cubeFileStream))

                ' Cleared so the Finally block does not close or delete the stream again.
                cubeFileStream = Nothing

                ' Keeps the first length(path) minus length(extension) characters of the path; for
                ' a 10-character path whose extension string is 4 characters long, the first 6
                ' remain. SaveCube writes a metadata entry computed the same way.
                SetMetadataItem(GetCubeMetadata(GetCubePlayerCube(GetCubePlayer(_dockFrame))), ResourceStrings.StringTable.GetString(11472), GetSubstring(cubeFile, 0, GetStringLength(cubeFile) - GetStringLength(GetFileExtension(info))))

                'log
                ReportInformationMessage(ResourceStrings.StringTable.GetString(11510))

                ' A caller-supplied layer wins over the configured default; layer failures are
                ' only logged and do not fail the open.
                If importCubeLayer Is Nothing AndAlso GetDefaultCubeOpenLayer(GetFrameConfiguration(_dockFrame)) IsNot Nothing Then
                    importCubeLayer = CType(GetDefaultCubeOpenLayer(GetFrameConfiguration(_dockFrame)), ICubeLayer)
                End If
                If importCubeLayer IsNot Nothing Then
                    ReportInformationMessage(ResourceStrings.StringTable.GetString(11536))
                    Try
                        ProcessCubeLayer(importCubeLayer, GetCubePlayerCube(GetCubePlayer(_dockFrame)))
                        ReportInformationMessage(ResourceStrings.StringTable.GetString(11580))
                    Catch ex As Exception
                        ReportErrorMessage(FormatString(ResourceStrings.StringTable.GetString(11628), GetExceptionMessage(ex)))
                    End Try
                End If

                ' Progress and busy flag are restored here, before view selection; Finally repeats
                ' both, so they are also restored when an exception is thrown.
                If fromBackgound = False Then
                    FinishProgress(GetDockFrameGuid(_dockFrame))
                    SetFrameBusy(_dockFrame, _hasUnsavedChanges)
                End If

                If fromBackgound = False Then
                    'We only create a new model view if no view could be selected
                    Dim viewCreated As Boolean
                    ReportInformationMessage(ResourceStrings.StringTable.GetString(11708))
                    Dim openedCube As Cube = CType(GetCubePlayerCube(GetCubePlayer(_dockFrame)), Cube)

                    ' If this metadata entry exists, its value parses as an Integer and that key
                    ' is in the cube's model collection, that model is shown.
                    If ContainsMetadataKey(GetCubeMetadata(openedCube), ResourceStrings.StringTable.GetString(11756)) Then

                        Dim mkeyStr = CStr(GetMetadataValue(GetMetadataItem(GetCubeMetadata(openedCube), ResourceStrings.StringTable.GetString(11784))))
                        Dim ikey As Integer
                        If Integer.TryParse(mkeyStr, ikey) Then
                            mkey = New ModelKey(ikey)

                            If CType(GetCubeModels(openedCube), ChainedKeyedCollectionBase(Of ModelKey, Model)).Contains(mkey) Then
                                modelToView = CType(GetCubeModels(GetCubePlayerCube(GetCubePlayer(_dockFrame))), ChainedKeyedCollectionBase(Of ModelKey, Model)).Item(mkey)
                            End If
                        End If
                    End If
                    If modelToView Is Nothing Then
                        ' Fallback to the first model in the collection when the metadata gave
                        ' none.
                        modelToView = CType(GetCubeModels(openedCube), ChainedKeyedCollectionBase(Of ModelKey, Model)).First
                    End If

                    'try to select a view if possible
                    ReportInformationMessage(ResourceStrings.StringTable.GetString(11812))

                    viewCreated = False

                    'select currently set view
                    If ContainsMetadataKey(GetCubeMetadata(openedCube), ResourceStrings.StringTable.GetString(11870)) Then
                        Dim viewIDstr = CStr(GetMetadataValue(GetMetadataItem(GetCubeMetadata(openedCube), ResourceStrings.StringTable.GetString(11906))))
                        Dim viewID As Guid

                        If Belritro.simplebim.Developer.Core.Application.TryGetGuid(viewIDstr, viewID) AndAlso ContainsModelView(GetModelViews(modelToView), viewID) Then
                            ActivateModelViewByGuid(GetModelPlayer(_dockFrame), viewID)
                            viewCreated = True
                        End If
                    End If

                    'select any suitable model view
                    If Not viewCreated Then
                        ' At most one view is activated; Exit For leaves after the first.
                        For Each view In CType(GetModelViews(modelToView), ChainedKeyedCollectionBase(Of Guid, ModelView))
                            ActivateModelViewByGuid(GetModelPlayer(_dockFrame), GetModelViewInstanceGuid(view))
                            viewCreated = True
                            Exit For
                        Next
                    End If

                    If Not viewCreated Then
                        view = CType(AddModelViewToCube(GetCubePlayer(_dockFrame), GetDefaultModelViewGuid(GetFrameConfiguration(_dockFrame)), modelToView), ModelView)
                        ActivateModelViewByGuid(GetModelPlayer(_dockFrame), GetModelViewInstanceGuid(view))
                    End If

                    ' Reached only when opening and view activation succeeded, so Finally skips
                    ' the pending action.
                    restoreCubeProperties = False

                    WriteWarningToSink(GetActiveModelView(_dockFrame), cubeFile)
                End If
            Catch ex As InvalidDataException
                ' Each handler shows its own message and keeps the exception, so the code after
                ' Try returns it instead of raising the completion event.
                ShowErrorMessage(ResourceStrings.StringTable.GetString(11942), ConcatThreeStrings(ResourceStrings.StringTable.GetString(11982), GetNativeFileFormatName(GetFrameConfiguration(_dockFrame)), ResourceStrings.StringTable.GetString(12066)), _dockFrame)

                openException = ex
            Catch ex As CubeStreamVersionException
                ' Version errors show the message together with the expected and actual versions
                ' from the exception.
                ShowErrorMessage(ResourceStrings.StringTable.GetString(12080), ConcatStringArray(New String() {CStr(GetExceptionMessage(ex)), ResourceStrings.StringTable.GetString(12120), CStr(GetExpectedVersion(ex)), ResourceStrings.StringTable.GetString(12166), CStr(GetActualVersion(ex))}), _dockFrame)

                openException = ex
            Catch ex As CubeStreamParseException
                ' Parse errors append the inner exception's message to the outer one.
                ShowErrorMessage(ResourceStrings.StringTable.GetString(12208), ConcatThreeStrings(GetExceptionMessage(ex), ResourceStrings.StringTable.GetString(12248), GetExceptionMessage(GetInnerException(ex))), _dockFrame)

                openException = ex
            Catch ex As Exception
                ShowErrorMessage(ResourceStrings.StringTable.GetString(12256), GetExceptionMessage(ex), _dockFrame)

                openException = ex
            Finally
                ' Runs on every path, including the early Return statements inside Try.
                If fromBackgound = False Then
                    FinishProgress(GetDockFrameGuid(_dockFrame))
                    If frameBusySaved Then SetFrameBusy(_dockFrame, _hasUnsavedChanges)
                End If

                If restoreCubeProperties Then
                    RunPendingAction(Me)
                    IsStateValid(ReadDockFrameStatus(_dockFrame))
                End If
                ' Releases a stream left open by an exception; errors from closing or deleting are
                ' swallowed so they do not replace the outcome already recorded.
                If cubeFileStream IsNot Nothing Then
                    Try
                        CloseStream(cubeFileStream)
                        If compressedStream Then DeleteFile(GetFileStreamName(cubeFileStream))
                    Catch ex As Exception
                    End Try
                End If
            End Try

            ' The completion event fires only when no exception was caught, and the
            ' raiseCubeOpenCompletedEvent argument plays no part in this check.
            If openException Is Nothing Then 'everything went fine...
                ReportInformationMessage(ResourceStrings.StringTable.GetString(12296))
                handler = _cubeOpenCompleted
                If handler IsNot Nothing Then
                    RaiseCubeOpenCompleted(handler, Me, New EventArgs())
                End If
                Return New OperationResultInfo(OperationResult.Successful)
            End If

            ' Failures call CompleteBuiltInAction before returning the exception wrapped in the
            ' result; the early Return statements inside Try skip this call.
            CompleteBuiltInAction(Me)
            Return New OperationResultInfo(openException)

        End Function

        ''' <summary>
        ''' Returns Undefined when no file name results, Successful when nothing throws, and
        ''' otherwise the caught exception after putting back the previous metadata value. When
        ''' models is given the written stream is built from those models; Nothing writes from the
        ''' whole cube.
        ''' </summary>
        Private Function SaveCube(cubeFileName As String, updateToolbarFileName As Boolean, fileExtension As String, models As ModelCollection) As OperationResultInfo

            Dim saveException As Exception
            Dim savedAs As Boolean
            Dim previousMetadataValue As String
            Dim initialFolder As String
            Dim frameBusySaved As Boolean

            initialFolder = String.Empty
            saveException = Nothing
            previousMetadataValue = Nothing

            Try
                Dim cubeFileStream As FileStream
                Dim info As FileInfo

                'let the user choose a file
                If IsNullOrEmptyString(cubeFileName) Then
                    ' An empty name means Save As: the suggested name comes from the frame state,
                    ' else from the frame file name plus an extension, and the initial folder from
                    ' the frame.
                    savedAs = True
                    Dim suggestedFileName As String
                    If Not IsNullOrEmptyString(GetDockFrameState(_dockFrame)) Then
                        suggestedFileName = CStr(GetDockFrameState(_dockFrame))
                        initialFolder = CStr(GetDockFrameFilePath(_dockFrame))
                    ElseIf Not IsNullOrEmptyString(GetDockFrameFileName(_dockFrame)) Then
                        If Not IsNullOrEmptyString(fileExtension) Then
                            ' The given extension is used when present, otherwise the configured
                            ' native one.
                            suggestedFileName = CStr(FormatStringWithArgs(ResourceStrings.StringTable.GetString(12358), GetDockFrameFileName(_dockFrame), fileExtension))
                        Else
                            suggestedFileName = CStr(FormatStringWithArgs(ResourceStrings.StringTable.GetString(12376), GetDockFrameFileName(_dockFrame), ReadNativeFileExtension(GetFrameConfiguration(_dockFrame))))
                        End If
                        initialFolder = CStr(InvokeDockFrameOpenWorker(_dockFrame))
                    Else
                        suggestedFileName = String.Empty
                    End If
                    cubeFileName = CStr(InvokeStringOperation(Me, suggestedFileName, initialFolder, fileExtension))
                ElseIf updateToolbarFileName Then
                    ' A given name with updateToolbarFileName still passes through
                    ' InvokeStringOperation with that name and counts as Save As.
                    savedAs = True
                    cubeFileName = CStr(InvokeStringOperation(Me, cubeFileName, String.Empty, fileExtension))
                End If

                If IsNullOrEmptyString(cubeFileName) Then Return New OperationResultInfo(OperationResult.Undefined)

                ' The busy flag is saved, then set True while saving; Finally restores the saved
                ' value.
                _hasUnsavedChanges = IsFrameBusy(_dockFrame)
                frameBusySaved = True
                SetFrameBusy(_dockFrame, True)

                info = New FileInfo(cubeFileName)

                StartProgress(GetDockFrameGuid(_dockFrame), FormatString(ResourceStrings.StringTable.GetString(12394), GetFileInfoName(info)), 0)

                ' The old value is read before it is overwritten so a failed save can put it back;
                ' if none is found, previousMetadataValue stays Nothing and nothing is restored.
                CType(GetCubeMetadata(GetCubePlayerCube(GetCubePlayer(_dockFrame))), MetadataCollection).TryGetValue(ResourceStrings.StringTable.GetString(12446), previousMetadataValue)
                SetMetadataItem(GetCubeMetadata(GetCubePlayerCube(GetCubePlayer(_dockFrame))), ResourceStrings.StringTable.GetString(12484), GetSubstring(cubeFileName, 0, GetStringLength(cubeFileName) - GetStringLength(GetFileExtension(info))))

                ' Save layer errors are logged and the save continues.
                If ReadDefaultCubeSaveLayer(GetFrameConfiguration(_dockFrame)) IsNot Nothing Then
                    ReportInformationMessage(ResourceStrings.StringTable.GetString(12522))
                    Try
                        ProcessCubeLayer(ReadDefaultCubeSaveLayer(GetFrameConfiguration(_dockFrame)), GetCubePlayerCube(GetCubePlayer(_dockFrame)))
                        ReportInformationMessage(ResourceStrings.StringTable.GetString(12566))
                    Catch ex As Exception
                        ReportErrorMessage(FormatString(ResourceStrings.StringTable.GetString(12614), GetExceptionMessage(ex)))
                    End Try
                End If

                'SaveCube to file - regarding the compression settings
                If ReadCompressCubeFile(GetFrameConfiguration(_dockFrame)) Then
                    ' With compression on, the cube goes into an intermediate stream that
                    ' WriteFileStream writes under the target name; that stream's file is closed
                    ' and deleted even if writing throws.
                    If models Is Nothing Then
                        cubeFileStream = CType(GetCubeStream(GetCube(_dockFrame)), FileStream)
                    Else
                        cubeFileStream = CType(GetCubeStreamForModels(GetCube(_dockFrame), models), FileStream)
                    End If
                    Try
                        WriteFileStream(Me, cubeFileStream, cubeFileName)
                    Finally
                        CloseStream(cubeFileStream)
                        DeleteFile(GetFileStreamName(cubeFileStream))
                    End Try
                    cubeFileStream = Nothing
                Else
                    If models Is Nothing Then
                        ' Without compression the stream is created directly under the target
                        ' name, so closing and disposing it is all that remains.
                        cubeFileStream = CType(GetCubeStreamByName(GetCube(_dockFrame), cubeFileName), FileStream)
                    Else
                        cubeFileStream = CType(GetCubeStreamByNameAndModels(GetCube(_dockFrame), cubeFileName, models), FileStream)
                    End If
                    CloseStream(cubeFileStream)
                    DisposeStream(cubeFileStream)
                    cubeFileStream = Nothing
                End If

                ForwardStringCall(GetActiveModelView(_dockFrame), cubeFileName)

                ' savedAs decides which player notification is sent.
                If savedAs Then
                    NotifyPlayerCubeSavedAs(GetCubePlayer(_dockFrame))
                Else
                    NotifyPlayerCubeSaved(GetCubePlayer(_dockFrame))
                End If

            Catch exc As Exception
                ' Errors are only logged here, not shown in a dialog as in OpenCube2.
                ReportErrorMessage(GetExceptionMessage(exc))

                saveException = exc
            Finally
                FinishProgress(GetDockFrameGuid(_dockFrame))
                If frameBusySaved Then SetFrameBusy(_dockFrame, _hasUnsavedChanges)
            End Try

            If saveException Is Nothing Then
                Return New OperationResultInfo(OperationResult.Successful)
            End If

            ' Restores the metadata entry overwritten before the failed write.
            If previousMetadataValue IsNot Nothing Then
                SetMetadataItem(GetCubeMetadata(GetCubePlayerCube(GetCubePlayer(_dockFrame))), ResourceStrings.StringTable.GetString(12694), previousMetadataValue)
            End If

            Return New OperationResultInfo(saveException)

        End Function

        ''' <summary>
        ''' Creates a new cube in the player, then sets the geometry storage type on that new cube,
        ''' so the order of these two calls matters. After that it registers the configured baseline
        ''' file and layer and runs the active view's pending action.
        ''' </summary>
        Private Sub RefreshView()
            CreatePlayerNewCube(GetCubePlayer(_dockFrame))
            SetCubeGeometryStorageType(GetCubePlayerCube(GetCubePlayer(_dockFrame)), GetReferenceGeometryStorageType(GetFrameConfiguration(_dockFrame)))
            RegisterCubeLayer(Me, ReadBaselineCubeFile(GetFrameConfiguration(_dockFrame)), ReadBaselineCubeLayer(GetFrameConfiguration(_dockFrame)))
            RunPendingAction2(GetActiveModelView(_dockFrame))
        End Sub

    End Class

End Namespace
