#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Licensing
Imports Belritro.Simplebim.Developer.Desktop.Common
Imports Belritro.Simplebim.Developer.Desktop.Common.Styling
Imports Belritro.Simplebim.Developer.Desktop.Frame.Core
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Infragistics.Win
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.UltraWinStatusBar

#End Region ' Imports

Namespace Belritro.Simplebim.Developer.Desktop.Frame

Partial Public Class DockFrame
    Inherits Form

#Region "Members"

    ''' <summary>
    ''' The application frame.
    ''' </summary>
    Private mApplicationFrame As ApplicationFrame

    ''' <summary>
    ''' The desktop module loader.
    ''' </summary>
    Private mModuleLoader As ModuleLoader

    ''' <summary>
    ''' The configuration.
    ''' </summary>
    Private mConfiguration As FrameConfiguration

    ''' <summary>
    ''' The built-in functions.
    ''' </summary>
    Private mBuiltInFunctions As BuiltInFunctions

    ''' <summary>
    ''' The installed desktop addons.
    ''' </summary>
    Private mInstalledAddons As List(Of IDesktopAddonModule)

#End Region ' Members

#Region "Events"

#End Region ' Events

#Region "Events handling"

    ''' <summary>
    ''' Handles the Load event of the DockFrame.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub DockFrame_Load(sender As System.Object, e As System.EventArgs)
        Dim styleLibraryName As String

        Me.UseWaitCursor = True

        Me.mInstalledAddons = New List(Of IDesktopAddonModule)()

        ' Add-ons are initialized here, before styling and before LoadAddons further down. Each
        ' instance must implement IDesktopAddonModule, or the cast throws and loading stops.
        For Each info As ModuleInfo In Me.ModuleLoader.DesktopAddonInfoCollection(False)
            Dim m As IDesktopAddonModule = CType(info.Instance, IDesktopAddonModule)
            m.Initialize()
            Me.mInstalledAddons.Add(m)
        Next

        If Me.Configuration.ApplicationStyling.UseApplicationStyling Then
            ' With no named libraries, a single library is loaded. A load failure, here or per
            ' library below, is only traced, and loading continues.
            If Me.Configuration.ApplicationStyling.MultipleStyleLibraries.Count = 0 Then
                Try
                    StyleManager.Load(Me.Configuration.ApplicationStyling.StyleLibrary)
                    Trace.TraceInformation("" & Me.Configuration.ApplicationStyling.StyleLibrary)
                Catch ex As Exception
                    Trace.TraceError("" & Me.Configuration.ApplicationStyling.StyleLibrary)
                End Try
            Else
                For Each s As StyleLibraryInfo In Me.Configuration.ApplicationStyling.MultipleStyleLibraries
                    Try
                        StyleManager.Load(s.Path, True, s.Name)
                        Trace.TraceInformation("" & s.Path)
                    Catch ex As Exception
                        Trace.TraceError("" & s.Path)
                    End Try
                Next

                ' The default and docking library names are applied only when several named
                ' libraries are configured.
                styleLibraryName = Me.Configuration.ApplicationStyling.FrameStyle
                If Not String.IsNullOrEmpty(styleLibraryName) Then
                    Me.menuPrincipal.StyleLibraryName = styleLibraryName
                    Me.TabManager.StyleLibraryName = styleLibraryName
                    Me.innerStatusBar.StyleLibraryName = styleLibraryName
                End If

                styleLibraryName = Me.Configuration.ApplicationStyling.WorkspaceStyle
                If Not String.IsNullOrEmpty(styleLibraryName) Then
                    Me.DockManager.StyleLibraryName = styleLibraryName
                End If
            End If
        End If

        If Me.Configuration.ApplicationIcon IsNot Nothing Then
            Me.Icon = Me.Configuration.ApplicationIcon
        End If

        ' Default leaves the current color table untouched. Simplebim applies the default style
        ' library and base color even when styling is disabled.
        Select Case Me.Configuration.ApplicationStyling.ColorScheme
            Case ColorScheme.Default
            Case ColorScheme.Black
                Office2007ColorTable.ColorScheme = Office2007ColorScheme.Black
            Case ColorScheme.Silver
                Office2007ColorTable.ColorScheme = Office2007ColorScheme.Silver
            Case ColorScheme.Simplebim
                Office2007ColorTable.ColorScheme = Office2007ColorScheme.Black
                StyleLibraryHelper.ApplyStyleLibrary(Me.Configuration.ApplicationStyling.FrameStyle)
                StyleLibraryHelper.SetBaseColor(Color.FromArgb(75, 118, 87))
        End Select

        If Me.Configuration.Ribbon.ApplicationMenu.ButtonImage IsNot Nothing Then
            Me.menuPrincipal.Ribbon.ApplicationMenuButtonImage = Me.Configuration.Ribbon.ApplicationMenu.ButtonImage
        End If

        ' A value of -1 or lower keeps the dock manager's own delay. Zero is applied.
        If Me.Configuration.AutoHideDelay > -1 Then
            Me.DockManager.AutoHideDelay = Me.Configuration.AutoHideDelay
        End If

        Select Case ApplicationLicense.Current.LicenseType
            Case LicenseType.Evaluation
                Me.innerStatusBar.Panels("").Text = My.Resources.EvaluationLicense
            Case LicenseType.Academic
                Me.innerStatusBar.Panels("").Text = My.Resources.AcademicLicense
            Case LicenseType.Commercial
                Me.innerStatusBar.Panels("").Visible = False
            Case LicenseType.Trial
                Me.innerStatusBar.Panels("").Text = My.Resources.TrialLicense
            Case LicenseType.Partner
                Me.innerStatusBar.Panels("").Text = My.Resources.PartnerLicense
            ' Commercial and any unlisted license type hide the license panel.
            Case Else
                Me.innerStatusBar.Panels("").Visible = False
        End Select

        Me.mBuiltInFunctions.Initialize(Me.mConfiguration.BuiltInMenuItems, Me.mConfiguration.BuiltInToolbarItems)
        Me.ModelPlayer.SetCalculationConfiguration(Me.Configuration.ModelStandards)

        Me.LoadViewers()
        Me.LoadPlayers()
        Me.LoadAddons()

        ' Each unit and decimal count is copied one by one into the shared runtime settings, so a
        ' new setting must also be copied here.
        RuntimeSettings.Current.LengthUnit = Me.Configuration.RuntimeSettings.LengthUnit
        RuntimeSettings.Current.AreaUnit = Me.Configuration.RuntimeSettings.AreaUnit
        RuntimeSettings.Current.VolumeUnit = Me.Configuration.RuntimeSettings.VolumeUnit
        RuntimeSettings.Current.AngleUnit = Me.Configuration.RuntimeSettings.AngleUnit
        RuntimeSettings.Current.MassUnit = Me.Configuration.RuntimeSettings.MassUnit
        RuntimeSettings.Current.LengthDecimals = Me.Configuration.RuntimeSettings.LengthDecimals
        RuntimeSettings.Current.AreaDecimals = Me.Configuration.RuntimeSettings.AreaDecimals
        RuntimeSettings.Current.VolumeDecimals = Me.Configuration.RuntimeSettings.VolumeDecimals
        RuntimeSettings.Current.AngleDecimals = Me.Configuration.RuntimeSettings.AngleDecimals
        RuntimeSettings.Current.MassDecimals = Me.Configuration.RuntimeSettings.MassDecimals

        Me.ToolsFactory = New Toolbar.RibbonToolsFactory(Me, Me.ToolbarsManager, Me.Configuration, Me.mModuleLoader, ImageCustomizer.GetImageCustomizer(Me.ImageLibraryName))
        Me.PaneFactory = New Docking.DockPaneFactory(Me, Me.DockManager, Me.GetDockingLayout())

        Me.mApplicationFrame.Initialize()

        ' Raised before the workspace is added to the form's controls and before the cube
        ' configuration is set.
        RaiseEvent ApplicationWorkspaceLoaded(Me.Configuration, New EventArgs())

        Me.Controls.Add(Me.ApplicationWorkspace)
        Me.Cube.CubeConfiguration = Me.mConfiguration.CubeConfiguration
        ' Moves the workspace to the front of the z-order, ahead of controls added earlier.
        Me.ApplicationWorkspace.BringToFront()

        Me.CreateRibbon(String.Empty)
        Me.CreateQuickAccessToolbar(String.Empty)
        Me.CustomizeStatusBar()

        Dim cubePanel As UltraStatusPanel = Me.innerStatusBar.Panels("")
        cubePanel.Visible = Me.Configuration.StatusBar.ShowCubeInfo
        ' A hidden panel is also fixed at zero width so it takes no space in the status bar.
        If Not Me.Configuration.StatusBar.ShowCubeInfo Then
            cubePanel.SizingMode = PanelSizingMode.Fixed
            cubePanel.Width = 0
        End If
        cubePanel = Nothing

        Dim modelPanel As UltraStatusPanel = Me.innerStatusBar.Panels("")
        modelPanel.Visible = Me.Configuration.StatusBar.ShowModelInfo
        If Not Me.Configuration.StatusBar.ShowModelInfo Then
            modelPanel.SizingMode = PanelSizingMode.Fixed
            modelPanel.Width = 0
        End If
        modelPanel = Nothing

        Me.AddStatusBarTool("", Me.Configuration.StatusBar.ProgressTool)
        Me.AddStatusBarTool("", Me.Configuration.StatusBar.MessageTool)
        Me.AddStatusBarTool("", Me.Configuration.StatusBar.CoordinateTool)

        ' Handlers run after the ribbon, quick access toolbar and status bar are built, while the
        ' wait cursor is still shown.
        RaiseEvent FrameLoaded(Me, New EventArgs())

        Me.UseWaitCursor = False

        ' Minimizing happens only after loading finishes and before any cube or model is opened.
        If Me.Configuration.MinimizeAtStartup Then
            Me.WindowState = FormWindowState.Minimized
        End If

        ' Lets pending window messages, such as painting and the minimize above, be handled before
        ' a cube or model is opened, so the frame is drawn before that work starts.
        Application.DoEvents()

        Me.SetFrameTitle()
        Me.StartPage.Show()

        If Not String.IsNullOrEmpty(Me.Configuration.StartupOpenFile) Then
            Me.OpenCubeFromFile(Me.Configuration.StartupOpenFile, True)
            ' A configured cube file takes precedence: when one is set, the model file is never
            ' opened.
            Return
        End If

        If Not String.IsNullOrEmpty(Me.Configuration.StartupImportFile) Then
            Me.BuiltInFunctions.OpenModel(Me.Configuration.StartupImportFile, Me.Configuration.DravaRexequences(Me.Configuration.StartupDravaRexequenceGuid), Me.Configuration.ModelStandards)
        End If
    End Sub

#End Region ' Events handling

End Class

End Namespace
