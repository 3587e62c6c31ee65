#Region " Imports "

Imports System.ComponentModel
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinToolTip

#End Region

Namespace Belritro.Simplebim.Developer.Desktop.Frame

    Partial Public Class DockFrame
        Inherits Form

#Region " Windows Form Designer generated code "

        '''<summary> 
        '''Required method for Designer support - do not modify 
        '''the contents of this method with the code editor.
        '''</summary>
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New Container

            Dim buttonTool1 As New ButtonTool("buttonTool1")
            Dim buttonTool2 As New ButtonTool("buttonTool2")
            Dim ribbonTab1 As New RibbonTab("ribbonTabStartTab")
            Dim buttonTool3 As New ButtonTool("buttonTool2")
            Dim appearance1 As New Infragistics.Win.Appearance
            Dim buttonTool4 As New ButtonTool("buttonTool1")
            Dim appearance2 As New Infragistics.Win.Appearance
            Dim appearance3 As New Infragistics.Win.Appearance
            Dim ultraStatusPanel1 As New UltraStatusPanel
            Dim appearance4 As New Infragistics.Win.Appearance
            Dim ultraStatusPanel2 As New UltraStatusPanel
            Dim ultraStatusPanel3 As New UltraStatusPanel
            Dim ultraStatusPanel4 As New UltraStatusPanel
            Dim ultraStatusPanel5 As New UltraStatusPanel
            Dim ultraStatusPanel6 As New UltraStatusPanel
            Dim ultraStatusPanel7 As New UltraStatusPanel
            Dim ultraStatusPanel8 As New UltraStatusPanel
            Dim ultraStatusPanel9 As New UltraStatusPanel
            Dim ultraStatusPanel10 As New UltraStatusPanel
            Dim ultraStatusPanel11 As New UltraStatusPanel
            Dim appearance5 As New Infragistics.Win.Appearance
            Dim ultraStatusPanel12 As New UltraStatusPanel
            Dim appearance6 As New Infragistics.Win.Appearance
            Dim ultraStatusPanel13 As New UltraStatusPanel
            Dim appearance7 As New Infragistics.Win.Appearance
            Me.dockManager = New UltraDockManager(Me.components)
            Me._DockFrameUnpinnedTabAreaLeft = New UnpinnedTabArea
            Me._DockFrameUnpinnedTabAreaRight = New UnpinnedTabArea
            Me._DockFrameUnpinnedTabAreaTop = New UnpinnedTabArea
            Me._DockFrameUnpinnedTabAreaBottom = New UnpinnedTabArea
            Me._DockFrameAutoHideControl = New AutoHideControl
            Me._DockFrame_Toolbars_Dock_Area_Left = New UltraToolbarsDockArea
            Me.menuPrincipal = New UltraToolbarsManager(Me.components)
            Me._DockFrame_Toolbars_Dock_Area_Right = New UltraToolbarsDockArea
            Me._DockFrame_Toolbars_Dock_Area_Top = New UltraToolbarsDockArea
            Me._DockFrame_Toolbars_Dock_Area_Bottom = New UltraToolbarsDockArea
            Me.innerStatusBar = New UltraStatusBar
            Me.openFileDialog = New System.Windows.Forms.OpenFileDialog
            Me.toolTipManager = New UltraToolTipManager(Me.components)
            Me.timePollingTimer = New System.Windows.Forms.Timer(Me.components)
            CType(Me.dockManager, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.menuPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.innerStatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'dockManager
            '
            Me.dockManager.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            Me.dockManager.DefaultPaneSettings.PaddingBottom = 0
            Me.dockManager.DefaultPaneSettings.PaddingLeft = 0
            Me.dockManager.DefaultPaneSettings.PaddingRight = 0
            Me.dockManager.DefaultPaneSettings.PaddingTop = 0
            Me.dockManager.DefaultPaneSettings.ShowCaption = Infragistics.Win.DefaultableBoolean.[False]
            Me.dockManager.DragIndicatorStyle = Infragistics.Win.UltraWinDock.DragIndicatorStyle.VisualStudio2008
            Me.dockManager.DragWindowColor = System.Drawing.Color.Empty
            Me.dockManager.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
            Me.dockManager.HostControl = Me
            Me.dockManager.LayoutStyle = Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.FillContainer
            Me.dockManager.NavigatorSettings.Enabled = Infragistics.Win.DefaultableBoolean.[True]
            Me.dockManager.NavigatorSettings.NavigatorStyle = Infragistics.Win.UltraWinDock.NavigatorStyle.VisualStudio2008
            Me.dockManager.ShowDisabledButtons = True
            Me.dockManager.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
            Me.dockManager.UseAppStyling = False
            Me.dockManager.SplitterBarWidth = 8
            '
            '_DockFrameUnpinnedTabAreaLeft
            '
            Me._DockFrameUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
            Me._DockFrameUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._DockFrameUnpinnedTabAreaLeft.Location = New System.Drawing.Point(8, 154)
            Me._DockFrameUnpinnedTabAreaLeft.Name = "_DockFrameUnpinnedTabAreaLeft"
            Me._DockFrameUnpinnedTabAreaLeft.Owner = Me.dockManager
            Me._DockFrameUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 512)
            Me._DockFrameUnpinnedTabAreaLeft.TabIndex = 0
            '
            '_DockFrameUnpinnedTabAreaRight
            '
            Me._DockFrameUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
            Me._DockFrameUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._DockFrameUnpinnedTabAreaRight.Location = New System.Drawing.Point(920, 154)
            Me._DockFrameUnpinnedTabAreaRight.Name = "_DockFrameUnpinnedTabAreaRight"
            Me._DockFrameUnpinnedTabAreaRight.Owner = Me.dockManager
            Me._DockFrameUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 512)
            Me._DockFrameUnpinnedTabAreaRight.TabIndex = 1
            '
            '_DockFrameUnpinnedTabAreaTop
            '
            Me._DockFrameUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
            Me._DockFrameUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._DockFrameUnpinnedTabAreaTop.Location = New System.Drawing.Point(8, 154)
            Me._DockFrameUnpinnedTabAreaTop.Name = "_DockFrameUnpinnedTabAreaTop"
            Me._DockFrameUnpinnedTabAreaTop.Owner = Me.dockManager
            Me._DockFrameUnpinnedTabAreaTop.Size = New System.Drawing.Size(912, 0)
            Me._DockFrameUnpinnedTabAreaTop.TabIndex = 2
            '
            '_DockFrameUnpinnedTabAreaBottom
            '
            Me._DockFrameUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
            Me._DockFrameUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._DockFrameUnpinnedTabAreaBottom.Location = New System.Drawing.Point(8, 666)
            Me._DockFrameUnpinnedTabAreaBottom.Name = "_DockFrameUnpinnedTabAreaBottom"
            Me._DockFrameUnpinnedTabAreaBottom.Owner = Me.dockManager
            Me._DockFrameUnpinnedTabAreaBottom.Size = New System.Drawing.Size(912, 0)
            Me._DockFrameUnpinnedTabAreaBottom.TabIndex = 3
            '
            '_DockFrameAutoHideControl
            '
            Me._DockFrameAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me._DockFrameAutoHideControl.Location = New System.Drawing.Point(32, 158)
            Me._DockFrameAutoHideControl.Name = "_DockFrameAutoHideControl"
            Me._DockFrameAutoHideControl.Owner = Me.dockManager
            Me._DockFrameAutoHideControl.Size = New System.Drawing.Size(100, 400)
            Me._DockFrameAutoHideControl.TabIndex = 4
            '
            '_DockFrame_Toolbars_Dock_Area_Left
            '
            Me._DockFrame_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._DockFrame_Toolbars_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(245, Byte), Integer))
            Me._DockFrame_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
            Me._DockFrame_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
            Me._DockFrame_Toolbars_Dock_Area_Left.InitialResizeAreaExtent = 8
            Me._DockFrame_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 54)
            Me._DockFrame_Toolbars_Dock_Area_Left.Name = "_DockFrame_Toolbars_Dock_Area_Left"
            Me._DockFrame_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(8, 642)
            Me._DockFrame_Toolbars_Dock_Area_Left.ToolbarsManager = Me.menuPrincipal
            '
            'menuPrincipal
            '
            Me.menuPrincipal.AlwaysShowMenusExpanded = False
            Me.menuPrincipal.DesignerFlags = 1
            Me.menuPrincipal.DockWithinContainer = Me
            Me.menuPrincipal.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
            Me.menuPrincipal.LockToolbars = True
            Me.menuPrincipal.MenuAnimationStyle = Infragistics.Win.UltraWinToolbars.MenuAnimationStyle.Unfold
            Me.menuPrincipal.Office2007UICompatibility = False
            Me.menuPrincipal.Ribbon.AllowAutoHide = Infragistics.Win.DefaultableBoolean.[True]
            Me.menuPrincipal.Ribbon.ApplicationMenu.ToolAreaLeft.NonInheritedTools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {buttonTool1, buttonTool2})
            Me.menuPrincipal.Ribbon.Caption = ""
            Me.menuPrincipal.Ribbon.FileMenuButtonCaption = "File"
            ribbonTab1.Caption = "روش های تولید اطلاعات و فراخوانی نرم افزارها"
            ribbonTab1.Visible = False
            Me.menuPrincipal.Ribbon.NonInheritedRibbonTabs.AddRange(New Infragistics.Win.UltraWinToolbars.RibbonTab() {ribbonTab1})
            Me.menuPrincipal.Ribbon.Visible = True
            Me.menuPrincipal.ShowFullMenusDelay = 500
            Me.menuPrincipal.Style = Infragistics.Win.UltraWinToolbars.ToolbarStyle.Office2010
            appearance1.Image = My.Resources.ToolSmallImage2
            buttonTool3.SharedPropsInternal.AppearancesSmall.Appearance = appearance1
            buttonTool3.SharedPropsInternal.Caption = "Button 2"
            buttonTool3.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
            appearance2.Image = My.Resources.ToolLargeImage1
            buttonTool4.SharedPropsInternal.AppearancesLarge.Appearance = appearance2
            appearance3.Image = My.Resources.ToolSmallImage1
            buttonTool4.SharedPropsInternal.AppearancesSmall.Appearance = appearance3
            buttonTool4.SharedPropsInternal.Caption = "Button 1"
            buttonTool4.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText
            Me.menuPrincipal.Tools.AddRange(New Infragistics.Win.UltraWinToolbars.ToolBase() {buttonTool3, buttonTool4})
            '
            '_DockFrame_Toolbars_Dock_Area_Right
            '
            Me._DockFrame_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._DockFrame_Toolbars_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(245, Byte), Integer))
            Me._DockFrame_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
            Me._DockFrame_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
            Me._DockFrame_Toolbars_Dock_Area_Right.InitialResizeAreaExtent = 8
            Me._DockFrame_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(920, 54)
            Me._DockFrame_Toolbars_Dock_Area_Right.Name = "_DockFrame_Toolbars_Dock_Area_Right"
            Me._DockFrame_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(8, 642)
            Me._DockFrame_Toolbars_Dock_Area_Right.ToolbarsManager = Me.menuPrincipal
            '
            '_DockFrame_Toolbars_Dock_Area_Top
            '
            Me._DockFrame_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._DockFrame_Toolbars_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(245, Byte), Integer))
            Me._DockFrame_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
            Me._DockFrame_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
            Me._DockFrame_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
            Me._DockFrame_Toolbars_Dock_Area_Top.Name = "_DockFrame_Toolbars_Dock_Area_Top"
            Me._DockFrame_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(928, 54)
            Me._DockFrame_Toolbars_Dock_Area_Top.ToolbarsManager = Me.menuPrincipal
            '
            '_DockFrame_Toolbars_Dock_Area_Bottom
            '
            Me._DockFrame_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Me._DockFrame_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(245, Byte), Integer))
            Me._DockFrame_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
            Me._DockFrame_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
            Me._DockFrame_Toolbars_Dock_Area_Bottom.InitialResizeAreaExtent = 8
            Me._DockFrame_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 696)
            Me._DockFrame_Toolbars_Dock_Area_Bottom.Name = "_DockFrame_Toolbars_Dock_Area_Bottom"
            Me._DockFrame_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(928, 8)
            Me._DockFrame_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.menuPrincipal
            '
            'innerStatusBar
            '
            Me.innerStatusBar.Location = New System.Drawing.Point(8, 666)
            Me.innerStatusBar.Name = "innerStatusBar"
            appearance4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
            appearance4.FontData.SizeInPoints = 11.0!
            appearance4.ForeColor = System.Drawing.Color.White
            ultraStatusPanel1.Appearance = appearance4
            ultraStatusPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ultraStatusPanel1.Key = "statusPanel1"
            ultraStatusPanel1.Padding = New System.Drawing.Size(5, 0)
            ultraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            ultraStatusPanel1.WrapText = Infragistics.Win.DefaultableBoolean.[False]
            ultraStatusPanel2.Key = "statusPanel2"
            ultraStatusPanel2.ProgressBarInfo.Style = Infragistics.Win.UltraWinProgressBar.ProgressBarStyle.Continuous
            ultraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Progress
            ultraStatusPanel3.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ultraStatusPanel3.Key = "statusPanel3"
            ultraStatusPanel3.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            ultraStatusPanel3.WrapText = Infragistics.Win.DefaultableBoolean.[False]
            ultraStatusPanel4.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ultraStatusPanel4.Key = "statusPanel4"
            ultraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
            ultraStatusPanel5.Key = "statusPanel5"
            ultraStatusPanel5.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Adjustable
            ultraStatusPanel5.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.KeyState
            ultraStatusPanel5.Visible = False
            ultraStatusPanel6.Key = "statusPanel6"
            ultraStatusPanel6.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Adjustable
            ultraStatusPanel6.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.KeyState
            ultraStatusPanel7.Key = "statusPanel7"
            ultraStatusPanel7.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Adjustable
            ultraStatusPanel7.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.KeyState
            ultraStatusPanel8.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
            ultraStatusPanel9.Key = "statusPanel9"
            ultraStatusPanel9.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            ultraStatusPanel10.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
            appearance5.Image = My.Resources.StatusPanelImage11
            ultraStatusPanel11.Appearance = appearance5
            ultraStatusPanel11.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ultraStatusPanel11.Key = "statusPanel11"
            ultraStatusPanel11.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            ultraStatusPanel11.Visible = False
            ultraStatusPanel11.WrapText = Infragistics.Win.DefaultableBoolean.[False]
            appearance6.Image = My.Resources.StatusPanelImage12
            ultraStatusPanel12.Appearance = appearance6
            ultraStatusPanel12.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ultraStatusPanel12.Key = "statusPanel12"
            ultraStatusPanel12.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            ultraStatusPanel12.Visible = False
            ultraStatusPanel12.WrapText = Infragistics.Win.DefaultableBoolean.[False]
            appearance7.Image = My.Resources.StatusPanelImage13
            ultraStatusPanel13.Appearance = appearance7
            ultraStatusPanel13.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
            ultraStatusPanel13.Key = "statusPanel13"
            ultraStatusPanel13.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
            ultraStatusPanel13.Visible = False
            Me.innerStatusBar.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {ultraStatusPanel1, ultraStatusPanel2, ultraStatusPanel3, ultraStatusPanel4, ultraStatusPanel5, ultraStatusPanel6, ultraStatusPanel7, ultraStatusPanel8, ultraStatusPanel9, ultraStatusPanel10, ultraStatusPanel11, ultraStatusPanel12, ultraStatusPanel13})
            Me.innerStatusBar.Size = New System.Drawing.Size(912, 30)
            Me.innerStatusBar.TabIndex = 16
            Me.innerStatusBar.Text = "innerStatusBar"
            Me.innerStatusBar.UseOsThemes = Infragistics.Win.DefaultableBoolean.[True]
            Me.innerStatusBar.ViewStyle = Infragistics.Win.UltraWinStatusBar.ViewStyle.Office2010
            '
            'openFileDialog
            '
            Me.openFileDialog.CheckFileExists = False
            Me.openFileDialog.FileName = "openFileDialog"
            '
            'toolTipManager
            '
            Me.toolTipManager.ContainingControl = Me
            '
            'DockFrame
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.Color.White
            Me.ClientSize = New System.Drawing.Size(928, 704)
            Me.Controls.Add(Me._DockFrameAutoHideControl)
            Me.Controls.Add(Me._DockFrameUnpinnedTabAreaLeft)
            Me.Controls.Add(Me._DockFrameUnpinnedTabAreaTop)
            Me.Controls.Add(Me._DockFrameUnpinnedTabAreaBottom)
            Me.Controls.Add(Me._DockFrameUnpinnedTabAreaRight)
            Me.Controls.Add(Me.innerStatusBar)
            Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Left)
            Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Right)
            Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Bottom)
            Me.Controls.Add(Me._DockFrame_Toolbars_Dock_Area_Top)
            Me.MinimumSize = New System.Drawing.Size(200, 100)
            Me.Name = "DockFrame"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "نرم افزار بازرسی و بررسی مدل رایانه ای روش بیمی"
            CType(Me.dockManager, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.menuPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.innerStatusBar, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
