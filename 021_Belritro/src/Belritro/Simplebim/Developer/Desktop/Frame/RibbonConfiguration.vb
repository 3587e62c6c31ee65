' Holds the settings that describe the desktop ribbon: visibility and startup flags, a home tab,
' the application tabs, the application menu, the help menu and toolbar collections, and GUID
' lists for top model views, workspaces and palettes. The constructor creates every collection and
' the override object, so the read-only members are non-null from construction and callers fill
' them in rather than replace them. AddBuiltInTool and AddBuiltInGroup turn an enumeration value
' into a preconfigured button, MRU list or group, append it to the collection or tab passed in,
' and return it so the caller can adjust it further.
Option Explicit On

Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core.ResourceStrings


Namespace Belritro.Simplebim.Developer.Desktop.Frame


Public Class RibbonConfiguration
    ''' <summary>
    ''' Friend, so only code in the same assembly can create a configuration. UseHomeTab starts as
    ''' True, while the other Boolean settings keep their default of False.
    ''' </summary>
    Friend Sub New()
        ApplicationMenu = New RibbonApplicationMenu()
        TabItemToolbar = New RibbonToolCollection()
        HelpMenu = New RibbonToolCollection()
        UseHomeTab = True

        ' The home tab title is read from the resource strings once, here, when the configuration
        ' is built.
        HomeTab = New RibbonTab(Resources.TabTitleHome)
        ApplicationTabs = New RibbonTabCollection()
        TopModelViews = New Core.GuidCollection()
        TopWorkspaces = New Core.GuidCollection()
        TopPalettes = New Core.GuidCollection()
        [Override] = New RibbonOverride()
    End Sub

    ''' <summary>
    ''' Created once in the constructor and, being read-only, never replaced afterwards.
    ''' </summary>
    Public ReadOnly Property [Override] As RibbonOverride

    Public ReadOnly Property ApplicationTabs As RibbonTabCollection

    ''' <summary>
    ''' Like HideRibbon and StartRibbonMinimized below, this stays False unless a caller sets it.
    ''' </summary>
    Public Property AutoselectContextTab As Boolean

    Public Property HideRibbon As Boolean

    Public Property StartRibbonMinimized As Boolean

    Public Property UseHomeTab As Boolean

    Public ReadOnly Property HomeTab As RibbonTab

    ''' <summary>
    ''' Ezen a menüelemen található az eszköztárra/menüre tehető elemek gyüjtője
    ''' </summary>
    Public ReadOnly Property TabItemToolbar As RibbonToolCollection

    Public ReadOnly Property HelpMenu As RibbonToolCollection

    Public ReadOnly Property ApplicationMenu As RibbonApplicationMenu

    ''' <summary>
    ''' Passes Nothing as the block list. Only OpenModelView, OpenWorkspace, ChangeCanvas and
    ''' AddPalette read that argument, so those buttons get a Nothing MenuItemBlockList through this
    ''' overload.
    ''' </summary>
    Public Function AddBuiltInTool(tool As BuiltInRibbonTool, tools As RibbonToolCollection) As RibbonToolBase
        Return Me.AddBuiltInTool(tool, Nothing, tools)
    End Function

    ''' <summary>
    ''' Each mapped case creates a new tool, appends it to tools and returns that same instance.
    ''' tools must not be Nothing for a mapped value, because Add is called on it. Calling twice
    ''' with the same value adds two separate tools.
    ''' </summary>
    Public Function AddBuiltInTool(tool As BuiltInRibbonTool, menuItemBlockList As List(Of String), tools As RibbonToolCollection) As RibbonToolBase
        Dim built As RibbonToolBase

        Select Case tool
            Case BuiltInRibbonTool.OpenCube
                Dim openCube = New RibbonButton(Resources.ToolItemOpenCube, My.Resources.Actions_document_open, RibbonButtonSize.Large, False, Resources.ToolTipOpenCube)
                tools.Add(openCube)
                built = openCube

            Case BuiltInRibbonTool.SaveCube
                Dim saveCube = New RibbonButton(Resources.ToolItemSaveCube, My.Resources.Save_gif, RibbonButtonSize.Large, False, Resources.ToolTipSaveCube)
                ' SaveCube, SaveAsCube, CloseCube, ExportModel and MergeCube are created disabled,
                ' and callers must enable them. The other buttons keep their default state.
                saveCube.Enabled = False
                tools.Add(saveCube)
                built = saveCube

            Case BuiltInRibbonTool.SaveAsCube
                Dim saveAsCube = New RibbonButton(Resources.ToolItemSaveAsCube, My.Resources.Actions_document_save_as, RibbonButtonSize.Large, False, Resources.ToolTipSaveAsCube)
                saveAsCube.Enabled = False
                tools.Add(saveAsCube)
                built = saveAsCube

            Case BuiltInRibbonTool.CloseCube
                Dim closeCube = New RibbonButton(Resources.ToolItemCloseCube, My.Resources.Actions_document_close, RibbonButtonSize.Large, False, Resources.ToolTipCloseCube)
                closeCube.Enabled = False
                tools.Add(closeCube)
                built = closeCube

            Case BuiltInRibbonTool.ImportModel
                Dim importCube = New RibbonButton(Resources.ToolItemImportModel, My.Resources.Actions_document_import, RibbonButtonSize.Large, False, Resources.ToolTipImportModel)
                tools.Add(importCube)
                built = importCube

            Case BuiltInRibbonTool.ExportModel
                Dim exportExcel = New RibbonButton(Resources.ToolItemExportModel, My.Resources.Actions_document_export, RibbonButtonSize.Large, False, Resources.ToolTipExportModel)
                exportExcel.Enabled = False
                tools.Add(exportExcel)
                built = exportExcel

            Case BuiltInRibbonTool.OpenModelView
                Dim openModelView = New RibbonButton(Resources.ToolItemOpenModelView, My.Resources.OpenModelView_GIF, RibbonButtonSize.Large, False, Resources.ToolTipOpenModelView)
                ' Only the four menu-based buttons receive the block list, and it is passed
                ' exactly as given, including Nothing.
                openModelView.MenuItemBlockList = menuItemBlockList
                tools.Add(openModelView)
                built = openModelView

            Case BuiltInRibbonTool.OpenWorkspace
                Dim openWorkspace = New RibbonButton(Resources.ToolItemWorkspace, My.Resources.Workspace, RibbonButtonSize.Large, False, Resources.ToolTipWorkspace)
                openWorkspace.MenuItemBlockList = menuItemBlockList
                tools.Add(openWorkspace)
                built = openWorkspace

            Case BuiltInRibbonTool.ChangeCanvas
                ' ChangeCanvas and AddPalette are the only buttons built with Standard size. Every
                ' other button is Large.
                Dim changeCanvas = New RibbonButton(Resources.ToolItemChangeCanvas, My.Resources.Change_canvas_normal_GIF, RibbonButtonSize.Standard, False, Resources.ToolTipChangeCanvas)
                changeCanvas.MenuItemBlockList = menuItemBlockList
                tools.Add(changeCanvas)
                built = changeCanvas

            Case BuiltInRibbonTool.AddPalette
                Dim addPalette = New RibbonButton(Resources.ToolItemAddPalette, My.Resources.Palette_add_GIF, RibbonButtonSize.Standard, False, Resources.ToolTipAddPalette)
                addPalette.MenuItemBlockList = menuItemBlockList
                tools.Add(addPalette)
                built = addPalette

            Case BuiltInRibbonTool.RuntimeStyling
                Dim theme = New RibbonButton(Resources.ToolItemTheme, My.Resources.brush_GIF, RibbonButtonSize.Large, False, Resources.ToolTipTheme)
                tools.Add(theme)
                built = theme

            Case BuiltInRibbonTool.NewModel
                Dim newModel = New RibbonButton(Resources.ToolItemNewModel, My.Resources.Add_gif, RibbonButtonSize.Large, False, Resources.ToolTipNewModel)
                tools.Add(newModel)
                built = newModel

            Case BuiltInRibbonTool.MruCube

                ' Both MRU lists are built with the same argument, 10, and take a title and
                ' tooltip but no image.
                Dim mruCubeList = New RibbonMruList(Resources.ToolItemMruCube, Resources.ToolTipMruCube, 10)
                tools.Add(mruCubeList)
                built = mruCubeList

            Case BuiltInRibbonTool.MruCubifier

                Dim mruCubifierList = New RibbonMruList(Resources.ToolItemMruCubifier, Resources.ToolTipMruCubifier, 10)
                tools.Add(mruCubifierList)
                built = mruCubifierList

            Case BuiltInRibbonTool.MergeCube
                Dim mergeCube = New RibbonButton(Resources.ToolItemMergeCube, My.Resources.Layers_GIF, RibbonButtonSize.Large, False, Resources.ToolTipMergeCube)
                mergeCube.Enabled = False
                tools.Add(mergeCube)
                built = mergeCube

            Case BuiltInRibbonTool.ApplyBuiltInTemplate
                Dim applyTemplate = New RibbonButton(Resources.ToolItemApplyTemplate, My.Resources.Document_shared, RibbonButtonSize.Large, False, Resources.ToolTipApplyTemplate)
                tools.Add(applyTemplate)
                built = applyTemplate

            ' An unmapped value adds nothing to tools and returns Nothing, so callers must check
            ' the result before using it.
            Case Else
                built = Nothing
        End Select

        Return built
    End Function

    ''' <summary>
    ''' Works like AddBuiltInTool, but for groups. Each mapped case creates a new, empty group with
    ''' a resource title and image, adds it to ribbonTab.Groups and returns it. ribbonTab must not
    ''' be Nothing for mapped values, and repeated calls add duplicate groups.
    ''' </summary>
    Public Function AddBuiltInGroup(group As BuiltInRibbonGroup, ribbonTab As RibbonTab) As RibbonGroup
        Dim added As RibbonGroup

        Select Case group
            Case BuiltInRibbonGroup.ModelView
                Dim modelViewGroup = New RibbonGroup(Resources.GroupTitleModelView, My.Resources.OpenModelView_GIF)
                ribbonTab.Groups.Add(modelViewGroup)
                added = modelViewGroup

            Case BuiltInRibbonGroup.Developer
                Dim developerGroup = New RibbonGroup(Resources.GroupTitleDeveloper, My.Resources.Developer)
                ribbonTab.Groups.Add(developerGroup)
                added = developerGroup

            Case BuiltInRibbonGroup.Workspace
                Dim workspaceGroup = New RibbonGroup(Resources.GroupTitleWorkspace, My.Resources.Workspace)
                ribbonTab.Groups.Add(workspaceGroup)
                added = workspaceGroup

            ' An unmapped group value leaves the tab unchanged and returns Nothing.
            Case Else
                added = Nothing
        End Select

        Return added
    End Function

    ''' <summary>
    ''' Like TopWorkspaces and TopPalettes, this starts as an empty collection from the constructor
    ''' and is filled in place.
    ''' </summary>
    Public ReadOnly Property TopModelViews As Core.GuidCollection

    Public ReadOnly Property TopWorkspaces As Core.GuidCollection

    Public ReadOnly Property TopPalettes As Core.GuidCollection

    ''' <summary>
    ''' Defaults to False. AddBuiltInTool does not read it, so the OpenModelView button it builds is
    ''' Large whatever this is set to.
    ''' </summary>
    Public Property UseLargeModelViewButtons As Boolean

End Class
End Namespace
