' Sets up the dock frame when its form loads, turning the configuration into the frame's visible
' state. Each desktop addon is started first, and then styling, icon, color scheme, ribbon image,
' splitter width, license label and user units are applied. The ribbon helper is built before the
' workspace broker that takes it, and the workspace is created before ApplicationWorkspaceLoaded
' is raised. The broker is handed to the model player after that event. Once the status bar is set
' up and FrameLoaded is raised, either a startup file is opened or a startup model is imported.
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
    Private Sub DockFrame_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Dim styleLibraryName As String

        ' The wait cursor stays on through addon startup and frame setup, and is cleared just
        ' before the optional minimize and startup file work.
        Me.UseWaitCursor = True

        ' The list is rebuilt on every load and keeps the started addons in the order the loader
        ' returns them.
        Me.mInstalledAddons = New List(Of IDesktopAddonModule)()

        For Each info As ModuleInfo In Me.ModuleLoader.DesktopAddonInfoCollection(False)
            ' CType throws if the instance does not implement IDesktopAddonModule, and an addon is
            ' added only after its ApplicationStartup has returned.
            Dim m As IDesktopAddonModule = CType(info.GetInstance(), IDesktopAddonModule)
            m.ApplicationStartup()
            Me.mInstalledAddons.Add(m)
        Next

        If Me.Configuration.ApplicationStyling.UseApplicationStyling Then
            ' With no multiple libraries set, a single style library is loaded, and a failure is
            ' traced rather than rethrown, so loading continues unstyled.
            If Me.Configuration.ApplicationStyling.MultipleStyleLibraries.Count = 0 Then
                Try
                    StyleManager.Load(Me.Configuration.ApplicationStyling.StyleLibrary)
                    Trace.TraceInformation("" & Me.Configuration.ApplicationStyling.StyleLibrary)
                Catch ex As Exception
                    Trace.TraceError("" & Me.Configuration.ApplicationStyling.StyleLibrary)
                End Try
            Else
                ' Each library is loaded under its own name, and one failed library does not stop
                ' the rest from loading.
                For Each s As StyleLibraryInfo In Me.Configuration.ApplicationStyling.MultipleStyleLibraries
                    Try
                        StyleManager.Load(s.Path, True, s.Name)
                        Trace.TraceInformation("" & s.Path)
                    Catch ex As Exception
                        Trace.TraceError("" & s.Path)
                    End Try
                Next

                ' Frame and workspace style names are applied only in this multiple-library
                ' branch; a null or empty name leaves that control's current style.
                styleLibraryName = Me.Configuration.ApplicationStyling.FrameStyle
                If Not String.IsNullOrEmpty(styleLibraryName) Then
                    Me.menuPrincipal.StyleLibraryName = styleLibraryName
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

        ' Default leaves the color table as it is, while Simplebim starts from the Black scheme
        ' with a custom base color of red 75, green 118, blue 87.
        Select Case Me.Configuration.ApplicationStyling.ColorScheme
            Case ColorScheme.Default
            Case ColorScheme.Black
                Office2007ColorTable.ColorScheme = Office2007ColorScheme.Black
            Case ColorScheme.Silver
                Office2007ColorTable.ColorScheme = Office2007ColorScheme.Silver
            Case ColorScheme.Simplebim
                Office2007ColorTable.ColorScheme = Office2007ColorScheme.Black
                Office2007ColorTable.CustomColorSchemeBaseColor = Color.FromArgb(75, 118, 87)
        End Select

        If Me.Configuration.Ribbon.ApplicationMenu.Image IsNot Nothing Then
            Me.menuPrincipal.Ribbon.ApplicationMenuButtonImage = Me.Configuration.Ribbon.ApplicationMenu.Image
        End If

        ' A value of -1 or lower keeps the dock manager's own splitter width. Zero is applied.
        If Me.Configuration.SplitterBarWidth > -1 Then
            Me.DockManager.SplitterBarWidth = Me.Configuration.SplitterBarWidth
        End If

        ' The statusPanel11 panel shows a license label for Evaluation, Academic, PreRelease and
        ' Developer, and is hidden for Commercial and for any other license type.
        Select Case ApplicationLicense.LicenseType
            Case LicenseType.Evaluation
                Me.innerStatusBar.Panels("statusPanel11").Text = My.Resources.EvaluationLicense
            Case LicenseType.Academic
                Me.innerStatusBar.Panels("statusPanel11").Text = My.Resources.AcademicLicense
            Case LicenseType.Commercial
                Me.innerStatusBar.Panels("statusPanel11").Visible = False
            Case LicenseType.PreRelease
                Me.innerStatusBar.Panels("statusPanel11").Text = My.Resources.TrialLicense
            Case LicenseType.Developer
                Me.innerStatusBar.Panels("statusPanel11").Text = My.Resources.PartnerLicense
            Case Else
                Me.innerStatusBar.Panels("statusPanel11").Visible = False
        End Select

        ' The default model view is set on the player before the workspace is created.
        Me.ModelPlayer.CurrentModelViewGuid = Me.Configuration.DefaultModelViewGuid

        ' Each unit is copied one by one into the shared unit utility, so a new setting must also
        ' be copied here.
        UnitUtility.UserLengthUnit = Me.Configuration.UserUnits.LenghtUnit
        UnitUtility.UserAreaUnit = Me.Configuration.UserUnits.AreaUnit
        UnitUtility.UserVolumeUnit = Me.Configuration.UserUnits.VolumeUnit
        UnitUtility.UserAngleUnit = Me.Configuration.UserUnits.AngleUnit
        UnitUtility.UserMassUnit = Me.Configuration.UserUnits.MassUnit
        UnitUtility.UserTemperatureUnit = Me.Configuration.UserUnits.TemperatureUnit
        UnitUtility.UserTimeUnit = Me.Configuration.UserUnits.TimeUnit
        UnitUtility.UserPowerUnit = Me.Configuration.UserUnits.PowerUnit
        UnitUtility.UserThermalTransmittanceUnit = Me.Configuration.UserUnits.ThermalTransmittanceUnit
        UnitUtility.UserVolumetricFlowRateUnit = Me.Configuration.UserUnits.VolumetricFlowrateUnit

        ' The ribbon helper must exist first because the workspace broker below is constructed
        ' with it.
        _ribbonManager = New LateBoundHelpers(Me, Me.menuPrincipal, Me.Configuration, Me.ModuleLoader)
        _workspaceManager = New PaletteInstanceBroker(Me, Me.dockManager, _ribbonManager)

        ' The workspace is created only after both helpers exist, so ApplicationWorkspaceLoaded
        ' subscribers see a created workspace.
        Me._frame.CreateworkSpace()

        RaiseEvent ApplicationWorkspaceLoaded(Me.Configuration, New EventArgs())

        Me.ModelPlayer.SetPaletteInstanceBroker(_workspaceManager)
        Me.Cube.ReferenceGeometryStorageType = Me.Configuration.ReferenceGeometryStorageType

        ' A hidden panel is also fixed at zero width so it takes no room, while a shown panel
        ' keeps its designed sizing. Note that statusPanel12 follows ShowModelView and
        ' statusPanel13 follows ShowWorkspace.
        Dim cubePanel As UltraStatusPanel = Me.innerStatusBar.Panels("statusPanel12")
        cubePanel.Visible = Me.Configuration.StatusBar.ShowModelView
        If Not Me.Configuration.StatusBar.ShowModelView Then
            cubePanel.SizingMode = PanelSizingMode.Fixed
            cubePanel.Width = 0
        End If
        cubePanel = Nothing

        Dim modelPanel As UltraStatusPanel = Me.innerStatusBar.Panels("statusPanel13")
        modelPanel.Visible = Me.Configuration.StatusBar.ShowWorkspace
        If Not Me.Configuration.StatusBar.ShowWorkspace Then
            modelPanel.SizingMode = PanelSizingMode.Fixed
            modelPanel.Width = 0
        End If
        modelPanel = Nothing

        ' SetStatusBarPanel fills the three tool panels from the configured tools Tool1 to Tool3.
        Me.SetStatusBarPanel("statusPanel3", Me.Configuration.StatusBar.Tool1)
        Me.SetStatusBarPanel("statusPanel4", Me.Configuration.StatusBar.Tool2)
        Me.SetStatusBarPanel("statusPanel9", Me.Configuration.StatusBar.Tool3)

        ' FrameLoaded is raised once the status bar is fully set, while the wait cursor is still
        ' shown.
        RaiseEvent FrameLoaded(Me, New EventArgs())

        Me.UseWaitCursor = False

        If Me.Configuration.MinimizeAtStartup Then
            Me.WindowState = FormWindowState.Minimized
        End If

        ' DoEvents handles the window messages already queued, such as pending paints, so the
        ' frame can update before the title is set and any startup file is loaded.
        Application.DoEvents()

        Me.SetFrameTitle()

        ' An open file takes precedence, and the Return skips the import, so when both settings
        ' are given only StartupOpenFile is used.
        If Not String.IsNullOrEmpty(Me.Configuration.StartupOpenFile) Then
            Me.OpenCubeFromFile(Me.Configuration.StartupOpenFile, True)
            Return
        End If

        If Not String.IsNullOrEmpty(Me.Configuration.StartupImportFile) Then
            ' The import uses the sequence looked up by StartupDravaRexequenceGuid and the same
            ' default model view guid that was set on the player.
            Me.BuiltInFunctions.ImportModelFromFile(Me.Configuration.StartupImportFile, Me.Configuration.DravaRexequences(Me.Configuration.StartupDravaRexequenceGuid), Me.Configuration.DefaultModelViewGuid)
        End If
    End Sub

#End Region ' Events handling

End Class

End Namespace
