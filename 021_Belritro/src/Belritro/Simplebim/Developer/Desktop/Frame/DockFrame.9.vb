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
        ''' Dispatches a ribbon click on its context. In the Cubifier and Decubifier contexts, a
        ''' tool GUID that is not in the frame configuration is ignored without any message.
        ''' </summary>
        Private Sub DoRibbonToolClick(sender As IWithRibbonConfiguration, e As RibbonClickEventArgs)
            Select Case e.Context
                Case RibbonContext.Canvas
                    Dim palette As IPaletteModule = Nothing
                    Me.PaletteDockPane.ActivatePalette(e.ToolGuid, True, palette)
                Case RibbonContext.ContextTool
                    If e.IsModuleTool Then
                        e.Module.ExecuteTool(e.ToolSource, e.ToolName)
                    ElseIf e.IsPaletteTool Then
                        e.Palette.ExecuteTool(e.ToolName)
                    End If
                Case RibbonContext.ModelView
                    ' The first existing instance of this model view is reused, so repeated clicks
                    ' show the same instance. A new one is created only when the model has none.
                    Dim instanceGuids As List(Of Guid) = Me.CubePlayer.GetModelViewInstanceGuids(Me.ModelPlayer.Model, e.ToolGuid)
                    Dim instanceGuid As Guid
                    If instanceGuids.Count <> 0 Then
                        instanceGuid = instanceGuids(0)
                    Else
                        instanceGuid = Me.CubePlayer.CreateModelViewInstance(e.ToolGuid, Me.ModelPlayer.Model).Guid
                    End If
                    Me.ModelPlayer.ShowModelViewInstance(instanceGuid)
                Case RibbonContext.Tool
                    Me.ModelPlayer.ActivateTool(e.ToolGuid, True, Me)
                Case RibbonContext.ApplicationTool
                    Select Case e.ToolName
                        Case "QuickOpen"
                            Me.ShowQuickOpen()
                        Case Else
                            ' QuickOpen is handled here. Every other application tool goes to
                            ' RibbonToolClick subscribers with its name, caption and tag.
                            RaiseEvent RibbonToolClick(Me, New ApplicationToolClickEventArgs(e.ToolName, e.ToolCaption, e.Tag))
                    End Select
                Case RibbonContext.Cubifier
                    If Me.myFrameConfiguration.Dravarex.Contains(e.ToolGuid) Then
                        Dim dravaRexequence As DravaRexequence = Me.myFrameConfiguration.Dravarex(e.ToolGuid)
                        Me.BuiltInFunctions.Cubify(String.Empty, dravaRexequence, Me.Configuration.ExchangeOptions)
                    End If
                Case RibbonContext.BuiltInTool
                    Dim builtInToolName As String = e.ToolName
                    Select Case builtInToolName
                        Case "DawnOfTheCube"
                            Me.CreateNewCube()
                        Case "Open"
                            Me.OpenCubeFromFile(False)
                        Case "SaveCube"
                            ' With a current cube file the cube is saved back to it. Otherwise the
                            ' parameterless SaveCube overload is used.
                            If Me.Configuration.CurrentCubeFile IsNot Nothing Then
                                Me.BuiltInFunctions.SaveCube(Me.Configuration.CurrentCubeFile)
                            Else
                                Me.BuiltInFunctions.SaveCube()
                            End If
                        Case "OpenCube"
                            ' The tag must hold the cube file path. A tag of Nothing throws
                            ' NullReferenceException here.
                            Dim cubeFileName As String = e.Tag.ToString()
                            ' Existence is checked first, so a missing file gives a warning that
                            ' names the path.
                            If New FileInfo(cubeFileName).Exists Then
                                ' Not silent, so a failed open is shown to the user.
                                Me.OpenCubeFromFile(cubeFileName, False)
                            Else
                                Messages.ShowWarning(My.Resources.FileNotFoundTitle, String.Format(My.Resources.FileNotFoundMessage, cubeFileName), Me)
                            End If
                        Case "ShowConnections"
                            Me.BuiltInFunctions.ShowConnections(Me.GetSelectedElementGuids())
                        Case "TogglePointInspector"
                            Me.BuiltInFunctions.TogglePointInspector()
                        Case "PointInspector"
                            Me.BuiltInFunctions.CreatePointInspector(My.Resources.PointInspectorLayerName, Me.Configuration.ExchangeOptions)
                        Case "Import"
                            Me.BuiltInFunctions.Cubify(String.Empty, Me.Configuration.Dravarex.DefaultSequence, Me.Configuration.ExchangeOptions)
                        Case "OpenBlueprint"
                            Dim cubeFileName As String = e.Tag.ToString()
                            If New FileInfo(cubeFileName).Exists Then
                                ' ToolParameter must be a GUID string. Otherwise the Guid
                                ' constructor throws before any warning is shown.
                                If Me.Configuration.Dravarex.Contains(New Guid(e.ToolParameter)) Then
                                    Dim dravaRexequence As DravaRexequence = Me.Configuration.Dravarex(New Guid(e.ToolParameter))
                                    Me.BuiltInFunctions.Cubify(cubeFileName, dravaRexequence, Me.Configuration.ExchangeOptions)
                                Else
                                    Messages.ShowWarning(My.Resources.CubifierNotFoundTitle, My.Resources.CubifierNotFoundMessage, Me)
                                    ' The unknown converter id is traced as well as shown, to help
                                    ' diagnosis.
                                    Trace.WriteLine("Cubifier not found: " & e.ToolParameter)
                                End If
                            Else
                                Messages.ShowWarning(My.Resources.FileNotFoundTitle, String.Format(My.Resources.FileNotFoundMessage, cubeFileName), Me)
                            End If
                        Case "Export"
                            ' Exports the current model instance through the default decubifier
                            ' sequence.
                            Dim result As OperationResultInfo = Me.BuiltInFunctions.Decubify(Me.ModelPlayer.ModelInstance.Id, String.Empty, Me.Configuration.Dedravarex.DefaultSequence)
                            If result.Status = OperationStatus.Failed Then
                                If result.Exception IsNot Nothing Then
                                    ' The format gets the exception message as {0} and a line
                                    ' break as {1}. Answering Yes copies the message and stack
                                    ' trace to the clipboard.
                                    If Messages.ShowYesNoQuestion(My.Resources.ExportFailedTitle, String.Format(My.Resources.ExportFailedQuestion, result.Exception.Message, Environment.NewLine), Me) = DialogResult.Yes Then
                                        Clipboard.SetText("Export failed: " & result.Exception.Message & Environment.NewLine & result.Exception.StackTrace)
                                    End If
                                Else
                                    ' A failure without an exception gets only a generic error
                                    ' message.
                                    Messages.ShowError(My.Resources.ExportFailedTitle, My.Resources.ExportFailedMessage, Me)
                                End If
                            End If
                        Case "SaveCubeAs"
                            Me.BuiltInFunctions.SaveCubeAs()
                        Case "QuickOpenCube"
                            Me.ShowQuickOpen()
                        Case "ApplicationStyle"
                            ' A new style editor runtime is created on every click.
                            Call New AppStylistRuntime().ShowRuntimeApplicationStyleEditor(Me, My.Resources.StyleEditorTitle)
                    End Select
                Case RibbonContext.Workspace
                    Me.PaletteDockPane.LoadWorkspace(e.ToolGuid, Nothing)
                Case RibbonContext.Palette
                    Me.AddFloatingPalette(e.ToolGuid)
                Case RibbonContext.Decubifier
                    If Me.myFrameConfiguration.Dedravarex.Contains(e.ToolGuid) Then
                        Dim dedravaRexequence As DedravaRexequence = Me.myFrameConfiguration.Dedravarex(e.ToolGuid)
                        Me.BuiltInFunctions.Decubify(Me.ModelPlayer.ModelInstance.Id, String.Empty, dedravaRexequence)
                    End If
                Case RibbonContext.Layer

            End Select
        End Sub

        ''' <summary>
        ''' An empty path makes the other overload call OpenCube without a file.
        ''' </summary>
        Public Sub OpenCubeFromFile(Optional silent As Boolean = True)
            Me.OpenCubeFromFile(String.Empty, silent)
        End Sub

        ''' <summary>
        ''' Opens a cube from a path, or without one when file is Nothing or empty. Failures are
        ''' reported only when silent is False. The result is not returned, so callers cannot tell
        ''' success from failure.
        ''' </summary>
        Public Sub OpenCubeFromFile(file As String, Optional silent As Boolean = True)
            Dim result As OperationResultInfo
            If String.IsNullOrEmpty(file) Then
                result = Me.BuiltInFunctions.OpenCube()
            Else
                result = Me.BuiltInFunctions.OpenCube(file)
            End If
            If silent = False Then
                If result.Status = OperationStatus.Failed Then
                    Messages.ShowError(My.Resources.OpenCubeFailedTitle, result.Message, Me)
                End If
            End If
        End Sub

#End Region

#Region "Layout guid"

        Public Function SelectRibbonTab(key As String) As Boolean
            Return Me.Ribbon.SelectTab(key)
        End Function

#End Region

#Region "Floating palette windows"

        ''' <summary>
        ''' Only palettes that implement IWithModuleConfiguration receive defaults. When no default
        ''' exists for palette.Identity, the palette's configuration is left unchanged.
        ''' </summary>
        Friend Sub EnsureDefaultModuleConfiguration(palette As IPaletteModule)
            Dim defaultModuleConfiguration As Belritro.Simplebim.Developer.Core.ModuleConfiguration = Nothing
            If TypeOf palette Is IWithModuleConfiguration Then
                With Me.Configuration
                    If .ModuleConfiguration.TryGetDefaultModuleConfiguration(palette.Identity, defaultModuleConfiguration) Then
                        defaultModuleConfiguration.CopyTo(DirectCast(palette, IWithModuleConfiguration).ModuleConfiguration)
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Returns False when the module loader yields no palette. Defaults are applied before the
        ''' palette is placed in the dock pane.
        ''' </summary>
        Public Function AddFloatingPalette(guid As Guid) As Boolean
            Dim palette As IPaletteModule = Me.ModuleLoader.LoadModule(guid, Me.ModelPlayer)
            If palette Is Nothing Then
                Return False
            Else
                Me.EnsureDefaultModuleConfiguration(palette)
                Me.PaletteDockPane.EnsureFloatingPalette(palette)
                Return True
            End If
        End Function

#End Region

#Region "Ribbon images"

        ''' <summary>
        ''' Returns Nothing when the image is not a Bitmap, for example a Metafile. This also
        ''' applies when the default itself is not a Bitmap.
        ''' </summary>
        Public Function GetRibbonBitmap(key As String, size As RibbonButtonSize, [default] As Image) As Bitmap
            Dim ribbonImage As Image = Me.RibbonImages.GetImage(key, size, [default])
            If TypeOf ribbonImage Is Bitmap Then
                Return DirectCast(ribbonImage, Bitmap)
            Else
                Return Nothing
            End If
        End Function

#End Region

    End Class
End Namespace
