<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class controlEventLogViewer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTreeColumnSet1 As Infragistics.Win.UltraWinTree.UltraTreeColumnSet = New Infragistics.Win.UltraWinTree.UltraTreeColumnSet()
        Dim UltraTreeNodeColumn1 As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = New Infragistics.Win.UltraWinTree.UltraTreeNodeColumn()
        Dim UltraTreeNodeColumn2 As Infragistics.Win.UltraWinTree.UltraTreeNodeColumn = New Infragistics.Win.UltraWinTree.UltraTreeNodeColumn()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(controlEventLogViewer))
        Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override()
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel7 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel8 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.utReport = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.cmsReport = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiExpandChildren = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiCollapseChildren = New System.Windows.Forms.ToolStripMenuItem()
        Me.usbFooter = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        CType(Me.utReport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsReport.SuspendLayout()
        CType(Me.usbFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'utReport
        '
        Me.utReport.ColumnSettings.AutoFitColumns = Infragistics.Win.UltraWinTree.AutoFitColumns.ResizeAllColumns
        Me.utReport.ColumnSettings.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance1.BorderColor = System.Drawing.SystemColors.Control
        Me.utReport.ColumnSettings.CellAppearance = Appearance1
        UltraTreeColumnSet1.AllowCellSizing = Infragistics.Win.UltraWinTree.LayoutSizing.Horizontal
        UltraTreeColumnSet1.AllowColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
        UltraTreeNodeColumn1.ButtonDisplayStyle = Infragistics.Win.UltraWinTree.ButtonDisplayStyle.Always
        UltraTreeNodeColumn1.DataType = GetType(String)
        UltraTreeNodeColumn1.Key = "Message"
        UltraTreeNodeColumn1.LayoutInfo.OriginX = 0
        UltraTreeNodeColumn1.LayoutInfo.OriginY = 0
        UltraTreeNodeColumn1.LayoutInfo.PreferredCellSize = New System.Drawing.Size(100, 0)
        UltraTreeNodeColumn1.LayoutInfo.SpanX = 1
        UltraTreeNodeColumn1.LayoutInfo.SpanY = 1
        UltraTreeNodeColumn1.LayoutInfo.WeightX = 100.0!
        UltraTreeNodeColumn2.ButtonDisplayStyle = Infragistics.Win.UltraWinTree.ButtonDisplayStyle.Always
        Appearance2.ImageHAlign = Infragistics.Win.HAlign.Center
        resources.ApplyResources(Appearance2, "Appearance2")
        UltraTreeNodeColumn2.CellAppearance = Appearance2
        UltraTreeNodeColumn2.DataType = GetType(System.Drawing.Image)
        UltraTreeNodeColumn2.Key = "Type"
        UltraTreeNodeColumn2.LayoutInfo.AllowCellSizing = Infragistics.Win.UltraWinTree.LayoutSizing.None
        UltraTreeNodeColumn2.LayoutInfo.AllowLabelSizing = Infragistics.Win.UltraWinTree.LayoutSizing.None
        UltraTreeNodeColumn2.LayoutInfo.MinimumCellSize = New System.Drawing.Size(20, 0)
        UltraTreeNodeColumn2.LayoutInfo.MinimumLabelSize = New System.Drawing.Size(20, 0)
        UltraTreeNodeColumn2.LayoutInfo.OriginX = 2
        UltraTreeNodeColumn2.LayoutInfo.OriginY = 0
        UltraTreeNodeColumn2.LayoutInfo.PreferredCellSize = New System.Drawing.Size(20, 0)
        UltraTreeNodeColumn2.LayoutInfo.PreferredLabelSize = New System.Drawing.Size(20, 0)
        UltraTreeNodeColumn2.LayoutInfo.SpanX = 1
        UltraTreeNodeColumn2.LayoutInfo.SpanY = 1
        UltraTreeColumnSet1.Columns.Add(UltraTreeNodeColumn1)
        UltraTreeColumnSet1.Columns.Add(UltraTreeNodeColumn2)
        UltraTreeColumnSet1.LabelPosition = Infragistics.Win.UltraWinTree.NodeLayoutLabelPosition.None
        UltraTreeColumnSet1.NodeTextColumnIndex = 0
        Me.utReport.ColumnSettings.RootColumnSet = UltraTreeColumnSet1
        Me.utReport.ContextMenuStrip = Me.cmsReport
        resources.ApplyResources(Me.utReport, "utReport")
        Me.utReport.FullRowSelect = True
        Me.utReport.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.utReport.Indent = 15
        Me.utReport.Name = "utReport"
        Me.utReport.NodeConnectorColor = System.Drawing.SystemColors.ControlDark
        Override1.SelectionType = Infragistics.Win.UltraWinTree.SelectType.[Single]
        Me.utReport.Override = Override1
        Me.utReport.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.OutlookExpress
        '
        'cmsReport
        '
        Me.cmsReport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiExpandChildren, Me.tsmiCollapseChildren})
        Me.cmsReport.Name = "cmsReport"
        Me.cmsReport.ShowImageMargin = False
        resources.ApplyResources(Me.cmsReport, "cmsReport")
        '
        'tsmiExpandChildren
        '
        Me.tsmiExpandChildren.Name = "tsmiExpandChildren"
        resources.ApplyResources(Me.tsmiExpandChildren, "tsmiExpandChildren")
        '
        'tsmiCollapseChildren
        '
        Me.tsmiCollapseChildren.Name = "tsmiCollapseChildren"
        resources.ApplyResources(Me.tsmiCollapseChildren, "tsmiCollapseChildren")
        '
        'usbFooter
        '
        resources.ApplyResources(Me.usbFooter, "usbFooter")
        Me.usbFooter.Name = "usbFooter"
        Appearance3.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.[Error]
        Appearance3.ImageHAlign = Infragistics.Win.HAlign.Left
        Appearance3.ImageVAlign = Infragistics.Win.VAlign.Middle
        resources.ApplyResources(Appearance3, "Appearance3")
        UltraStatusPanel1.Appearance = Appearance3
        UltraStatusPanel1.Checked = True
        UltraStatusPanel1.Key = "Error"
        UltraStatusPanel1.MinWidth = 70
        UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel1.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StateButton
        resources.ApplyResources(UltraStatusPanel1, "UltraStatusPanel1")
        UltraStatusPanel1.ForceApplyResources = ""
        Appearance4.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.Warning
        Appearance4.ImageHAlign = Infragistics.Win.HAlign.Left
        Appearance4.ImageVAlign = Infragistics.Win.VAlign.Middle
        resources.ApplyResources(Appearance4, "Appearance4")
        UltraStatusPanel2.Appearance = Appearance4
        UltraStatusPanel2.Checked = True
        UltraStatusPanel2.Key = "Warning"
        UltraStatusPanel2.MinWidth = 70
        UltraStatusPanel2.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StateButton
        resources.ApplyResources(UltraStatusPanel2, "UltraStatusPanel2")
        UltraStatusPanel2.ForceApplyResources = ""
        Appearance5.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.Info
        Appearance5.ImageHAlign = Infragistics.Win.HAlign.Left
        Appearance5.ImageVAlign = Infragistics.Win.VAlign.Middle
        resources.ApplyResources(Appearance5, "Appearance5")
        UltraStatusPanel3.Appearance = Appearance5
        UltraStatusPanel3.Key = "Info"
        UltraStatusPanel3.MinWidth = 70
        UltraStatusPanel3.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel3.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StateButton
        resources.ApplyResources(UltraStatusPanel3, "UltraStatusPanel3")
        UltraStatusPanel3.ForceApplyResources = ""
        Appearance6.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.Folder
        Appearance6.ImageHAlign = Infragistics.Win.HAlign.Left
        Appearance6.ImageVAlign = Infragistics.Win.VAlign.Middle
        resources.ApplyResources(Appearance6, "Appearance6")
        UltraStatusPanel4.Appearance = Appearance6
        UltraStatusPanel4.Key = "expander1"
        UltraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel4.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StateButton
        resources.ApplyResources(UltraStatusPanel4, "UltraStatusPanel4")
        UltraStatusPanel4.ForceApplyResources = ""
        Appearance7.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.Expand
        Appearance7.ImageHAlign = Infragistics.Win.HAlign.Left
        Appearance7.ImageVAlign = Infragistics.Win.VAlign.Middle
        resources.ApplyResources(Appearance7, "Appearance7")
        UltraStatusPanel5.Appearance = Appearance7
        UltraStatusPanel5.Checked = True
        UltraStatusPanel5.Key = "expander2"
        UltraStatusPanel5.MinWidth = 70
        UltraStatusPanel5.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel5.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StateButton
        resources.ApplyResources(UltraStatusPanel5, "UltraStatusPanel5")
        UltraStatusPanel5.ForceApplyResources = ""
        UltraStatusPanel6.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
        Appearance8.Image = Global.Belritro.Simplebim.Developer.Desktop.My.Resources.Resources.Copy
        Appearance8.ImageHAlign = Infragistics.Win.HAlign.Left
        Appearance8.ImageVAlign = Infragistics.Win.VAlign.Middle
        resources.ApplyResources(Appearance8, "Appearance8")
        UltraStatusPanel7.Appearance = Appearance8
        UltraStatusPanel7.Key = "Exceptions"
        UltraStatusPanel7.MinWidth = 70
        UltraStatusPanel7.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel7.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        resources.ApplyResources(UltraStatusPanel7, "UltraStatusPanel7")
        UltraStatusPanel7.ForceApplyResources = ""
        resources.ApplyResources(Appearance9, "Appearance9")
        UltraStatusPanel8.Appearance = Appearance9
        UltraStatusPanel8.Key = "ButtonAll"
        UltraStatusPanel8.MinWidth = 70
        UltraStatusPanel8.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel8.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        resources.ApplyResources(UltraStatusPanel8, "UltraStatusPanel8")
        UltraStatusPanel8.ForceApplyResources = ""
        Me.usbFooter.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5, UltraStatusPanel6, UltraStatusPanel7, UltraStatusPanel8})
        Me.usbFooter.StyleSetName = "Office2007Black"
        '
        'controlEventLogViewer
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.utReport)
        Me.Controls.Add(Me.usbFooter)
        Me.Name = "controlEventLogViewer"
        CType(Me.utReport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsReport.ResumeLayout(False)
        CType(Me.usbFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utReport As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents usbFooter As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents cmsReport As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiExpandChildren As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiCollapseChildren As System.Windows.Forms.ToolStripMenuItem

End Class
