' Holds the settings that describe a desktop ribbon: a home tab, extra application tabs, an
' application menu, a tab-item toolbar, a help menu, three GUID collections and an override
' object. Each is created once in the constructor and exposed through a read-only property, so
' callers fill them in place rather than replace them. AddBuiltInTool and AddBuiltInGroup build
' predefined ribbon pieces from enum values, append them to a collection or tab the caller
' supplies, and return them for further adjustment. Boolean properties carry simple on/off
' choices, with no logic attached in this class.
Option Strict On
Option Explicit On
Option Infer Off

Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon

Namespace Belritro.simplebim.Developer.Desktop.Frame

    Public Class RibbonConfiguration

        ''' <summary>
        ''' Friend, so only code in the same assembly can create a configuration. Every backing
        ''' collection is allocated here, which means the read-only properties never return Nothing
        ''' on a fresh instance. UseHomeTab starts True, while the other Boolean properties keep
        ''' their default of False.
        ''' </summary>
        Friend Sub New()
            UseHomeTab = True
            _applicationTabs = New RibbonTabCollection()
            _homeTab = New RibbonTab("Home")
            _applicationMenu = New RibbonApplicationMenu()
            _tabItemToolbar = New RibbonToolCollection()
            _helpMenu = New RibbonToolCollection()
            _topModelViews = New GuidCollection()
            _topWorkspaces = New GuidCollection()
            _topPalettes = New GuidCollection()
            _ribbonOverride = New RibbonOverride()
        End Sub


        ''' <summary>
        ''' Returns the same RibbonOverride instance on every call, so changes made through it stay
        ''' in this configuration.
        ''' </summary>
        Public ReadOnly Property Override As RibbonOverride
            Get
                Return Me._ribbonOverride
            End Get
        End Property
        Public ReadOnly Property ApplicationTabs As RibbonTabCollection
            Get
                Return Me._applicationTabs
            End Get
        End Property
        ''' <summary>
        ''' Auto-implemented flags with no logic in this class, and each defaults to False.
        ''' </summary>
        Public Property AutoselectContextTab As Boolean

        Public Property HideRibbon As Boolean
        Public Property StartRibbonMinimized As Boolean
        ''' <summary>
        ''' The only flag the constructor sets, to True.
        ''' </summary>
        Public Property UseHomeTab As Boolean
        ''' <summary>
        ''' Fixed tab created with the literal name "Home". Callers add groups to it, for example
        ''' through AddBuiltInGroup, but cannot swap it out.
        ''' </summary>
        Public ReadOnly Property HomeTab As RibbonTab
            Get
                Return Me._homeTab
            End Get
        End Property

        Public ReadOnly Property TabItemToolbar As RibbonToolCollection
            Get
                Return Me._tabItemToolbar
            End Get
        End Property
        Public ReadOnly Property HelpMenu As RibbonToolCollection
            Get
                Return Me._helpMenu
            End Get
        End Property

        Public ReadOnly Property ApplicationMenu As RibbonApplicationMenu
            Get
                Return Me._applicationMenu
            End Get
        End Property
        ''' <summary>
        ''' Maps one BuiltInRibbonTool value to a new control and appends it to the tools collection
        ''' before returning it. The returned object is therefore already part of that collection,
        ''' and any later change such as Enabled shows up there. Calling it twice with the same
        ''' value adds two separate instances. The return type RibbonToolBase covers both the
        ''' RibbonButton and the RibbonMruList cases. If tools is Nothing, the Add call fails only
        ''' for values that have a case.
        ''' </summary>
        Public Function AddBuiltInTool(ByVal tool As BuiltInRibbonTool, ByVal tools As RibbonToolCollection) As RibbonToolBase
            Dim button As RibbonButton
            Dim mruList As RibbonMruList
            Select Case tool
                Case BuiltInRibbonTool.NewModel
                    ' Both text arguments come from ResourceStrings.StringTable by numeric id, and
                    ' the icon comes from a project resource. Most tools follow this pattern.
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16390), ResourceStrings.StringTable.GetString(16412), RibbonButtonSize.Large, False, My.Resources.new_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.ImportModel
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(15970), ResourceStrings.StringTable.GetString(15998), RibbonButtonSize.Large, False, My.Resources.import_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.ExportModel
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16026), ResourceStrings.StringTable.GetString(16054), RibbonButtonSize.Large, False, My.Resources.export_32)
                    ' Export starts disabled, and so do SaveCube, SaveAsCube, CloseCube and
                    ' MergeCube. Enabled is set before Add, so the control is inserted already
                    ' disabled, and some other code has to enable it later.
                    button.Enabled = False
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.ApplyBuiltInTemplate
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16648), ResourceStrings.StringTable.GetString(16696), RibbonButtonSize.Large, False, My.Resources.ApplyTemplateBuiltIn_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.AddPalette
                    ' AddPalette is created with RibbonButtonSize.Small, as is ChangeCanvas, even
                    ' though both use a _32 image resource. The remaining buttons are Large.
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16272), ResourceStrings.StringTable.GetString(16298), RibbonButtonSize.Small, False, My.Resources.Palette_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.RuntimeStyling
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16324), ResourceStrings.StringTable.GetString(16356), RibbonButtonSize.Large, False, My.Resources.ApplicationStyling_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.MruCube
                    ' This case builds a RibbonMruList instead of a button. It passes 10 as its
                    ' third constructor argument, the same value MruCubifier uses.
                    mruList = New RibbonMruList(ResourceStrings.StringTable.GetString(16422), ResourceStrings.StringTable.GetString(16442), 10)
                    tools.Add(mruList)
                    Return mruList

                Case BuiltInRibbonTool.OpenModelView
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16082), ResourceStrings.StringTable.GetString(16124), RibbonButtonSize.Large, False, My.Resources.ModelView_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.MruCubifier
                    mruList = New RibbonMruList(ResourceStrings.StringTable.GetString(16488), ResourceStrings.StringTable.GetString(16516), 10)
                    tools.Add(mruList)
                    Return mruList

                Case BuiltInRibbonTool.OpenCube
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(15818), ResourceStrings.StringTable.GetString(15840), RibbonButtonSize.Large, False, My.Resources.open_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.OpenWorkspace
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16148), ResourceStrings.StringTable.GetString(16190), RibbonButtonSize.Large, False, My.Resources.Workspace_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.ChangeCanvas
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16212), ResourceStrings.StringTable.GetString(16242), RibbonButtonSize.Small, False, My.Resources.Canvas_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.SaveCube
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(15852), ResourceStrings.StringTable.GetString(15874), RibbonButtonSize.Large, False, My.Resources.save_32)
                    button.Enabled = False
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.SaveAsCube
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(15886), ResourceStrings.StringTable.GetString(15914), RibbonButtonSize.Large, False, My.Resources.saveAs_32)
                    button.Enabled = False
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.CloseCube
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(15932), ResourceStrings.StringTable.GetString(15956), RibbonButtonSize.Large, False, My.Resources.close_32)
                    button.Enabled = False
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.MergeCube
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16610), ResourceStrings.StringTable.GetString(16634), RibbonButtonSize.Large, False, My.Resources.merge_32)
                    button.Enabled = False
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.KeepWorkspace
                    button = New RibbonButton(ResourceStrings.StringTable.GetString(16546), ResourceStrings.StringTable.GetString(16578), RibbonButtonSize.Large, False, My.Resources.Workspace_keep_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.RunScript
                    ' RunScript and ModelFileInfo pass literal English strings instead of
                    ' StringTable lookups, so their text does not change with the string table.
                    ' They reuse the open_32 and ModelView_32 icons.
                    button = New RibbonButton("RunScript", "Run Script", RibbonButtonSize.Large, False, My.Resources.open_32)
                    tools.Add(button)
                    Return button

                Case BuiltInRibbonTool.ModelFileInfo
                    button = New RibbonButton("ModelFileInfo", "Model File Info", RibbonButtonSize.Large, False, My.Resources.ModelView_32)
                    tools.Add(button)
                    Return button

            End Select

            ' Reached for any enum value without a matching case. Nothing is added to tools, so
            ' callers must be ready to receive Nothing.
            Return Nothing

        End Function

        ''' <summary>
        ''' Builds one of three predefined groups from two literal strings and appends it to
        ''' ribbonTab.Groups. For example, BuiltInRibbonGroup.ModelView produces a group with
        ''' "Views" and "Cube Views", adds it to the tab and returns it. Any other value returns
        ''' Nothing before the tab is touched.
        ''' </summary>
        Public Function AddBuiltInGroup(ByVal group As BuiltInRibbonGroup, ByVal ribbonTab As RibbonTab) As RibbonGroup
            Dim newGroup As RibbonGroup
            Select Case group
                Case BuiltInRibbonGroup.Developer
                    newGroup = New Desktop.Ribbon.RibbonGroup("Developer Tools", "Developer Tools")

                Case BuiltInRibbonGroup.ModelView
                    newGroup = New Desktop.Ribbon.RibbonGroup("Views", "Cube Views")

                Case BuiltInRibbonGroup.Workspace
                    newGroup = New Desktop.Ribbon.RibbonGroup("Workspaces", "Workspaces")

                Case Else
                    Return Nothing

            End Select

            ' Only reached after one of the three cases has assigned newGroup, because Case Else
            ' has already returned. If ribbonTab is Nothing, this line fails.
            ribbonTab.Groups.Add(newGroup)

            Return newGroup
        End Function

        ''' <summary>
        ''' Read-only GUID collections, each allocated in the constructor. Callers add or remove
        ''' GUIDs in place, and nothing in this class reads them.
        ''' </summary>
        Public ReadOnly Property TopModelViews As GuidCollection
            Get
                Return Me._topModelViews
            End Get
        End Property
        Public ReadOnly Property TopWorkspaces As GuidCollection
            Get
                Return Me._topWorkspaces
            End Get
        End Property

        Public ReadOnly Property TopPalettes As GuidCollection
            Get
                Return Me._topPalettes
            End Get
        End Property
        ''' <summary>
        ''' Auto-implemented flag, False by default. It is not consulted anywhere in this class.
        ''' </summary>
        Public Property UseLargeModelViewButtons As Boolean


        ''' <summary>
        ''' Backing fields assigned only in the constructor. No setter exists for them, which keeps
        ''' each exposed collection the same object for the configuration's lifetime.
        ''' </summary>
        Private _homeTab As RibbonTab
        Private _applicationMenu As RibbonApplicationMenu
        Private _tabItemToolbar As RibbonToolCollection
        Private _helpMenu As RibbonToolCollection
        Private _applicationTabs As RibbonTabCollection

        Private _topModelViews As GuidCollection
        Private _topWorkspaces As GuidCollection
        Private _topPalettes As GuidCollection

        Private _ribbonOverride As RibbonOverride
    End Class

End Namespace
