' The resource class the constructor in DockFrame.New reads for the Infragistics resource customizers and that no
' file declares (no .resx): each string is plain wording made from its name.
Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Every member is a Friend ReadOnly auto-property with a literal initializer. Each value is
    ''' set once when the module is first used, and callers can read it but not assign it. Changing
    ''' a wording means editing its literal here.
    ''' </summary>
    Friend Module resDataUnitTextEditor

        ''' <summary>
        ''' The five COL_ texts share the same leading words and differ only in their last word:
        ''' code, name, size, type and unit.
        ''' </summary>
        Friend ReadOnly Property COL_Project_Overview_TableView_VariableCode As String = "Project overview table view variable code"
        Friend ReadOnly Property COL_Project_Overview_TableView_VariableName As String = "Project overview table view variable name"
        Friend ReadOnly Property COL_Project_Overview_TableView_VariableSize As String = "Project overview table view variable size"
        Friend ReadOnly Property COL_Project_Overview_TableView_VariableType As String = "Project overview table view variable type"
        Friend ReadOnly Property COL_Project_Overview_TableView_VariableUnit As String = "Project overview table view variable unit"
        ''' <summary>
        ''' None of the texts in this module contains a format placeholder such as {0}, so
        ''' String.Format returns them unchanged.
        ''' </summary>
        Friend ReadOnly Property CaptionForGroupByRowGroupByBox As String = "Caption for group by row group by box"
        Friend ReadOnly Property CaptionForGroupByRowGroupByBoxWithBand As String = "Caption for group by row group by box with band"
        Friend ReadOnly Property DataError_NoDefaultError As String = "Data error no default error"
        Friend ReadOnly Property DateTimeEditor_DefaultDate As String = "Date time editor default date"
        Friend ReadOnly Property DateTimeEditor_DefaultDateTime As String = "Date time editor default date time"
        Friend ReadOnly Property DateTimeEditor_DefaultTime As String = "Date time editor default time"
        Friend ReadOnly Property STR_ProjectSetup_Common_Tab2_TabPage_Fundamentals_Text_Subdivision As String = "Project setup common tab 2 tab page fundamentals text subdivision"
        ''' <summary>
        ''' Its name differs from COL_Project_Overview_TableView_VariableUnit only by the final s.
        ''' The two are separate properties with separate texts, one ending in units and the other
        ''' in unit.
        ''' </summary>
        Friend ReadOnly Property STR_Project_Overview_TableView_VariableUnits As String = "Project overview table view variable units"
        Friend ReadOnly Property STR_SingleModelPlayer_Control_ModuleEditor_VariableUnits_VariableUnitUnspecified As String = "Single model player control module editor variable units variable unit unspecified"
        Friend ReadOnly Property STR_SupportDialog_ExceptionDlg_DefaultText As String = "Support dialog exception dlg default text"
        Friend ReadOnly Property STR_lerStart_SplashLoadingDialogEx_header_object_UserComboBox_ItemsDropDownList_UnitsOnly As String = "Ler start splash loading dialog ex header object user combo box items drop down list units only"
        Friend ReadOnly Property SupportDialog_AboutDlg_DefaultText As String = "Support dialog about dlg default text"
        ''' <summary>
        ''' TypeNameOfAggregation and TypeNameOfDefaultAggregation are separate keys, and the second
        ''' text adds only the word default.
        ''' </summary>
        Friend ReadOnly Property TypeNameOfAggregation As String = "Type name of aggregation"
        Friend ReadOnly Property TypeNameOfDefaultAggregation As String = "Type name of default aggregation"
        Friend ReadOnly Property TypeNameOfTypeConstraints As String = "Type name of type constraints"

    End Module

End Namespace
