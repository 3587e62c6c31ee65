Namespace Geometry3D
Partial MustInherit Class palette3DBase
    Inherits System.Windows.Forms.UserControl

#Region "Component Designer generated code"

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Group1", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("AK_Line_Name")
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("AK_Line_Name")
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance("Panel2")
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel4 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel5 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel6 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel7 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel8 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel9 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel10 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.tgrdCells = New Infragistics.Win.UltraWinGrid.UltraCombo()
        Me.ds = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me._usb3DPalette = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        CType(Me.tgrdCells, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._usb3DPalette, System.ComponentModel.ISupportInitialize).BeginInit()
        Me._usb3DPalette.SuspendLayout()
        Me.SuspendLayout()
        '
        'tgrdCells
        '
        Me.tgrdCells.AllowDrop = True
        Appearance1.FontData.SizeInPoints = 10.0!
        Me.tgrdCells.Appearance = Appearance1
        Me.tgrdCells.AutoCompleteMode = Infragistics.Win.AutoCompleteMode.SuggestAppend
        Me.tgrdCells.AutoSuggestFilterMode = Infragistics.Win.AutoSuggestFilterMode.Contains
        Me.tgrdCells.DataSource = Me.ds
        Appearance2.BackColor = System.Drawing.SystemColors.Window
        Appearance2.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.tgrdCells.DisplayLayout.Appearance = Appearance2
        Me.tgrdCells.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
        UltraGridColumn1.Header.Editor = Nothing
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.RowLayoutColumnInfo.LabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.None
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1})
        UltraGridBand1.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout
        Me.tgrdCells.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.tgrdCells.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.tgrdCells.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance3.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance3.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance3.BorderColor = System.Drawing.SystemColors.Window
        Me.tgrdCells.DisplayLayout.GroupByBox.Appearance = Appearance3
        Appearance4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.tgrdCells.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance4
        Me.tgrdCells.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance5.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance5.BackColor2 = System.Drawing.SystemColors.Control
        Appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance5.ForeColor = System.Drawing.SystemColors.GrayText
        Me.tgrdCells.DisplayLayout.GroupByBox.PromptAppearance = Appearance5
        Me.tgrdCells.DisplayLayout.MaxColScrollRegions = 1
        Me.tgrdCells.DisplayLayout.MaxRowScrollRegions = 1
        Appearance6.BackColor = System.Drawing.SystemColors.Window
        Appearance6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tgrdCells.DisplayLayout.Override.ActiveCellAppearance = Appearance6
        Appearance7.BackColor = System.Drawing.SystemColors.Highlight
        Appearance7.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.tgrdCells.DisplayLayout.Override.ActiveRowAppearance = Appearance7
        Me.tgrdCells.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.tgrdCells.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance8.BackColor = System.Drawing.SystemColors.Window
        Me.tgrdCells.DisplayLayout.Override.CardAreaAppearance = Appearance8
        Appearance9.BorderColor = System.Drawing.Color.Silver
        Appearance9.FontData.SizeInPoints = 10.0!
        Appearance9.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.tgrdCells.DisplayLayout.Override.CellAppearance = Appearance9
        Me.tgrdCells.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.tgrdCells.DisplayLayout.Override.CellPadding = 0
        Appearance10.BackColor = System.Drawing.SystemColors.Control
        Appearance10.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance10.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance10.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance10.BorderColor = System.Drawing.SystemColors.Window
        Me.tgrdCells.DisplayLayout.Override.GroupByRowAppearance = Appearance10
        Appearance11.TextHAlignAsString = "Left"
        Me.tgrdCells.DisplayLayout.Override.HeaderAppearance = Appearance11
        Me.tgrdCells.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.tgrdCells.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance12.BackColor = System.Drawing.SystemColors.Window
        Appearance12.BorderColor = System.Drawing.Color.Silver
        Me.tgrdCells.DisplayLayout.Override.RowAppearance = Appearance12
        Me.tgrdCells.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance13.BackColor = System.Drawing.SystemColors.ControlLight
        Me.tgrdCells.DisplayLayout.Override.TemplateAddRowAppearance = Appearance13
        Me.tgrdCells.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.tgrdCells.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.tgrdCells.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.tgrdCells.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.tgrdCells.Location = New System.Drawing.Point(94, 4)
        Me.tgrdCells.MaxDropDownItems = 12
        Me.tgrdCells.MinimumSize = New System.Drawing.Size(150, 0)
        Me.tgrdCells.Name = "tgrdCells"
        Me.tgrdCells.PreferredDropDownSize = New System.Drawing.Size(0, 0)
        Me.tgrdCells.Size = New System.Drawing.Size(150, 23)
        Me.tgrdCells.StyleSetName = ""
        Me.tgrdCells.TabIndex = 3
        '
        'ds
        '
        Me.ds.Band.Columns.AddRange(New Object() {UltraDataColumn1})
        '
        'status
        '
        Me._usb3DPalette.Controls.Add(Me.tgrdCells)
        Me._usb3DPalette.Location = New System.Drawing.Point(0, 252)
        Me._usb3DPalette.Name = "status"
        Appearance14.Image = My.Resources.StatusImage1
        Appearance14.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance14.ImageVAlign = Infragistics.Win.VAlign.Middle
        UltraStatusPanel1.Appearance = Appearance14
        UltraStatusPanel1.Key = "Panel1"
        UltraStatusPanel1.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel1.Visible = False
        UltraStatusPanel1.Width = 28
        Appearance15.Image = My.Resources.StatusImage2
        Appearance15.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance15.ImageVAlign = Infragistics.Win.VAlign.Middle
        UltraStatusPanel2.Appearance = Appearance15
        UltraStatusPanel2.Key = "Panel2"
        UltraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.StateButton
        UltraStatusPanel2.Visible = False
        UltraStatusPanel2.Width = 28
        Appearance16.FontData.SizeInPoints = 10.0!
        Appearance16.TextVAlignAsString = "Middle"
        UltraStatusPanel3.Appearance = Appearance16
        UltraStatusPanel3.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel3.Key = "Panel3"
        UltraStatusPanel3.Padding = New System.Drawing.Size(5, 0)
        UltraStatusPanel3.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel3.Text = ""
        Appearance17.ImageVAlign = Infragistics.Win.VAlign.Middle
        Appearance17.TextVAlignAsString = "Middle"
        UltraStatusPanel4.Appearance = Appearance17
        UltraStatusPanel4.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel4.Control = Me.tgrdCells
        UltraStatusPanel4.Key = "Panel4"
        UltraStatusPanel4.Padding = New System.Drawing.Size(0, 2)
        UltraStatusPanel4.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Adjustable
        UltraStatusPanel4.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.ControlContainer
        UltraStatusPanel5.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel5.Key = "Panel5"
        UltraStatusPanel5.Text = ""
        UltraStatusPanel6.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel6.Key = "Panel6"
        UltraStatusPanel6.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
        UltraStatusPanel7.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel7.Key = "Panel7"
        UltraStatusPanel7.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel7.Text = ""
        UltraStatusPanel7.Visible = False
        Appearance18.TextHAlignAsString = "Center"
        Appearance18.TextVAlignAsString = "Middle"
        UltraStatusPanel8.Appearance = Appearance18
        UltraStatusPanel8.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel8.Enabled = False
        UltraStatusPanel8.Key = "Panel8"
        UltraStatusPanel8.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel8.Text = ""
        UltraStatusPanel8.ToolTipText = ""
        UltraStatusPanel8.Visible = False
        UltraStatusPanel8.Width = 30
        Appearance19.TextHAlignAsString = "Center"
        Appearance19.TextVAlignAsString = "Middle"
        UltraStatusPanel9.Appearance = Appearance19
        UltraStatusPanel9.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel9.Key = "Panel9"
        UltraStatusPanel9.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel9.Text = ""
        UltraStatusPanel9.ToolTipText = ""
        UltraStatusPanel9.Visible = False
        UltraStatusPanel9.Width = 30
        Appearance20.Image = My.Resources.StatusImage3
        Appearance20.ImageHAlign = Infragistics.Win.HAlign.Right
        UltraStatusPanel10.Appearance = Appearance20
        UltraStatusPanel10.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel10.Key = "Panel10"
        UltraStatusPanel10.Padding = New System.Drawing.Size(3, 0)
        UltraStatusPanel10.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Automatic
        UltraStatusPanel10.Text = ""
        UltraStatusPanel10.WrapText = Infragistics.Win.DefaultableBoolean.[False]
        Me._usb3DPalette.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3, UltraStatusPanel4, UltraStatusPanel5, UltraStatusPanel6, UltraStatusPanel7, UltraStatusPanel8, UltraStatusPanel9, UltraStatusPanel10})
        Me._usb3DPalette.Size = New System.Drawing.Size(547, 30)
        Me._usb3DPalette.StyleSetName = ""
        Me._usb3DPalette.TabIndex = 2
        Me._usb3DPalette.Text = ""
        Me._usb3DPalette.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraToolTipManager1
        '
        Appearance21.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Appearance21.BackGradientStyle = Infragistics.Win.GradientStyle.None
        Appearance21.BorderColor = System.Drawing.Color.Black
        Appearance21.FontData.SizeInPoints = 12.0!
        Me.UltraToolTipManager1.Appearance = Appearance21
        Me.UltraToolTipManager1.AutoPopDelay = 0
        Me.UltraToolTipManager1.ContainingControl = Me
        Me.UltraToolTipManager1.DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.WindowsVista
        Me.UltraToolTipManager1.InitialDelay = 1000000
        Me.UltraToolTipManager1.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        Appearance22.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Appearance22.FontData.SizeInPoints = 12.0!
        Me.UltraToolTipManager1.ToolTipTitleAppearance = Appearance22
        '
        'palette3DBase
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._usb3DPalette)
        Me.Name = "palette3DBase"
        Me.Size = New System.Drawing.Size(547, 282)
        CType(Me.tgrdCells, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._usb3DPalette, System.ComponentModel.ISupportInitialize).EndInit()
        Me._usb3DPalette.ResumeLayout(False)
        Me._usb3DPalette.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

    ' The controls InitializeComponent creates (the status bar is _usb3DPalette, declared with the
    ' class's other fields).
    Friend WithEvents tgrdCells As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents ds As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager


End Class

End Namespace
