Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports jalroNia.Core.Application
Imports jalroNia.Core.Runtime
Imports System.Windows.Forms
Imports System.Text
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolTip
Namespace Belritro.simplebim.Developer.Desktop.Frame
Partial Public Class DockFrame
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
		Dim ButtonTool1 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool(ResourceStrings.StringTable.GetString(16904))
		Dim RibbonTab1 As Infragistics.Win.UltraWinToolbars.RibbonTab = New Infragistics.Win.UltraWinToolbars.RibbonTab(ResourceStrings.StringTable.GetString(16916))
		Dim ButtonTool2 As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool(ResourceStrings.StringTable.GetString(16936))
		Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim UltraStatusPanel7 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim UltraStatusPanel8 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim UltraStatusPanel9 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim UltraStatusPanel10 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
		Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me._components)
		Me._DockFrameUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
		Me._DockFrameUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
		Me._DockFrameUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
		Me._DockFrameUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
		Me._DockFrameAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
		Me._DockFrame_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
		Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me._components)
		Me._DockFrame_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
		Me._DockFrame_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
		Me._DockFrame_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
		Me.UltraStatusBar1 = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
		Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
		Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me._components)
		Me.Timer1 = New System.Windows.Forms.Timer(Me._components)
		CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.UltraStatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'UltraDockManager1
		'
		Me.UltraDockManager1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		Me.UltraDockManager1.DefaultPaneSettings.PaddingBottom = 0
		Me.UltraDockManager1.DefaultPaneSettings.PaddingLeft = 0
		Me.UltraDockManager1.DefaultPaneSettings.PaddingRight = 0
		Me.UltraDockManager1.DefaultPaneSettings.PaddingTop = 0
		Me.UltraDockManager1.DefaultPaneSettings.ShowCaption = Infragistics.Win.DefaultableBoolean.[False]
		Me.UltraDockManager1.DragIndicatorStyle = Infragistics.Win.UltraWinDock.DragIndicatorStyle.VisualStudio2008
		Me.UltraDockManager1.DragWindowColor = System.Drawing.Color.Empty
		Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
		Me.UltraDockManager1.HostControl = Me
		Me.UltraDockManager1.LayoutStyle = Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.FillContainer
		Me.UltraDockManager1.NavigatorSettings.Enabled = Infragistics.Win.DefaultableBoolean.[True]
		Me.UltraDockManager1.NavigatorSettings.NavigatorStyle = Infragistics.Win.UltraWinDock.NavigatorStyle.VisualStudio2008
		Me.UltraDockManager1.SaveSettings = True
		Me.UltraDockManager1.ShowDisabledButtons = Infragistics.Win.DefaultableBoolean.[False]
		Me.UltraDockManager1.ShowPinButton = False
		Me.UltraDockManager1.SplitterBarWidth = 8
		'
		'_DockFrameUnpinnedTabAreaLeft
		'
		Me._DockFrameUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
		Me._DockFrameUnpinnedTabAreaLeft.Font = New System.Drawing.Font(ResourceStrings.StringTable.GetString(16948), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._DockFrameUnpinnedTabAreaLeft.Location = New System.Drawing.Point(8, 54)
		Me._DockFrameUnpinnedTabAreaLeft.Name = ResourceStrings.StringTable.GetString(16992)
		Me._DockFrameUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
		Me._DockFrameUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 612)
		Me._DockFrameUnpinnedTabAreaLeft.TabIndex = 0
		'
		'_DockFrameUnpinnedTabAreaRight
		'
		Me._DockFrameUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
		Me._DockFrameUnpinnedTabAreaRight.Font = New System.Drawing.Font(ResourceStrings.StringTable.GetString(17046), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._DockFrameUnpinnedTabAreaRight.Location = New System.Drawing.Point(920, 54)
		Me._DockFrameUnpinnedTabAreaRight.Name = ResourceStrings.StringTable.GetString(17090)
		Me._DockFrameUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
		Me._DockFrameUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 612)
		Me._DockFrameUnpinnedTabAreaRight.TabIndex = 1
		'
		'_DockFrameUnpinnedTabAreaTop
		'
		Me._DockFrameUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
		Me._DockFrameUnpinnedTabAreaTop.Font = New System.Drawing.Font(ResourceStrings.StringTable.GetString(17146), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._DockFrameUnpinnedTabAreaTop.Location = New System.Drawing.Point(8, 54)
		Me._DockFrameUnpinnedTabAreaTop.Name = ResourceStrings.StringTable.GetString(17190)
		Me._DockFrameUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
		Me._DockFrameUnpinnedTabAreaTop.Size = New System.Drawing.Size(912, 0)
		Me._DockFrameUnpinnedTabAreaTop.TabIndex = 2
		'
		'_DockFrameUnpinnedTabAreaBottom
		'
		Me._DockFrameUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
		Me._DockFrameUnpinnedTabAreaBottom.Font = New System.Drawing.Font(ResourceStrings.StringTable.GetString(17242), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._DockFrameUnpinnedTabAreaBottom.Location = New System.Drawing.Point(8, 666)
		Me._DockFrameUnpinnedTabAreaBottom.Name = ResourceStrings.StringTable.GetString(17286)
		Me._DockFrameUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
		Me._DockFrameUnpinnedTabAreaBottom.Size = New System.Drawing.Size(912, 0)
		Me._DockFrameUnpinnedTabAreaBottom.TabIndex = 3
		'
		'_DockFrameAutoHideControl
		'
		Me._DockFrameAutoHideControl.Font = New System.Drawing.Font(ResourceStrings.StringTable.GetString(17344), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me._DockFrameAutoHideControl.Location = New System.Drawing.Point(32, 158)
		Me._DockFrameAutoHideControl.Name = ResourceStrings.StringTable.GetString(17388)
		Me._DockFrameAutoHideControl.Owner = Me.UltraDockManager1
		Me._DockFrameAutoHideControl.Size = New System.Drawing.Size(100, 400)
		Me._DockFrameAutoHideControl.TabIndex = 4
		'
		'_DockFrame_Toolbars_Dock_Area_Left
		'
		Me._DockFrame_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._DockFrame_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(223, 233, 245)
		Me._DockFrame_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
		Me._DockFrame_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
		Me._DockFrame_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 8
		Me._DockFrame_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 54)
		Me._DockFrame_Toolbars_Dock_Area_Left.Name = ResourceStrings.StringTable.GetString(17434)
		Me._DockFrame_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(8, 642)
		Me._DockFrame_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
		'
		'UltraToolbarsManager1
		'
		Me.UltraToolbarsManager1.AllowCustomize = False
		Me.UltraToolbarsManager1.DesignerFlags = 1
		Me.UltraToolbarsManager1.DockWithinContainer = Me
		Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
		Me.UltraToolbarsManager1.LockToolbars = True
		Me.UltraToolbarsManager1.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.Slide
		Me.UltraToolbarsManager1.Ribbon.AllowAutoHide = Infragistics.Win.DefaultableBoolean.[True]
		Me.UltraToolbarsManager1.Ribbon.ApplicationMenu.ToolAreaLeft.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool1})
		Me.UltraToolbarsManager1.Ribbon.Caption = ""
		RibbonTab1.Caption = ResourceStrings.StringTable.GetString(17498)
		RibbonTab1.Visible = False
		Me.UltraToolbarsManager1.Ribbon.NonInheritedRibbonTabs.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonTab() {RibbonTab1})
		Me.UltraToolbarsManager1.Ribbon.Visible = True
		Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
		Me.UltraToolbarsManager1.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2010
		Appearance1.Image = My.Resources.ButtonImage
		ButtonTool2.SharedPropsInternal.AppearancesSmall.Appearance = Appearance1
		ButtonTool2.SharedPropsInternal.Caption = ResourceStrings.StringTable.GetString(17510)
		ButtonTool2.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
		Me.UltraToolbarsManager1.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {ButtonTool2})
		'
		'_DockFrame_Toolbars_Dock_Area_Right
		'
		Me._DockFrame_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._DockFrame_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(223, 233, 245)
		Me._DockFrame_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
		Me._DockFrame_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
		Me._DockFrame_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 8
		Me._DockFrame_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(920, 54)
		Me._DockFrame_Toolbars_Dock_Area_Right.Name = ResourceStrings.StringTable.GetString(17528)
		Me._DockFrame_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(8, 642)
		Me._DockFrame_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
		'
		'_DockFrame_Toolbars_Dock_Area_Top
		'
		Me._DockFrame_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._DockFrame_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(223, 233, 245)
		Me._DockFrame_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
		Me._DockFrame_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
		Me._DockFrame_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
		Me._DockFrame_Toolbars_Dock_Area_Top.Name = ResourceStrings.StringTable.GetString(17594)
		Me._DockFrame_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(928, 54)
		Me._DockFrame_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
		'
		'_DockFrame_Toolbars_Dock_Area_Bottom
		'
		Me._DockFrame_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
		Me._DockFrame_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(223, 233, 245)
		Me._DockFrame_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
		Me._DockFrame_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
		Me._DockFrame_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 8
		Me._DockFrame_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 696)
		Me._DockFrame_Toolbars_Dock_Area_Bottom.Name = ResourceStrings.StringTable.GetString(17656)
		Me._DockFrame_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(928, 8)
		Me._DockFrame_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
		'
		'UltraStatusBar1
		'
		Me.UltraStatusBar1.Location = New System.Drawing.Point(8, 666)
		Me.UltraStatusBar1.Name = ResourceStrings.StringTable.GetString(17724)
		Appearance2.BackColor = System.Drawing.Color.FromArgb(255, 128, 0)
		Appearance2.FontData.SizeInPoints = 11.0!
		Appearance2.ForeColor = System.Drawing.Color.White
		UltraStatusPanel1.Appearance = Appearance2
		UltraStatusPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		UltraStatusPanel1.Key = ResourceStrings.StringTable.GetString(17744)
		UltraStatusPanel1.Padding = New System.Drawing.Size(5, 0)
		UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed
		UltraStatusPanel1.WrapText = Infragistics.Win.DefaultableBoolean.[False]
		UltraStatusPanel2.Key = ResourceStrings.StringTable.GetString(17762)
		UltraStatusPanel2.ProgressBarInfo.Style = Infragistics.Win.UltraWinProgressBar.ProgressBarStyle.Continuous
		UltraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Progress
		UltraStatusPanel3.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		UltraStatusPanel3.Key = ResourceStrings.StringTable.GetString(17782)
		UltraStatusPanel3.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed
		UltraStatusPanel3.WrapText = Infragistics.Win.DefaultableBoolean.[False]
		UltraStatusPanel4.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		UltraStatusPanel4.Key = ResourceStrings.StringTable.GetString(17818)
		UltraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
		UltraStatusPanel5.Key = ResourceStrings.StringTable.GetString(17832)
		UltraStatusPanel5.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
		UltraStatusPanel5.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.KeyState
		UltraStatusPanel5.Visible = False
		UltraStatusPanel6.Key = ResourceStrings.StringTable.GetString(17846)
		UltraStatusPanel6.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
		UltraStatusPanel6.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.KeyState
		UltraStatusPanel7.Key = ResourceStrings.StringTable.GetString(17860)
		UltraStatusPanel7.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
		UltraStatusPanel7.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.KeyState
		Appearance3.Image = My.Resources.StatusImage1
		UltraStatusPanel8.Appearance = Appearance3
		UltraStatusPanel8.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		UltraStatusPanel8.Key = ResourceStrings.StringTable.GetString(17874)
		UltraStatusPanel8.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed
		UltraStatusPanel8.Visible = False
		UltraStatusPanel8.WrapText = Infragistics.Win.DefaultableBoolean.[False]
		Appearance4.Image = My.Resources.StatusImage2
		UltraStatusPanel9.Appearance = Appearance4
		UltraStatusPanel9.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		UltraStatusPanel9.Key = ResourceStrings.StringTable.GetString(17886)
		UltraStatusPanel9.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed
		UltraStatusPanel9.Visible = False
		UltraStatusPanel9.WrapText = Infragistics.Win.DefaultableBoolean.[False]
		Appearance5.Image = My.Resources.StatusImage3
		UltraStatusPanel10.Appearance = Appearance5
		UltraStatusPanel10.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		UltraStatusPanel10.Key = ResourceStrings.StringTable.GetString(17908)
		UltraStatusPanel10.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Fixed
		UltraStatusPanel10.Visible = False
		Me.UltraStatusBar1.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5, UltraStatusPanel6, UltraStatusPanel7, UltraStatusPanel8, UltraStatusPanel9, UltraStatusPanel10})
		Me.UltraStatusBar1.Size = New System.Drawing.Size(912, 30)
		Me.UltraStatusBar1.TabIndex = 16
		Me.UltraStatusBar1.Text = ResourceStrings.StringTable.GetString(17924)
		Me.UltraStatusBar1.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
		Me.UltraStatusBar1.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2010
		'
		'OpenFileDialog1
		'
		Me.OpenFileDialog1.CheckFileExists = False
		Me.OpenFileDialog1.FileName = ResourceStrings.StringTable.GetString(17940)
		'
		'UltraToolTipManager1
		'
		Me.UltraToolTipManager1.ContainingControl = Me
		'
		'DockFrame
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Window
		Me.ClientSize = New System.Drawing.Size(928, 704)
		Me.Controls.Add(Me._DockFrameAutoHideControl)
		Me.Controls.Add(Me._DockFrameUnpinnedTabAreaLeft)
		Me.Controls.Add(Me._DockFrameUnpinnedTabAreaTop)
		Me.Controls.Add(Me._DockFrameUnpinnedTabAreaBottom)
		Me.Controls.Add(Me._DockFrameUnpinnedTabAreaRight)
		Me.Controls.Add(Me.UltraStatusBar1)
		Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Left)
		Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Right)
		Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Bottom)
		Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Top)
		Me.MinimumSize = New System.Drawing.Size(16, 200)
		Me.Name = ResourceStrings.StringTable.GetString(17950)
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = ResourceStrings.StringTable.GetString(17972)
		CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.UltraStatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
	End Sub
#End Region
End Class
End Namespace
