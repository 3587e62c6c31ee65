' Builds the main docking window of the desktop application and wires its core services in a fixed
' order while it is constructed. The constructor first loads modules filtered by the block and
' allow lists. It then creates the built-in functions, the frame configuration and the
' ApplicationFrame that wraps this form. The frame and the module loader are then shared by a cube
' player, which starts a new cube at once, and by a single-model player built on top of that cube
' player. Finally it replaces default Infragistics resource strings for editors, grids and support
' dialogs with strings from the application's resources.
Imports System.Management
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop.Exceptions
Imports Belritro.Simplebim.Developer.Core.Project
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop.Common.Project
Imports Belritro.Simplebim.Developer.Core.Common
Imports Belritro.Simplebim.Developer.Core.Runtime.Helpers
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.Simplebim.Developer.Core.Reflection
Imports Infragistics.Win.Misc
Imports Belritro.Simplebim.Developer.Desktop.Loader
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinDock
Imports Belritro.Simplebim.Developer.Core.Configuration
Imports Infragistics.Win.UltraWinGrid
Imports Belritro.Simplebim.Developer.Desktop.Common.UserControls.Project
Imports Belritro.Simplebim.Developer.Desktop.Common

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame
        Inherits Form


#Region "Fields"

        ''' <summary>
        ''' Frame view created in the constructor around this form; the cube player and the model
        ''' player are both given this same instance.
        ''' </summary>
        Private _frame As ApplicationFrame
        ''' <summary>
        ''' Holds module settings for the frame; only the two block lists are copied into it, while
        ''' the allow lists go to the module loader alone.
        ''' </summary>
        Private _configuration As FrameConfiguration
        ''' <summary>
        ''' Starts as True; nothing in this constructor changes it.
        ''' </summary>
        Private m_bAllowOperations As Boolean = True

#End Region


#Region "Methods"

        ''' <summary>
        ''' Four lists decide which assemblies and modules may load. The block lists reach both the
        ''' module loader and the frame configuration, but the allow lists reach only the loader.
        ''' InitializeComponent runs first so the designer controls exist before any service touches
        ''' the form.
        ''' </summary>
        Friend Sub New(assemblyBlockList As List(Of String), moduleBlockList As List(Of String), assemblyAllowList As List(Of String), moduleAllowList As List(Of String))

            InitializeComponent()

            ' Takes the application-wide progress object, so this frame reports progress through
            ' the same instance as the rest of Core.Application.
            _progressManager = Belritro.Simplebim.Developer.Core.Application.Progress

            ' 1. Chargement des modules "connus" dans le ModuleLoader.
            Me.ModuleLoader.Load(assemblyBlockList, moduleBlockList, assemblyAllowList, moduleAllowList)

            ' Création des "Built-in functions" (après chargement de "Modules").
            _builtInFunctions = New BuiltInFunctions(Me)

            ' 2. Création de la "vue Frame".
            _configuration = New FrameConfiguration()
            _configuration.Modules.SetBlockedAssemblies(assemblyBlockList)
            _configuration.Modules.SetBlockedModules(moduleBlockList)
            ' Must follow the configuration and precede both players, because each player is
            ' constructed with this frame instance.
            _frame = New ApplicationFrame(Me)

            ' Built from the module loader after its modules are loaded. NewCube on the next line
            ' means a cube already exists when the model player below is created from this cube
            ' player.
            _cubePlayer = New CubePlayer(Me.ModuleLoader, _frame)
            Me.CubePlayer.NewCube()

            ' 3. Création du "SingleModelPlayer".
            _modelPlayer = New SingleModelPlayer(Me.CubePlayer, Me.ModuleLoader, _frame)

            ' Clears the caption set by the designer, leaving the window title empty.
            Me.Text = String.Empty

            ' Customization of the Infragistics resources.
            ' DataUnitTextEditor
            Dim dataUnitCustomizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.Resources.Customizer
            ' Infragistics customizers belong to a library, not to a form, so these overrides
            ' change the text shown by every control of that library in the process. Each call
            ' maps an Infragistics resource name to a string from the resDataUnitTextEditor
            ' resources.
            dataUnitCustomizer.SetCustomizedString("DataError_NoDefaultError", resDataUnitTextEditor.DataError_NoDefaultError)
            dataUnitCustomizer.SetCustomizedString("DateTimeEditor_DefaultDateTime", resDataUnitTextEditor.DateTimeEditor_DefaultDateTime)
            dataUnitCustomizer.SetCustomizedString("DateTimeEditor_DefaultDate", resDataUnitTextEditor.DateTimeEditor_DefaultDate)
            dataUnitCustomizer.SetCustomizedString("DateTimeEditor_DefaultTime", resDataUnitTextEditor.DateTimeEditor_DefaultTime)

            ' UltraWinGrid
            Dim grdCustomizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinGrid.Resources.Customizer
            ' Grid texts for the row-filter drop-down, the group-by box and cell mask errors are
            ' drawn mostly from the project overview table column strings.
            grdCustomizer.SetCustomizedString("RowFilterDropDown_BlankItem", resDataUnitTextEditor.STR_SingleModelPlayer_Control_ModuleEditor_VariableUnits_VariableUnitUnspecified)
            grdCustomizer.SetCustomizedString("CaptionForGroupByRowGroupByBox", resDataUnitTextEditor.CaptionForGroupByRowGroupByBox)
            grdCustomizer.SetCustomizedString("CaptionForGroupByRowGroupByBoxWithBand", resDataUnitTextEditor.CaptionForGroupByRowGroupByBoxWithBand)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Items", resDataUnitTextEditor.STR_Project_Overview_TableView_VariableUnits)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableUnit)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_Unit", resDataUnitTextEditor.STR_lerStart_SplashLoadingDialogEx_header_object_UserComboBox_ItemsDropDownList_UnitsOnly)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_Type", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableType)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_DataItem", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableName)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_DataNode", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableCode)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_Size", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableSize)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_Subdivision", resDataUnitTextEditor.STR_ProjectSetup_Common_Tab2_TabPage_Fundamentals_Text_Subdivision)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_DefaultAggregation", resDataUnitTextEditor.TypeNameOfDefaultAggregation)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_TypeConstraints", resDataUnitTextEditor.TypeNameOfTypeConstraints)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Size", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableName)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Aggregation", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableCode)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_DefaultAggregation", resDataUnitTextEditor.TypeNameOfAggregation)
            grdCustomizer.SetCustomizedString("EditCellMaskError", resDataUnitTextEditor.COL_Project_Overview_TableView_VariableSize)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Subdivision", resDataUnitTextEditor.STR_ProjectSetup_Common_Tab2_TabPage_Fundamentals_Text_Subdivision)
            grdCustomizer.SetCustomizedString("RowFilterDropDown_Custom_TypeConstraints", resDataUnitTextEditor.TypeNameOfTypeConstraints)

            ' Resources for support dialogs
            Dim supportCustomizer As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.SupportDialogs.Resources.Customizer
            ' The About and exception dialogs of the support dialogs library get their default
            ' texts the same way.
            supportCustomizer.SetCustomizedString("AboutDlg_DefaultText", resDataUnitTextEditor.SupportDialog_AboutDlg_DefaultText)
            supportCustomizer.SetCustomizedString("ExceptionDlg_DefaultText", resDataUnitTextEditor.STR_SupportDialog_ExceptionDlg_DefaultText)

        End Sub


#End Region


#Region "Progress Support"

#End Region

    End Class


End Namespace
