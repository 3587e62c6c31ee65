' Routes each ribbon command on the docking form to its action: opening, saving, importing and
' exporting cubes, activating model views, running tools, loading workspaces and opening floating
' palettes. One handler branches on the command's context, and then on its tab key for application
' and built-in tools. It hands most of the work to BuiltInFunctions, ModelPlayer, CubePlayer and
' the workspace manager. File opens go through OpenCubeFromFile, which shows failures only when
' not silent. Floating palettes come from the module loader and get any stored default module
' configuration before the workspace manager adds them.
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.AppStyling.Runtime
Imports Infragistics.Win.UltraWinTabControl
Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.BuiltIn.Palettes
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Components
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Desktop.Common.Components
Imports Belritro.Simplebim.Developer.Desktop.Common.Modules
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Belritro.Simplebim.Developer.Desktop.Frame
    Partial Public Class DockFrame
        Inherits Form

#Region "Fields"

        Private myFrameConfiguration As FrameConfiguration

#End Region

#Region "Events"

#End Region

#Region "UI interaction"

        ''' <summary>
        ''' Runs once per ribbon command. The event's context picks the branch, and its ribbon id,
        ''' tab key, tag, title and description carry the command's arguments, which each branch
        ''' reads in its own way.
        ''' </summary>
        Private Sub DoRibbonToolClick(sender As LateBoundHelpers, e As RibbonTabContextEventArgs) Handles _ribbonManager.CommandExecuted
            Select Case e.GetContext
                Case RibbonContext.Canvas
                    ' Canvas commands open the palette whose guid is the ribbon id, the same as
                    ' the Palette context further down.
                    Me.AddFloatingPalette(e.GetRibbonId)
                Case RibbonContext.ContextTool
                    ' The tool belongs to the context tab of a palette or model view, which runs it.
                    If e.GetTab IsNot Nothing Then
                        e.GetTab.RibbonToolClick(e.GetTabKey)
                    End If
                Case RibbonContext.ModelView
                    ' Reuses the first instance of this model view already open on the active
                    ' model, so repeated clicks do not add duplicate views. If none is open, a new
                    ' instance is added. Either way the chosen instance is then activated.
                    Dim instanceGuids As List(Of Guid) = Me.CubePlayer.GetModelViewInstanceGuids(Me.ModelPlayer.ActiveModel, e.GetRibbonId)
                    Dim instanceGuid As Guid
                    If instanceGuids.Count <> 0 Then
                        instanceGuid = instanceGuids(0)
                    Else
                        instanceGuid = Me.CubePlayer.AddModelView(e.GetRibbonId, Me.ModelPlayer.ActiveModel).InstanceGuid
                    End If
                    Me.ModelPlayer.ActivateModelView(instanceGuid)
                Case RibbonContext.Tool
                    Me.ModelPlayer.RunTool(e.GetRibbonId, True, Me)
                Case RibbonContext.ApplicationTool
                    Select Case e.GetTabKey
                        Case "QuickOpen"
                            Me.ShowQuickOpen()
                        Case Else
                            ' Only QuickOpen is handled here; every other application tool key is
                            ' raised to subscribers along with its description and tag.
                            RaiseEvent RibbonToolClick(Me, New ApplicationToolClickEventArgs(e.GetTabKey, e.GetDescription, e.GetTag))
                    End Select
                Case RibbonContext.Cubifier
                    ' An id that is not among the configured DravaRexequences does nothing and
                    ' shows no message. The empty file name is passed on, as in the Import case.
                    If Me.Configuration.DravaRexequences.Contains(e.GetRibbonId) Then
                        Dim dravaRexequence As DravaRexequence = Me.Configuration.DravaRexequences(e.GetRibbonId)
                        Me.BuiltInFunctions.ImportModelFromFile(String.Empty, dravaRexequence, Me.Configuration.DefaultModelViewGuid)
                    End If
                Case RibbonContext.BuiltInTool
                    Dim builtInToolName As String = e.GetTabKey
                    Select Case builtInToolName
                        Case "DawnOfTheCube"
                            Me.CreateNewCube()
                        Case "Open"
                            Me.OpenCubeFromFile(False)
                        Case "SaveCube"
                            ' Saves to the current cube file when a name is known. Otherwise it
                            ' uses the parameterless overload, which is the same call SaveCubeAs
                            ' makes.
                            If Not String.IsNullOrEmpty(Me.CubeFileName) Then
                                Me.BuiltInFunctions.SaveCubeToFile(Me.CubeFileName)
                            Else
                                Me.BuiltInFunctions.SaveCubeToFile()
                            End If
                        Case "OpenCube"
                            ' The tag holds the file path. Its existence is checked first, so a
                            ' missing file gives a file-not-found warning instead of an open
                            ' attempt.
                            Dim cubeFileName As String = e.GetTag.ToString()
                            If New FileInfo(cubeFileName).Exists Then
                                Me.OpenCubeFromFile(cubeFileName, False)
                            Else
                                Messages.ShowWarning(My.Resources.FileNotFoundTitle, String.Format(My.Resources.FileNotFoundMessage, cubeFileName), Me)
                            End If
                        Case "Import"
                            Me.BuiltInFunctions.ImportModelFromFile(String.Empty, Me.Configuration.DravaRexequences.DefaultDravaRexequence, Me.Configuration.DefaultModelViewGuid)
                        Case "OpenBlueprint"
                            Dim cubeFileName As String = e.GetTag.ToString()
                            If New FileInfo(cubeFileName).Exists Then
                                ' For blueprints the tag holds the file path and the title holds
                                ' the guid of the DravaRexequence to import with. A title that is
                                ' not a valid guid makes the Guid constructor throw.
                                If Me.Configuration.DravaRexequences.Contains(New Guid(e.GetTitle)) Then
                                    Dim dravaRexequence As DravaRexequence = Me.Configuration.DravaRexequences(New Guid(e.GetTitle))
                                    Me.BuiltInFunctions.ImportModelFromFile(cubeFileName, dravaRexequence, Me.Configuration.DefaultModelViewGuid)
                                Else
                                    Messages.ShowWarning(My.Resources.CubifierNotFoundTitle, My.Resources.CubifierNotFoundMessage, Me)
                                    Trace.WriteLine("Cubifier not found: " & e.GetTitle)
                                End If
                            Else
                                Messages.ShowWarning(My.Resources.FileNotFoundTitle, String.Format(My.Resources.FileNotFoundMessage, cubeFileName), Me)
                            End If
                        Case "Export"
                            Dim result As OperationResultInfo = Me.BuiltInFunctions.ExportModelToFile(Me.ModelPlayer.ActiveModelView.ModelView, String.Empty, Me.Configuration.DedravaRexequences.DefaultDedravaRexequence)
                            ' Only failures are reported. When there is an exception, the user may
                            ' choose to copy its message and stack trace to the clipboard; without
                            ' one, a generic error is shown.
                            If result.Result = OperationResult.Failed Then
                                If result.Exception IsNot Nothing Then
                                    If Messages.ShowYesNoQuestion(My.Resources.ExportFailedTitle, String.Format(My.Resources.ExportFailedQuestion, result.Exception.Message, Environment.NewLine), Me) = DialogResult.Yes Then
                                        Clipboard.SetText("Export failed: " & result.Exception.Message & Environment.NewLine & result.Exception.StackTrace)
                                    End If
                                Else
                                    Messages.ShowError(My.Resources.ExportFailedTitle, My.Resources.ExportFailedMessage, Me)
                                End If
                            End If
                        Case "SaveCubeAs"
                            Me.BuiltInFunctions.SaveCubeToFile()
                        Case "QuickOpenCube"
                            Me.ShowQuickOpen()
                        Case "ApplicationStyle"
                            Call New AppStylistRuntime().ShowRuntimeApplicationStyleEditor(Me, My.Resources.StyleEditorTitle)
                    End Select
                Case RibbonContext.Workspace
                    Me._workspaceManager.LoadWorkspace(e.GetRibbonId, Nothing)
                Case RibbonContext.Palette
                    Me.AddFloatingPalette(e.GetRibbonId)
                Case RibbonContext.Decubifier
                    ' Same lookup as the Cubifier branch, but against DedravaRexequences. Unlike
                    ' the Export case, the result of this export is not checked.
                    If Me.Configuration.DedravaRexequences.Contains(e.GetRibbonId) Then
                        Dim dedravaRexequence As DedravaRexequence = Me.Configuration.DedravaRexequences(e.GetRibbonId)
                        Me.BuiltInFunctions.ExportModelToFile(Me.ModelPlayer.ActiveModelView.ModelView, String.Empty, dedravaRexequence)
                    End If
                Case RibbonContext.Layer

            End Select
        End Sub

        ''' <summary>
        ''' Delegates with an empty path, which makes the other overload call BuiltInFunctions'
        ''' parameterless open.
        ''' </summary>
        Public Sub OpenCubeFromFile(Optional silent As Boolean = True)
            Me.OpenCubeFromFile(String.Empty, silent)
        End Sub

        ''' <summary>
        ''' Silent defaults to True, so callers must pass False to see an error dialog on failure.
        ''' The ribbon Open and OpenCube commands both pass False.
        ''' </summary>
        Public Sub OpenCubeFromFile(file As String, Optional silent As Boolean = True)
            Dim result As OperationResultInfo
            If String.IsNullOrEmpty(file) Then
                result = Me.BuiltInFunctions.OpenCubeFromFile()
            Else
                result = Me.BuiltInFunctions.OpenCubeFromFile(file)
            End If
            If silent = False Then
                If result.Result = OperationResult.Failed Then
                    Messages.ShowError(My.Resources.OpenCubeFailedTitle, result.Message, Me)
                End If
            End If
        End Sub

#End Region

#Region "Layout guid"

        Public Function SelectRibbonTab(key As String) As Boolean
            Return Me._ribbonManager.TryRemoveTab(key)
        End Function

#End Region

#Region "Floating palette windows"

        ''' <summary>
        ''' Looks up a stored default configuration by the palette's guid and applies it onto the
        ''' palette's own configuration through Override. Palettes that do not implement
        ''' IWithModuleConfiguration, or that have no stored default, are left unchanged.
        ''' </summary>
        Friend Sub EnsureDefaultModuleConfiguration(palette As IPaletteModule)
            Dim defaultModuleConfiguration As Belritro.Simplebim.Developer.Core.ModuleConfiguration = Nothing
            If TypeOf palette Is IWithModuleConfiguration Then
                With Me.Configuration
                    If .Modules.TryGetDefaultModuleConfiguration(palette.Guid, defaultModuleConfiguration) Then
                        DirectCast(palette, IWithModuleConfiguration).Configuration.Override(defaultModuleConfiguration)
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Returns False without touching the workspace when the loader has no palette for the
        ''' guid. The default configuration is applied before the palette is added, so it opens with
        ''' those settings.
        ''' </summary>
        Public Function AddFloatingPalette(guid As Guid) As Boolean
            Dim palette As IPaletteModule = Me.ModuleLoader.GetPalette(guid, Me.ModelPlayer)
            If palette Is Nothing Then
                Return False
            Else
                Me.EnsureDefaultModuleConfiguration(palette)
                Me._workspaceManager.AddFloatingPalette(palette)
                Return True
            End If
        End Function

#End Region


    End Class
End Namespace
