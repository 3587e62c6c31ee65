' Partial members of the main docked window that connect progress reporting, model view activation
' and workspace events to the ribbon and the status bar. Progress events run in a fixed order: the
' start handler may open an overlay progress form, each forward moves a status bar progress bar,
' and the finish handler resets the bar and shows the total time in a tooltip. Activating a model
' view saves its guid in the configuration, rebuilds its ribbon tab and loads its default
' workspace. Small accessors keep the frame title, file path, last opened path and lock flag, and
' some of them keep the status text in sync.
Imports System.IO
Imports App.RibbonState
Imports Belritro.simplebim.Developer.Core.Progress
Imports Belritro.simplebim.Developer.Desktop.Loader
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinStatusBar
Imports PaletteDocking
Imports Pending
Imports ResourceStrings

Namespace Belritro.simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame

        Inherits Form

        ''' <summary>
        ''' Guid of the model view active before the current activation; it stays Guid.Empty until
        ''' the first activation.
        ''' </summary>
        Private _activeModelViewGuid As Guid

        ''' <summary>
        ''' The Module Loader.
        ''' </summary>
        Public ReadOnly Property ModuleLoader As ModuleLoader
            Get
                ' Created lazily on first read, and the same instance is returned on every later
                ' read.
                If _moduleLoader Is Nothing Then _moduleLoader = New ModuleLoader
                Return _moduleLoader
            End Get
        End Property

        ''' <summary>
        ''' return the collection of CubeWorkspace mru
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCubeMruList() As System.Collections.ObjectModel.ReadOnlyCollection(Of RibbonListItem)
            Return _ribbonManager.RecentItems()
        End Function

        Public Function GetDravaRexequenceMruList(ByVal context As String) As System.Collections.ObjectModel.ReadOnlyCollection(Of RibbonListItem)
            Return _ribbonManager.GetRecentItems(context)
        End Function

        Friend Function GetProgressManager() As ProgressManager
            Return GetProgressTracker(Me)
        End Function

        Friend Function GetRibbonManager() As LateBoundHelpers
            Return GetRibbonController(Me)
        End Function

        Friend Function GetFrameTitle() As String
            Return _frameTitle
        End Function

        ''' <summary>
        ''' A null or empty title also clears the status text and passes an empty path on, so the
        ''' getters that read the status text then return empty strings.
        ''' </summary>
        Friend Sub SetFrameTitle2(ByVal value As String)
            _frameTitle = value
            If String.IsNullOrEmpty(_frameTitle) Then
                InvokeImportFile(Me, String.Empty)
                SetStatusText(Me, String.Empty)
            End If
        End Sub

        Friend Function GetDisplayName() As String
            Return GetPathDirectory(GetStatusText(Me))
        End Function

        Friend Function GetCurrentFileDescription() As String
            ' Guards against an empty path, because the FileInfo constructor throws on an empty
            ' string.
            If String.IsNullOrEmpty(GetStatusText(Me)) Then Return String.Empty
            Dim file As New FileInfo(GetStatusText(Me))
            Return GetFileDirectoryName(file)
        End Function

        Friend Function GetFilePath() As String
            Return _filePath
        End Function

        Friend Sub SetFilePath(ByVal value As String)
            _filePath = value
            ' The status text is derived from the path here, so GetDisplayName and
            ' GetCurrentFileDescription read back what this setter stored.
            SetStatusText(Me, GetPathDirectory(_filePath))
        End Sub

        Friend Function GetWorkspaceFileDescription() As String
            ' Same empty guard as GetCurrentFileDescription, applied to the collected workspace
            ' info.
            If String.IsNullOrEmpty(CollectWorkspaceInfo(Me)) Then Return String.Empty
            Dim file As New FileInfo(CollectWorkspaceInfo(Me))
            Return GetFileDirectoryName(file)
        End Function

        Friend Function GetLastOpenedPath() As String
            Return _lastOpenedPath
        End Function

        Friend Sub SetLastOpenedPath(ByVal value As String)
            _lastOpenedPath = value
        End Sub

        ''' <summary>
        ''' remove the root path and the extension of a file to return the file name
        ''' </summary>
        ''' <param name="e"></param>
        ''' <returns></returns>
        Friend Shared Function GetFileTail(ByVal e As Object) As String
            ' For null or empty input, returns an empty string before FileInfo is built.
            If String.IsNullOrEmpty(e) Then Return String.Empty
            Dim file As New FileInfo(e)
            ' Cuts the extension's length from the end of the name: "C:\a\model.ifc" gives Name
            ' "model.ifc" and Extension ".ifc" (4 characters), so the result is "model". A file
            ' with no extension keeps its whole name.
            Return file.Name.Substring(0, file.Name.Length - file.Extension.Length)
        End Function

        Friend Sub ReloadFrame()
            ResetRibbon(GetRibbonController(Me))
            Me.Refresh()
        End Sub

        ''' <summary>
        ''' temporally suspends the painting of the control
        ''' </summary>
        ''' <param name="control"></param>
        Friend Sub SuspendRedraw(ByVal control As Control)
            ' Calls to this should be paired with ResumeRedraw on the same control, because
            ' painting stays off until the same message is sent with True.
            SendMessage(control.Handle, CloseStepCode, False, 0)
        End Sub

        ''' <summary>
        ''' can resume the painting of the control
        ''' </summary>
        ''' <param name="control"></param>
        Friend Sub ResumeRedraw(ByVal control As Control)
            SendMessage(control.Handle, CloseStepCode, True, 0)
            ' Refresh repaints whatever changed while painting was off.
            control.Refresh()
        End Sub

        Public ReadOnly Property Configuration As FrameConfiguration
            Get
                Return _frameConfiguration
            End Get
        End Property

        Friend Function GetLocked() As Boolean
            Return _isLocked
        End Function

        Friend Sub SetLocked(ByVal value As Boolean)
            _isLocked = value
        End Sub

        Private Sub HandleProgressStarted(ByVal sender As ProgressManager, ByVal e As EventArgs)
            RefreshLayout(Me)
            If IsReady(Me) Then
                ' The overlay form is created only when the frame reports ready.
                ' ReleaseFrameHandler later applies pending changes to it and drops it.
                _frameHandler = New TransparentProgressForm(Me)
                _frameHandler.Text = String.Format(StringTable.GetString(20108), GetApplicationName())
            End If
        End Sub

        Private Sub HandleProgressForwarded(ByVal sender As ProgressManager, ByVal e As ProgressForwardedEventArgs)
            If Not _isInitialized Then
                ' Compares the current tick time with _elapsedTime. If _elapsedTime is 5,000 ms
                ' and now is 5,150 ms, the 150 ms gap is over 100, so the flag is set and stays
                ' set until HandleProgressFinished clears it.
                Dim current As New TimeSpan(Now.Ticks)
                Dim elapsed As TimeSpan = current.Subtract(_elapsedTime)
                If elapsed.TotalMilliseconds > 100 Then
                    _isInitialized = True
                End If
            End If

            With UltraStatusBar.Panels(StringTable.GetString(20208)).ProgressBarInfo
                ' Adds the amount only when it fits under Maximum. With Maximum 100, Value 95 and
                ' an amount of 10, the step is skipped and Value stays 95 instead of being capped
                ' at 100.
                If .Maximum >= .Value + GetForwardedAmount(e) Then
                    .Value += GetForwardedAmount(e)
                End If
            End With

            ' Once the 100 ms threshold has passed, ResetState runs on every forwarded step, not
            ' just once.
            If _isInitialized Then
                ResetState(Me)
            End If
        End Sub

        Private Sub HandleProgressFinished(ByVal sender As ProgressManager, ByVal e As EventArgs)
            ' Clearing the flag makes the next progress run measure its threshold again.
            _isInitialized = False
            RefreshLayout(Me)
            ' The total time is read from the tracker before the panels are reset, so the tooltip
            ' shows the run that just ended.
            Dim totalTime As String = FormatTimespan(GetPreviousTotalTime(GetProgressTracker(Me)))
            UltraStatusBar.Panels(StringTable.GetString(20228)).ProgressBarInfo.Value = 0
            UltraStatusBar.Panels(StringTable.GetString(20248)).Text = String.Empty
            UltraStatusBar.Panels(StringTable.GetString(20284)).ToolTipText = String.Format(StringTable.GetString(20304), GetManagerMessage(GetProgressTracker(Me)), totalTime)
            ResetState(Me)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        Private Sub HandlePanelClick(ByVal sender As Object, ByVal e As PanelClickEventArgs)
            If e.Panel.Key = StringTable.GetString(20328) Then
                ' Garbage collection runs on every click of this panel; the left and right buttons
                ' then add their own action, and other buttons add nothing.
                CollectGarbage()
                If e.Button = MouseButtons.Left Then
                    InvokeShutdownStep(Me)
                ElseIf e.Button = MouseButtons.Right Then
                    TrimAppMemory()
                End If
            End If
        End Sub

        Private Sub UnloadWorkspace()
            RefreshUltraControl(UltraStatusBar)
        End Sub

        Private Sub SaveIfDirty()
            ' Memory is trimmed only when the configuration enables memory minimising; otherwise
            ' nothing happens.
            If GetMinimizeMemory(Me.Configuration) Then
                TrimAppMemory()
            End If
        End Sub

        Private Sub ReleaseFrameHandler()
            If _frameHandler IsNot Nothing Then
                ApplyPendingChanges2(_frameHandler)
                _frameHandler = Nothing
            End If
        End Sub

        ''' <summary>
        ''' when a model view is activated it updates the ribbon and the status bar of the frame
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub HandleModelViewActivated(ByVal sender As SingleModelPlayer, ByVal e As ModelViewActivateEventArgs)
            ' ActivateWorkspace receives the guid from before this activation, because the field
            ' is updated only on the next line. On the first activation it is Guid.Empty.
            ActivateWorkspace(InvokeResolveWorkspace(Me), _activeModelViewGuid)
            _activeModelViewGuid = GetModelViewGuid2(GetActiveModelView(ReadModelPlayer(Me)))
            ' The new guid is written to the configuration so it becomes the default model view.
            SetDefaultModelViewGuid(Me.Configuration, _activeModelViewGuid)

            ' Views without a ribbon tab skip adding the tab and setting the canvas state.
            If GetHasRibbonTab(GetActiveModelView(ReadModelPlayer(Me))) Then
                AddModelViewTab(InvokeResolveWorkspace(Me), GetModelViewName(GetActiveModelView(ReadModelPlayer(Me))), _activeModelViewGuid, GetModelViewRibbonTab(GetActiveModelView(ReadModelPlayer(Me))))
                SetCanvasActive(InvokeResolveWorkspace(Me), _activeModelViewGuid, False)
            End If

            ' The ribbon is hidden before the default workspace opens and before the view's own
            ' default workspace and configuration are loaded.
            SetRibbonVisible(InvokeResolveWorkspace(Me), False)
            OpenDefaultWorkspace(Me)
            LoadWorkspace(ReadWorkspaceManager(Me), GetDefaultWorkspaceGuid(GetActiveModelView(ReadModelPlayer(Me))), GetDefaultWorkspaceConfiguration(GetActiveModelView(ReadModelPlayer(Me))))

            ' Ribbon tabs are reset only when the event reports that the model changed.
            If GetModelChanged(e) Then
                ResetRibbonTabs(InvokeResolveWorkspace(Me))
            End If

            ' When the status bar configuration turns the model view off, the panel is not touched
            ' and keeps any earlier text.
            If GetShowModelView(GetStatusBarConfiguration(Me.Configuration)) Then
                With UltraStatusBar.Panels(StringTable.GetString(20344))
                    .Text = GetModelViewName(GetActiveModelView(ReadModelPlayer(Me)))
                    .ToolTipText = GetModelViewDescription(GetActiveModelView(ReadModelPlayer(Me)))
                    .Visible = True
                End With
            End If
        End Sub

        Public ReadOnly Property Workspace As ApplicationWorkspace
            Get
                Return GetFrameWorkspace(_applicationFrame)
            End Get
        End Property

        Friend Function GetHost() As PaletteInstanceBroker
            Return ReadWorkspaceManager(Me)
        End Function

        ''' <summary>
        ''' when a workspace is opened it is shown in the status bar
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub HandleWorkspaceOpened(ByVal sender As PaletteInstanceBroker, ByVal e As WorkspaceOpenedEventArgs)
            ' The workspace panel is filled and shown only when the configuration enables it,
            ' using the module name as text and its description as tooltip.
            If GetShowWorkspace(GetStatusBarConfiguration(Me.Configuration)) Then
                With UltraStatusBar.Panels(StringTable.GetString(20356))
                    .Text = GetModuleName(GetOpenedWorkspace(e))
                    .ToolTipText = GetModuleDescription(GetOpenedWorkspace(e))
                    .Visible = True
                End With
            End If
        End Sub

        Private Sub HandleWorkspaceClosed(ByVal sender As PaletteInstanceBroker, ByVal e As EventArgs)
            ' Closing clears the panel text and tooltip but does not change their Visible setting.
            UltraStatusBar.Panels(StringTable.GetString(20378)).Text = ""
            UltraStatusBar.Panels(StringTable.GetString(20400)).ToolTipText = ""
        End Sub

    End Class

End Namespace
