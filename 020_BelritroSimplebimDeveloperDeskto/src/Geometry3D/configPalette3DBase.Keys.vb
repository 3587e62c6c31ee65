Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Geometry3D

    ' The keys and values the configPalette3DBase constructor adds, which no piece declared: key names
    ' after KEY_MOUSE_MODE_VISIBLE's pattern, values the configuration values of part 011.
    Partial Public Class configPalette3DBase

        ''' <summary>
        ''' Stored key names: each is the constant's name after KEY_ with the underscores removed,
        ''' so KEY_GROUP_BY_VISIBLE gives GROUPBYVISIBLE.
        ''' </summary>
        Public Const KEY_RIBBON_VISIBLE As String = "RIBBONVISIBLE"
        Public Const KEY_FOOTER_VISIBLE As String = "FOOTERVISIBLE"
        Public Const KEY_GRID_VISIBLE As String = "GRIDVISIBLE"
        Public Const KEY_FILTER_ROW_VISIBLE As String = "FILTERROWVISIBLE"
        Public Const KEY_GROUP_BY_VISIBLE As String = "GROUPBYVISIBLE"
        Public Const KEY_WORD_WRAP_VISIBLE As String = "WORDWRAPVISIBLE"
        Public Const KEY_PROJECT_COLUMN_VISIBLE As String = "PROJECTCOLUMNVISIBLE"
        Public Const KEY_SYSTEM_COLUMN_VISIBLE As String = "SYSTEMCOLUMNVISIBLE"
        Public Const KEY_DESCRIPTION_COLUMN_VISIBLE As String = "DESCRIPTIONCOLUMNVISIBLE"
        Public Const KEY_SUMMARY_ROW_VISIBLE As String = "SUMMARYROWVISIBLE"
        Public Const KEY_TOOLBAR_VISIBLE As String = "TOOLBARVISIBLE"

        ''' <summary>
        ''' Each value is bound at compile time to a Configurations constant, so it always equals
        ''' that constant; Const also requires the Configurations members to be constants.
        ''' </summary>
        Public Const VALUE_VISIBLE As String = Configurations.CONFVALUE_VISIBLE
        Public Const VALUE_VISIBLE_ON As String = Configurations.CONFVALUE_ON_VISIBLE
        Public Const VALUE_VISIBLE_OFF As String = Configurations.CONFVALUE_OFF_VISIBLE
        Public Const VALUE_HIDDEN_OFF As String = Configurations.CONFVALUE_OFF_HIDDEN

        ' Settings the 3D palette reads and writes that no piece declared.
        Public Property Name As String = String.Empty

        ''' <summary>
        ''' The axis setting uses its own literal key and is read and written as an on/off pair
        ''' through IsOn and SetOnOff, not through the visible/hidden values above.
        ''' </summary>
        Public Property ShowAxes As Boolean
            Get
                Return IsOn("SHOWAXES")
            End Get
            Set(value As Boolean)
                SetOnOff("SHOWAXES", value)
            End Set
        End Property

        ''' <summary>
        ''' The key is a literal repeated in the getter and the setter, so both must change
        ''' together. String.Empty is the default passed to the read.
        ''' </summary>
        Public Property ViewState As String
            Get
                Return GetStringOrDefault("VIEWSTATE", String.Empty)
            End Get
            Set(value As String)
                SetOrRemoveString("VIEWSTATE", value)
            End Set
        End Property

        ''' <summary>
        ''' Follows the same pattern as ViewState. The TOOLBARSETTINGS literal differs from
        ''' KEY_TOOLBAR_VISIBLE, so the two settings are kept under separate keys.
        ''' </summary>
        Public Property ToolbarSettings As String
            Get
                Return GetStringOrDefault("TOOLBARSETTINGS", String.Empty)
            End Get
            Set(value As String)
                SetOrRemoveString("TOOLBARSETTINGS", value)
            End Set
        End Property

    End Class

End Namespace
