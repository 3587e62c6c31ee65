' Runs the main window's startup sequence in order, reading nearly every setting from the frame
' configuration returned by GetFrameConfiguration(Me). Add-on modules are initialized first, then
' styling, icon, color scheme, ribbon image, splitter width and license panel are applied. Next
' come the baseline cube layer, the workspace initialization calls, the user units, and the ribbon
' and workspace managers. After that the status bar panels and tools are configured,
' ApplicationWorkspaceLoaded and FrameLoaded are raised, and the loading state is cleared. Last,
' the window may be minimized, a timer starts, and at most one startup file is opened or imported.
Imports System.Collections.ObjectModel
Imports Infragistics.Win.AppStyling
Imports Infragistics.Win.AppStyling.Runtime
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Belritro.simplebim.Developer.Desktop.Common
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.Runtime.Extensibility
Imports Belritro.simplebim.Developer.Core.Runtime.Loader
Imports Belritro.simplebim.Developer.Desktop.Common.Forms
Imports Infragistics.Win
Imports Belritro.simplebim.Developer.Core.Licensing
Imports PaletteDocking
Imports App.RibbonState


Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
    Inherits System.Windows.Forms.Form


#Region " Events "


#End Region

#Region " Member "


#End Region

#Region " Methods "

	Private Sub HandleFormLoad(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim styleSetName As String
		Dim modelViewPanel As UltraStatusPanel
		Dim workspacePanel As UltraStatusPanel

		' The loading flag stays True through every setup step and the FrameLoaded event, and is
		' set back to False only once those have run.
		SetLoadingState(Me, True)

		' Desktop add-on modules are initialized before any styling or workspace setup, so they
		' are in place before the later steps and events run.
		For Each info As Global.Belritro.simplebim.Developer.Desktop.Loader.ModuleInfo In CType(GetModuleLoader(Me), Global.Belritro.simplebim.Developer.Desktop.Loader.ModuleLoader).DesktopAddonInfoCollection(False)
			InitializeAddonModule(CType(GetModuleInstance(info), IDesktopAddonModule))
		Next

		' Styling is applied only when enabled. A nonzero library count selects the multi-library
		' branch, and a zero count falls back to the single style library file.
		If GetUseApplicationStyling(GetApplicationStyling(GetFrameConfiguration(Me))) Then
			If GetLibraryCount(CType(GetApplicationStyling(GetFrameConfiguration(Me)), ApplicationStylingConfiguration).MultipleStyleLibraries) <> 0 Then
				For Each libraryInfo As StyleLibraryInfo In CType(GetApplicationStyling(GetFrameConfiguration(Me)), ApplicationStylingConfiguration).MultipleStyleLibraries
					' Each library has its own Try, so a failing file is only logged. For example,
					' with three libraries where the second fails, the first and third still load.
					Try
						LoadStyleLibrarySet(GetLibraryFileName(libraryInfo), True, GetLibraryStyleSetName(libraryInfo))
						LogInfo(ConcatText(ResourceStrings.StringTable.GetString(18238), GetLibraryFileName(libraryInfo)))
					Catch ex As Exception
						LogError(ConcatText(ResourceStrings.StringTable.GetString(18328), GetLibraryFileName(libraryInfo)))
					End Try
				Next

				' The default style set name goes to the toolbars manager, the styled manager and
				' the status bar. The dock manager takes its own name below. An empty name leaves
				' the component's current style set unchanged.
				styleSetName = CStr(GetDefaultStyleSetName(GetApplicationStyling(GetFrameConfiguration(Me))))
				If Not IsEmptyText(styleSetName) Then
					SetStyleSetName(GetToolbarsManager(Me), styleSetName)
					SetStyleSetName(GetStyledManager(Me), styleSetName)
					SetStatusBarStyleSetName(GetStatusBar(Me), styleSetName)
				End If

				styleSetName = CStr(GetDockStyleSetName(GetApplicationStyling(GetFrameConfiguration(Me))))
				If Not IsEmptyText(styleSetName) Then
					SetStyleSetName(GetDockManager(Me), styleSetName)
				End If
			Else
				' A failure to load the single library is logged, and startup continues with the
				' default look.
				Try
					LoadStyleLibrary(GetStyleLibraryFile(GetApplicationStyling(GetFrameConfiguration(Me))))
					LogInfo(ConcatText(ResourceStrings.StringTable.GetString(18042), GetStyleLibraryFile(GetApplicationStyling(GetFrameConfiguration(Me)))))
				Catch ex As Exception
					LogError(ConcatText(ResourceStrings.StringTable.GetString(18132), GetStyleLibraryFile(GetApplicationStyling(GetFrameConfiguration(Me)))))
				End Try
			End If
		End If

		' The form icon is replaced only when the configuration supplies one.
		If GetFrameIcon(GetFrameConfiguration(Me)) IsNot Nothing Then
			SetFrameIcon(Me, GetFrameIcon(GetFrameConfiguration(Me)))
		End If

		' The color scheme is read even when application styling is disabled. Default makes no
		' call. Simplebim starts from the Black Office 2007 scheme and then sets a custom base
		' color built from RGB 75, 118, 87.
		Select Case GetColorScheme(GetApplicationStyling(GetFrameConfiguration(Me)))
			Case ColorScheme.Default

			Case ColorScheme.Black
				SetOffice2007ColorScheme(Office2007ColorScheme.Black)
			Case ColorScheme.Silver
				SetOffice2007ColorScheme(Office2007ColorScheme.Silver)
			Case ColorScheme.Simplebim
				SetOffice2007ColorScheme(Office2007ColorScheme.Black)
				Dim colorStyleManager As StyleManager = CType(ResolveStyleManager(GetDefaultStyleSetName(GetApplicationStyling(GetFrameConfiguration(Me)))), StyleManager)
				SetCustomColorSchemeBaseColor(GetColorFromRgb(75, 118, 87))
		End Select

		If GetApplicationMenuImage(GetApplicationMenuConfiguration(GetRibbonConfiguration(GetFrameConfiguration(Me)))) IsNot Nothing Then
			SetApplicationMenuButtonImage(GetRibbon(GetToolbarsManager(Me)), GetApplicationMenuImage(GetApplicationMenuConfiguration(GetRibbonConfiguration(GetFrameConfiguration(Me)))))
		End If

		' A negative configured width such as -1 keeps the dock manager's own splitter width. A
		' value of 0 or more, for example 4, is passed on unchanged.
		If GetSplitterBarWidth(GetFrameConfiguration(Me)) > -1 Then
			SetSplitterBarWidth(GetDockManager(Me), GetSplitterBarWidth(GetFrameConfiguration(Me)))
		End If

		' The license type decides which status panel receives a short message. Any type not
		' listed hides a panel instead of writing text.
		Select Case GetLicenseType(GetApplicationLicense())
			Case LicenseType.Evaluation
				SetStatusPanelText(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18434)), GetEvalShortMessage())
			Case LicenseType.Prerelease
				SetStatusPanelText(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18488)), GetPrereleaseShortMessage())
			Case LicenseType.Noncommercial
				SetStatusPanelText(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18452)), GetNoncommercialShortMessage())
			Case LicenseType.Developer
				SetStatusPanelText(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18470)), GetDevShortMessage())
			Case Else
				SetPanelVisible(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18506)), False)
		End Select

		' The baseline cube layer is registered before the default model view is selected and
		' before the initialization, setup and close-workspace invocations run.
		RegisterCubeLayer(_builtInFunctions, GetBaselineCubeFile(_frameConfiguration), GetBaselineCubeLayer(_frameConfiguration))
		SetCurrentModelViewGuid(GetModelPlayerValue(Me), GetDefaultModelViewGuid(GetFrameConfiguration(Me)))
		InvokeInitialization(Me)
		InvokeSetupWorkspace(Me)
		InvokeCloseWorkspaces(Me)

		' Each of the ten user units is copied from the configuration into the unit utility before
		' any startup file is opened at the end of this method.
		SetUserLengthUnit(GetUnitUtility(), GetLengthUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserAreaUnit(GetUnitUtility(), GetAreaUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserVolumeUnit(GetUnitUtility(), GetVolumeUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserMassUnit(GetUnitUtility(), GetMassUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserAngleUnit(GetUnitUtility(), GetAngleUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserTemperatureUnit(GetUnitUtility(), GetTemperatureUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserTimeUnit(GetUnitUtility(), GetTimeUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserPowerUnit(GetUnitUtility(), GetPowerUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserThermalTransmittanceUnit(GetUnitUtility(), GetThermalTransmittanceUnit(GetUserUnits(GetFrameConfiguration(Me))))
		SetUserVolumetricFlowrateUnit(GetUnitUtility(), GetVolumetricFlowrateUnit(GetUserUnits(GetFrameConfiguration(Me))))

		' The ribbon manager is set first. The workspace manager is then built from the dock
		' manager and the LateBoundHelpers that InvokeResolveWorkspace returns.
		SetRibbonManager(Me, New LateBoundHelpers(Me, CType(GetToolbarsManager(Me), UltraToolbarsManager), CType(GetFrameConfiguration(Me), FrameConfiguration), _moduleLoader))
		SetWorkspaceManager(Me, New PaletteInstanceBroker(Me, CType(GetDockManager(Me), UltraDockManager), CType(InvokeResolveWorkspace(Me), LateBoundHelpers)))
		InvokeApplicationFrameUpdate(_applicationFrame)

		' ApplicationWorkspaceLoaded is raised with the configuration as sender, after both
		' managers exist.
		RaiseEvent ApplicationWorkspaceLoaded(GetFrameConfiguration(Me), New System.EventArgs())

		' The model player receives the workspace manager just created, before the reference
		' geometry storage type is applied to the cube and the workspace open, import and reload
		' steps run.
		AssignPaletteInstanceBroker(ReadModelPlayer(Me), ReadWorkspaceManager(Me))
		SetCubeReferenceGeometryStorageType(GetCube(Me), GetReferenceGeometryStorageType(_frameConfiguration))
		IsWorkspaceModified(ReadWorkspaceManager(Me))
		InvokeOpenWorkspaceFile(Me, String.Empty)
		InvokeImportFile(Me, String.Empty)
		InvokeReloadWorkspace(Me)

		' A hidden model view panel is also fixed at width 0 so it takes no room in the status
		' bar. A visible panel keeps its sizing mode and width.
		modelViewPanel = CType(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18524)), UltraStatusPanel)
		SetPanelVisible(modelViewPanel, GetShowModelView(GetStatusBarConfiguration(GetFrameConfiguration(Me))))
		If Not GetShowModelView(GetStatusBarConfiguration(GetFrameConfiguration(Me))) Then
			SetPanelSizingMode(modelViewPanel, PanelSizingMode.Fixed)
			SetStatusPanelWidth(modelViewPanel, 0)
		End If
		modelViewPanel = Nothing

		' The workspace panel follows the same rule as the model view panel, driven by its own
		' flag.
		workspacePanel = CType(GetStatusPanel(GetStatusPanels(GetStatusBar(Me)), ResourceStrings.StringTable.GetString(18536)), UltraStatusPanel)
		SetPanelVisible(workspacePanel, GetShowWorkspace(GetStatusBarConfiguration(GetFrameConfiguration(Me))))
		If Not GetShowWorkspace(GetStatusBarConfiguration(GetFrameConfiguration(Me))) Then
			SetPanelSizingMode(workspacePanel, PanelSizingMode.Fixed)
			SetStatusPanelWidth(workspacePanel, 0)
		End If
		workspacePanel = Nothing

		' Three status bar tools are added in primary, secondary and tertiary order, each under
		' its own resource key.
		InvokeAddStatusBarTool(Me, ResourceStrings.StringTable.GetString(18558), GetPrimaryTool(GetStatusBarConfiguration(GetFrameConfiguration(Me))))
		InvokeAddStatusBarTool(Me, ResourceStrings.StringTable.GetString(18572), GetSecondaryTool(GetStatusBarConfiguration(GetFrameConfiguration(Me))))
		InvokeAddStatusBarTool(Me, ResourceStrings.StringTable.GetString(18586), GetTertiaryTool(GetStatusBarConfiguration(GetFrameConfiguration(Me))))

		' FrameLoaded is raised while the loading flag is still True.
		RaiseEvent FrameLoaded(Me, New System.EventArgs())

		SetLoadingState(Me, False)

		' Minimizing happens only after the loading state has been cleared.
		If GetMinimizeAtStartup(_frameConfiguration) Then
			SetWindowState(Me, FormWindowState.Minimized)
		End If

		' A full garbage collection runs once all startup work above is done, followed by the
		' shutdown step and the timer start.
		RunFullGarbageCollection()
		InvokeShutdownStep(Me)
		StartTimer(GetTimerStart(Me))

		' The open file takes precedence over the import file: when both are configured, only the
		' open runs. The import looks up its DravaRexequence in a KeyedCollection by GUID, and
		' that indexer throws KeyNotFoundException when the GUID is absent.
		If Not IsEmptyText(GetStartupOpenFile(GetFrameConfiguration(Me))) Then
			OpenCubeFromFile(CStr(GetStartupOpenFile(GetFrameConfiguration(Me))), True)
		ElseIf Not IsEmptyText(GetStartupImportFile(GetFrameConfiguration(Me))) Then
			ImportModelFromFile2(GetImportTarget(Me), GetStartupImportFile(GetFrameConfiguration(Me)), CType(GetDravaRexequences(GetFrameConfiguration(Me)), KeyedCollection(Of Guid, DravaRexequence))(GetStartupDravaRexequenceGuid(GetFrameConfiguration(Me))), GetDefaultModelViewGuid(GetFrameConfiguration(Me)))
		End If
	End Sub

#End Region


End Class
End Namespace
