' Routes cube and model player requests through the frame: it opens cubes from a path or a prompt,
' imports and exports models with sequences taken from application settings, puts status bar tools
' into panels, builds the window title from the license and model name, and tears down frame
' state. The import and export handlers fill any value the request leaves undefined with a default
' from settings, then hand the work to the cube player. Dispose clears the shared fields and
' finishes workspace and ribbon work before disposing the component.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Ante.Notification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.Licensing
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Desktop.Frame.Notifications
Imports Belritro.simplebim.Developer.Desktop.Loader
Imports Belritro.simplebim.Developer.Desktop.Picker.Controls
Imports Belritro.simplebim.Developer.Desktop.Players
Imports Belritro.simplebim.Developer.Desktop.StatusBar
Imports Belritro.simplebim.Developer.Desktop.UI
Imports Belritro.simplebim.Developer.Desktop.Workspace.Controls
Imports Infragistics.Win.UltraWinStatusBar

Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits Form

#Region " Lifecycle"

#End Region

#Region " Methods"

    ''' <summary>
    ''' Passes an empty path, which sends the other overload down its prompt branch.
    ''' </summary>
    Public Sub OpenCubeFromFile(Optional ByVal silent As Boolean = True)

        OpenCubeFromFile(String.Empty, silent)

    End Sub

    Public Sub OpenCubeFromFile(ByVal file As String, Optional ByVal silent As Boolean = True)

        Dim result As OperationResultInfo

        ' An empty file opens a prompt on the current cube player; otherwise the given path is
        ' opened directly.
        If IsStringEmpty(file) Then

            result = OpenCubeFromPrompt(GetCubePlayer(Me))
        Else

            result = OpenCubeFromPath(GetCubePlayer(Me), file)
        End If

        ' A message appears only when silent is False and the result code converts to -1. Silent
        ' defaults to True, so callers must opt in to seeing errors.
        If Not silent AndAlso CInt(GetOperationResult(result)) = -1 Then

            ShowErrorMessage(
                ResourceStrings.StringTable.GetString(22406),
                GetOperationMessage(result), Me)
        End If

    End Sub

    Public Function SelectRibbonTab(ByVal key As String) As Boolean

        ' The result is whether the resolved workspace has the feature for key; no tab is switched
        ' in this method.
        Return HasFeatureEnabled(InvokeResolveWorkspace(Me), key)

    End Function

    Friend Sub ApplyDefaultModuleConfiguration(ByVal paletteModule As IPaletteModule)

        Dim defaultConfiguration As ModuleConfiguration = Nothing

        ' Only modules that implement IWithModuleConfiguration receive defaults; any other palette
        ' module is left unchanged.
        If TypeOf paletteModule Is IWithModuleConfiguration Then

            ' The default is looked up by module guid; when none is stored, the module keeps its
            ' current configuration.
            If CType(GetModules(GetApplicationSettings(Me)), ModuleConfiguration).TryGetDefaultModuleConfiguration(
                GetModuleGuid(paletteModule), defaultConfiguration) Then

                ' Copies the stored default into the configuration object the module exposes.
                CopyModuleConfiguration(
                    defaultConfiguration,
                    GetModuleConfiguration(CType(paletteModule, IWithModuleConfiguration)))
            End If
        End If

    End Sub

    Friend Function ShowPaletteModule(ByVal moduleGuid As Guid) As Boolean

        Dim paletteModule As IPaletteModule =
            GetPaletteForPlayer(GetModuleLoader(Me), moduleGuid, GetModelPlayerValue(Me))

        ' When the loader has no palette for this guid and model player, nothing is forwarded or
        ' registered.
        If paletteModule Is Nothing Then

            Return False
        End If

        ' The module reaches the frame first and is then registered with the workspace manager.
        ForwardPaletteModule(Me, paletteModule)
        RegisterPaletteModule(ReadWorkspaceManager(Me), paletteModule)

        Return True

    End Function

    Private Sub OnCubePlayerChanged(ByVal sender As Players.CubePlayer, ByVal e As EventArgs)

        ' Any change to the cube player refreshes the whole frame.
        RefreshFrame(Me)

    End Sub

    Private Sub OnImportModelFileRequested(ByVal sender As Players.CubePlayer, ByVal e As ImportModelFileRequestEventArgs)

        Dim fileName As String
        Dim sequence As DravaRexequence
        Dim modelViewGuid As Guid

        If GetImportFileNameIsDefined(e) Then

            fileName = GetImportFileName(e)
        Else

            ' An undefined name is passed on as an empty string rather than Nothing.
            fileName = String.Empty
        End If

        If GetImportDravaRexequenceGuidIsDefined(e) Then

            ' The request guid indexes the keyed collection of sequences; a guid missing from it
            ' makes the KeyedCollection indexer throw KeyNotFoundException.
            sequence = CType(GetDravaRexequences(GetApplicationSettings(Me)),
                KeyedCollection(Of Guid, DravaRexequence))(GetImportDravaRexequenceGuid(e))
        Else

            sequence = GetDefaultDravaRexequence(GetDravaRexequences(GetApplicationSettings(Me)))
        End If

        If GetImportModelViewGuidIsDefined(e) Then

            modelViewGuid = GetImportModelViewGuid(e)
        Else

            ' Falls back to the default model view stored in the application settings.
            modelViewGuid = GetDefaultModelViewGuid(GetApplicationSettings(Me))
        End If

        ' The cubifier configuration comes straight from the request and has no settings fallback.
        ImportModelWithConfiguration(
            GetCubePlayer(Me), fileName, sequence, modelViewGuid,
            GetImportCubifierConfiguration(e))

    End Sub

    Private Sub OnExportModelToFileRequested(ByVal sender As Players.CubePlayer, ByVal e As ExportModelToFileRequestEventArgs)

        Dim sequence As DedravaRexequence
        Dim fileName As String
        Dim exportView As ModelView

        ' An explicit view in the request takes priority; otherwise the active view of the model
        ' player is converted and exported.
        If GetExportModelView(e) IsNot Nothing Then

            exportView = GetExportModelView(e)
        Else

            exportView = GetModelViewFromInfo(GetActiveModelView(ReadModelPlayer(Me)))
        End If

        If GetExportFileNameIsDefined(e) Then

            fileName = GetExportFileName(e)
        Else

            fileName = String.Empty
        End If

        If GetExportDedravaRexequenceGuidIsDefined(e) Then

            ' Uses the same keyed lookup as import, so an unknown guid throws here too.
            sequence = CType(GetDedravaRexequences(GetApplicationSettings(Me)),
                KeyedCollection(Of Guid, DedravaRexequence))(GetExportDedravaRexequenceGuid(e))
        Else

            sequence = GetDefaultDedravaRexequence(GetDedravaRexequences(GetApplicationSettings(Me)))
        End If

        ExportModelWithSequence(GetCubePlayer(Me), exportView, fileName, sequence)

    End Sub

    Private Sub OnOpenWorkspaceRequested(ByVal sender As SingleModelPlayer, ByVal e As Belritro.simplebim.Developer.Desktop.Workspace.OpenWorkspaceRequestEventArgs)

        ' The workspace guid and configuration are forwarded to the workspace manager unchanged.
        LoadWorkspace(ReadWorkspaceManager(Me), GetWorkspaceGuid(e), GetWorkspaceConfiguration(e))

    End Sub

    ''' <summary>
    ''' Each step looks up the panel by key again. A bar that is neither Nothing nor a
    ''' StatusBarControl leaves the panel untouched.
    ''' </summary>
    Private Sub PlaceStatusBarTool(ByVal key As String, ByVal bar As StatusBarToolBase)

        ' With no bar, the panel is set to Fixed with width 0, which collapses it without changing
        ' its visibility.
        If bar Is Nothing Then

            SetPanelSizingMode(
                GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key),
                PanelSizingMode.Fixed)
            SetStatusPanelWidth(
                GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key), 0)

        ElseIf TypeOf bar Is StatusBarControl Then

            Dim statusTool As StatusBarControl = CType(bar, StatusBarControl)

            SetStatusPanelControl(
                GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key),
                GetStatusBarControl(statusTool))

            ' A width of 120 sets the panel to 120 and then to Spring or Fixed, depending on
            ' whether the tool is adjustable. A width of -1 skips the width and uses Automatic
            ' sizing.
            If GetStatusToolWidth(statusTool) >= 0 Then

                SetStatusPanelWidth(
                    GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key),
                    GetStatusToolWidth(statusTool))

                If IsStatusToolWidthAdjustable(statusTool) Then

                    SetPanelSizingMode(
                        GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key),
                        PanelSizingMode.Spring)
                Else

                    SetPanelSizingMode(
                        GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key),
                        PanelSizingMode.Fixed)
                End If
            Else

                SetPanelSizingMode(
                    GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key),
                    PanelSizingMode.Automatic)
            End If

            ' The panel is made visible only in this control branch.
            SetPanelVisible(
                GetStatusPanel(GetStatusBarPanels(GetStatusBar(Me)), key), True)
        End If

    End Sub

#End Region

#Region " Helper Methods"

    Friend Sub UpdateFrameTitle()

        ' The title source is chosen in order: frame content, then frame state, then an empty
        ' string.
        If Not IsStringEmpty(GetFrameContent(Me)) Then

            ApplyFrameTitle(Me, GetFrameContent(Me))

        ElseIf Not IsStringEmpty(GetFrameState(Me)) Then

            ApplyFrameTitle(Me, GetFrameState(Me))
        Else

            ApplyFrameTitle(Me, String.Empty)
        End If

    End Sub

    Public Sub SetFrameTitle(ByVal modelName As String)

        Dim applicationName As String
        Dim title As String

        applicationName = GetApplicationName()

        ' Suffixes are added in order: the batch marker first, then the license marker.
        If IsBatchProcessRunning(_frameConfiguration) Then

            applicationName = ConcatStrings(
                applicationName, ResourceStrings.StringTable.GetString(22448))
        End If

        Select Case GetLicenseType(GetApplicationLicense())

            Case LicenseType.Trial

                applicationName = ConcatStrings(
                    applicationName, ResourceStrings.StringTable.GetString(22500))

            ' Standard and Professional licenses add no suffix.
            Case LicenseType.Standard, LicenseType.Professional

            Case LicenseType.Educational

                applicationName = ConcatStrings(
                    applicationName, ResourceStrings.StringTable.GetString(22530))

            Case LicenseType.Preview

                applicationName = ConcatStrings(
                    applicationName, ResourceStrings.StringTable.GetString(22558))
        End Select

        If IsStringEmpty(modelName) Then

            title = applicationName
        Else

            ' The model name is rewritten in a loop, replacing one resource string with another
            ' for as long as the checked resource string is found.
            While StringContains(modelName, ResourceStrings.StringTable.GetString(22604))

                modelName = ReplaceText(
                    modelName,
                    ResourceStrings.StringTable.GetString(22590),
                    ResourceStrings.StringTable.GetString(22598))
            End While

            ' The title is the trimmed model name, then a separator, then the application name; an
            ' empty model name gives the application name alone.
            title = JoinThreeStrings(
                StringTrim(modelName),
                ResourceStrings.StringTable.GetString(22612),
                applicationName)
        End If

        ' The same title goes to both the form caption and the ribbon display.
        SetFormText(Me, title)
        SetDisplayText(GetRibbonController(Me), title)

    End Sub

    Public Overloads Sub Dispose()

        ' Once the control reports that it is disposed, further calls do nothing.
        If Not IsControlDisposed(Me) Then

            _applicationFrame = Nothing
            AssignCubePlayer(Me, Nothing)
            AssignModelPlayer(Me, Nothing)
            _moduleLoader = Nothing

            If ReadWorkspaceManager(Me) IsNot Nothing Then

                ' The host operation is finished while the manager is still reachable; after the
                ' field is cleared there is no reference left to finish it.
                FinishHostOperation(ReadWorkspaceManager(Me))
                SetWorkspaceManager(Me, Nothing)
            End If

            If GetRibbonController(Me) IsNot Nothing Then

                ' Pending ribbon changes are applied before the manager is cleared, for the same
                ' reason.
                ApplyPendingChanges(GetRibbonController(Me))
                SetRibbonManager(Me, Nothing)
            End If

            _frameConfiguration = Nothing
            AssignProgressManager(Me, Nothing)
            _frameHandler = Nothing

            If _builtInFunctions IsNot Nothing Then

                ' Released first and then set to Nothing, so the release cannot run twice.
                ReleaseBuiltInFunctions(_builtInFunctions)
                _builtInFunctions = Nothing
            End If

            ' The component is disposed last, after every frame reference has been cleared.
            DisposeComponent(Me)
        End If

    End Sub

#End Region

End Class
End Namespace
