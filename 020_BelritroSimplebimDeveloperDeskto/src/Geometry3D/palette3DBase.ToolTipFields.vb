Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.UIElements
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolTip
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Connectors


Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

    ''' <summary>
    ''' Drags whose model ID equals this value are refused in the drag-over handler.
    ''' </summary>
    Private defaultModule As Guid
    ''' <summary>
    ''' While True, a selection change leaves the scene's visible components in place.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' True once the tooltip is built on entering the information panel; cleared on leaving, so
    ''' repeated hovers build it once.
    ''' </summary>
    Private ToolTipUn As Boolean
    ''' <summary>
    ''' Display style saved on entry, restored on leaving.
    ''' </summary>
    Private toolTipEnter As Infragistics.Win.ToolTipDisplayStyle
    ''' <summary>
    ''' False only when row 0 is active.
    ''' </summary>
    Private itemSelection As Boolean
    ''' <summary>
    ''' Name of the last row's solver; choosing row 0 keeps it.
    ''' </summary>
    Private lastSelection As String










End Class
End Namespace
