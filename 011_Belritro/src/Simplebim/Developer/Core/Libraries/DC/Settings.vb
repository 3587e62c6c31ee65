' Keeps one shared set of fixed strings: five node keys and the value names for caption and window
' options, footer and tabs, the ribbon, menus and tab permissions. Each string matches its
' constant's name after the prefix, written in mixed case.
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Belritro.Simplebim.Developer.Core.Libraries.DC
Public Class Settings
    ''' <summary>
    ''' Node keys, grouped apart from the value names below.
    ''' </summary>
    Public Const NODEKEY_SETTINGS As String = "Settings"
    Public Const NODEKEY_CONFIGURATION As String = "Configuration"
    Public Const NODEKEY_FEATURES As String = "Features"
    Public Const NODEKEY_LAYOUT As String = "Layout"
    Public Const NODEKEY_DATA As String = "Data"

    ''' <summary>
    ''' Value names, grouped by the part of the layout they concern.
    ''' </summary>
    Public Const VALUENAME_SHOWCAPTION As String = "ShowCaption"
    Public Const VALUENAME_CAPTION As String = "Caption"
    Public Const VALUENAME_ALLOWCLOSE As String = "AllowClose"
    Public Const VALUENAME_ALLOWMAXIMIZE As String = "AllowMaximize"
    Public Const VALUENAME_ALLOWDRAG As String = "AllowDrag"

    Public Const VALUENAME_SHOWFOOTER As String = "ShowFooter"
    Public Const VALUENAME_SHOWTABS As String = "ShowTabs"

    Public Const VALUENAME_SHOWRIBBON As String = "ShowRibbon"

    Public Const VALUENAME_SHOWPALETTEMENU As String = "ShowPaletteMenu"
    Public Const VALUENAME_SHOWCONTEXTMENU As String = "ShowContextMenu"
    Public Const VALUENAME_SHOWCONFIGMENU As String = "ShowConfigMenu"
    Public Const VALUENAME_SHOWQUICKACCESSTOOLS As String = "ShowQuickAccessTools"
    Public Const VALUENAME_SHOWADDNEWTAB As String = "ShowAddNewTab"

    Public Const VALUENAME_ALLOWCLOSETAB As String = "AllowCloseTab"
    Public Const VALUENAME_ALLOWRENAMETAB As String = "AllowRenameTab"
    Public Const VALUENAME_ALLOWSETTABCOLOR As String = "AllowSetTabColor"

    ''' <summary>
    ''' A private constructor blocks instances, so the Const members are reached through the type
    ''' name.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
End Namespace
