<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExportToNavisworks
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExportToNavisworks))
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Me.panelHeader = New System.Windows.Forms.Panel()
        Me.ulblHeaderDescription = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblHeaderTitle = New Infragistics.Win.Misc.UltraLabel()
        Me.upbHeaderImageSmall = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.usbMain = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.panelContent = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdBrowse = New Infragistics.Win.Misc.UltraButton()
        Me.txtFile = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtSearchSet = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.grpSettings = New Infragistics.Win.Misc.UltraGroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.ctlWriteSummarySearchSets = New Altalin.v5.Platform.UI.Resources.CtlGlyphCheck()
        Me.ctlWriteObjectsByLocation = New Altalin.v5.Platform.UI.Resources.CtlGlyphCheck()
        Me.ctlWriteUngroupedSearchSet = New Altalin.v5.Platform.UI.Resources.CtlGlyphCheck()
        Me.lblAll = New Infragistics.Win.Misc.UltraLabel()
        Me.lblUngrouped = New Infragistics.Win.Misc.UltraLabel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblLocation = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel()
        Me.comAttribute = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.panelHeader.SuspendLayout()
        Me.panelContent.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSearchSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSettings.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.comAttribute, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelHeader
        '
        Me.panelHeader.Controls.Add(Me.ulblHeaderDescription)
        Me.panelHeader.Controls.Add(Me.ulblHeaderTitle)
        Me.panelHeader.Controls.Add(Me.upbHeaderImageSmall)
        Me.panelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelHeader.Location = New System.Drawing.Point(0, 0)
        Me.panelHeader.Name = "panelHeader"
        Me.panelHeader.Size = New System.Drawing.Size(451, 54)
        Me.panelHeader.TabIndex = 3
        '
        'ulblHeaderDescription
        '
        Me.ulblHeaderDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ulblHeaderDescription.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ulblHeaderDescription.Location = New System.Drawing.Point(42, 30)
        Me.ulblHeaderDescription.Name = "ulblHeaderDescription"
        Me.ulblHeaderDescription.Size = New System.Drawing.Size(406, 21)
        Me.ulblHeaderDescription.StyleSetName = "Label_Wizard_Description"
        Me.ulblHeaderDescription.TabIndex = 8
        Me.ulblHeaderDescription.Text = "Utilize object groups and quantities in Navisworks models."
        '
        'ulblHeaderTitle
        '
        Me.ulblHeaderTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.TextVAlignAsString = "Middle"
        Me.ulblHeaderTitle.Appearance = Appearance1
        Me.ulblHeaderTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ulblHeaderTitle.Location = New System.Drawing.Point(42, 0)
        Me.ulblHeaderTitle.Name = "ulblHeaderTitle"
        Me.ulblHeaderTitle.Size = New System.Drawing.Size(402, 36)
        Me.ulblHeaderTitle.StyleSetName = "Label_Wizard_Header"
        Me.ulblHeaderTitle.TabIndex = 6
        Me.ulblHeaderTitle.Text = "Export Quantities into Navisworks"
        '
        'upbHeaderImageSmall
        '
        Appearance4.Image = CType(resources.GetObject("Appearance4.Image"), Object)
        Appearance4.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance4.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.upbHeaderImageSmall.Appearance = Appearance4
        Me.upbHeaderImageSmall.BorderShadowColor = System.Drawing.Color.Empty
        Me.upbHeaderImageSmall.Location = New System.Drawing.Point(0, 0)
        Me.upbHeaderImageSmall.Name = "upbHeaderImageSmall"
        Me.upbHeaderImageSmall.ScaleImage = Infragistics.Win.ScaleImage.Never
        Me.upbHeaderImageSmall.Size = New System.Drawing.Size(41, 48)
        Me.upbHeaderImageSmall.TabIndex = 5
        '
        'usbMain
        '
        Me.usbMain.Location = New System.Drawing.Point(0, 286)
        Me.usbMain.Name = "usbMain"
        Me.usbMain.Padding = New Infragistics.Win.UltraWinStatusBar.UIElementMargins(10, 10, 10, 10)
        UltraStatusPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
        UltraStatusPanel1.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Date
        UltraStatusPanel2.Enabled = False
        UltraStatusPanel2.Key = "EXPORT"
        UltraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel2.Text = "Export"
        UltraStatusPanel3.Key = "CANCEL"
        UltraStatusPanel3.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel3.Text = "Cancel"
        Me.usbMain.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3})
        Me.usbMain.Size = New System.Drawing.Size(451, 47)
        Me.usbMain.SizeGripVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.usbMain.TabIndex = 4
        Me.usbMain.Text = "<nothing>"
        '
        'panelContent
        '
        Me.panelContent.Controls.Add(Me.TableLayoutPanel1)
        Me.panelContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelContent.Location = New System.Drawing.Point(0, 54)
        Me.panelContent.Margin = New System.Windows.Forms.Padding(2)
        Me.panelContent.Name = "panelContent"
        Me.panelContent.Padding = New System.Windows.Forms.Padding(8, 8, 8, 3)
        Me.panelContent.Size = New System.Drawing.Size(451, 232)
        Me.panelContent.TabIndex = 5
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cmdBrowse, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFile, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtSearchSet, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.UltraLabel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.UltraLabel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.grpSettings, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 8)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(435, 221)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmdBrowse
        '
        Me.cmdBrowse.AutoSize = True
        Me.cmdBrowse.Location = New System.Drawing.Point(372, 2)
        Me.cmdBrowse.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(61, 24)
        Me.cmdBrowse.TabIndex = 0
        Me.cmdBrowse.Text = "Browse..."
        '
        'txtFile
        '
        Me.txtFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFile.Location = New System.Drawing.Point(74, 2)
        Me.txtFile.Margin = New System.Windows.Forms.Padding(10, 2, 2, 2)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(294, 21)
        Me.txtFile.TabIndex = 1
        '
        'txtSearchSet
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtSearchSet, 2)
        Me.txtSearchSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSearchSet.Location = New System.Drawing.Point(74, 30)
        Me.txtSearchSet.Margin = New System.Windows.Forms.Padding(10, 2, 2, 2)
        Me.txtSearchSet.Name = "txtSearchSet"
        Me.txtSearchSet.Size = New System.Drawing.Size(359, 21)
        Me.txtSearchSet.TabIndex = 2
        '
        'UltraLabel1
        '
        Me.UltraLabel1.AutoSize = True
        Me.UltraLabel1.Location = New System.Drawing.Point(2, 2)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(49, 14)
        Me.UltraLabel1.TabIndex = 3
        Me.UltraLabel1.Text = "File Path"
        '
        'UltraLabel2
        '
        Me.UltraLabel2.AutoSize = True
        Me.UltraLabel2.Location = New System.Drawing.Point(2, 30)
        Me.UltraLabel2.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(60, 14)
        Me.UltraLabel2.TabIndex = 4
        Me.UltraLabel2.Text = "Search Set"
        '
        'grpSettings
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.grpSettings, 3)
        Me.grpSettings.Controls.Add(Me.TableLayoutPanel2)
        Me.grpSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSettings.Location = New System.Drawing.Point(2, 55)
        Me.grpSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.grpSettings.Name = "grpSettings"
        Me.grpSettings.Size = New System.Drawing.Size(431, 164)
        Me.grpSettings.TabIndex = 5
        Me.grpSettings.Text = "Settings"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.ctlWriteSummarySearchSets, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.ctlWriteObjectsByLocation, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.ctlWriteUngroupedSearchSet, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblAll, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblUngrouped, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel3, 0, 5)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 6
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(425, 145)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'ctlWriteSummarySearchSets
        '
        Me.ctlWriteSummarySearchSets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlWriteSummarySearchSets.Checked = True
        Me.ctlWriteSummarySearchSets.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ctlWriteSummarySearchSets.GlyphInfo = New Infragistics.Win.CheckBoxImageGlyphInfo(CType(resources.GetObject("ctlWriteSummarySearchSets.GlyphInfo"), System.Drawing.Bitmap), "Custom checkbox glyphs")
        Me.ctlWriteSummarySearchSets.Location = New System.Drawing.Point(2, 11)
        Me.ctlWriteSummarySearchSets.Margin = New System.Windows.Forms.Padding(2, 11, 2, 2)
        Me.ctlWriteSummarySearchSets.Name = "ctlWriteSummarySearchSets"
        Me.ctlWriteSummarySearchSets.Size = New System.Drawing.Size(421, 20)
        Me.ctlWriteSummarySearchSets.StyleSetName = "Label_Wizard_OptionHeader"
        Me.ctlWriteSummarySearchSets.TabIndex = 5
        Me.ctlWriteSummarySearchSets.Text = "Write All Objects (recommended)"
        '
        'ctlWriteObjectsByLocation
        '
        Me.ctlWriteObjectsByLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlWriteObjectsByLocation.GlyphInfo = New Infragistics.Win.CheckBoxImageGlyphInfo(CType(resources.GetObject("ctlWriteObjectsByLocation.GlyphInfo"), System.Drawing.Bitmap), "Custom checkbox glyphs")
        Me.ctlWriteObjectsByLocation.Location = New System.Drawing.Point(2, 113)
        Me.ctlWriteObjectsByLocation.Margin = New System.Windows.Forms.Padding(2, 11, 2, 2)
        Me.ctlWriteObjectsByLocation.Name = "ctlWriteObjectsByLocation"
        Me.ctlWriteObjectsByLocation.Size = New System.Drawing.Size(421, 20)
        Me.ctlWriteObjectsByLocation.StyleSetName = "Label_Wizard_OptionHeader"
        Me.ctlWriteObjectsByLocation.TabIndex = 6
        Me.ctlWriteObjectsByLocation.Text = "Write Locations"
        '
        'ctlWriteUngroupedSearchSet
        '
        Me.ctlWriteUngroupedSearchSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlWriteUngroupedSearchSet.GlyphInfo = New Infragistics.Win.CheckBoxImageGlyphInfo(CType(resources.GetObject("ctlWriteUngroupedSearchSet.GlyphInfo"), System.Drawing.Bitmap), "Custom checkbox glyphs")
        Me.ctlWriteUngroupedSearchSet.Location = New System.Drawing.Point(2, 62)
        Me.ctlWriteUngroupedSearchSet.Margin = New System.Windows.Forms.Padding(2, 11, 2, 2)
        Me.ctlWriteUngroupedSearchSet.Name = "ctlWriteUngroupedSearchSet"
        Me.ctlWriteUngroupedSearchSet.Size = New System.Drawing.Size(421, 20)
        Me.ctlWriteUngroupedSearchSet.StyleSetName = "Label_Wizard_OptionHeader"
        Me.ctlWriteUngroupedSearchSet.TabIndex = 7
        Me.ctlWriteUngroupedSearchSet.Text = "Write Ungrouped Objects"
        '
        'lblAll
        '
        Me.lblAll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAll.AutoSize = True
        Me.lblAll.Location = New System.Drawing.Point(23, 35)
        Me.lblAll.Margin = New System.Windows.Forms.Padding(23, 2, 2, 2)
        Me.lblAll.Name = "lblAll"
        Me.lblAll.Size = New System.Drawing.Size(400, 14)
        Me.lblAll.TabIndex = 9
        Me.lblAll.Text = "Writes summary search sets for all objects and object types."
        '
        'lblUngrouped
        '
        Me.lblUngrouped.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUngrouped.AutoSize = True
        Me.lblUngrouped.Location = New System.Drawing.Point(23, 86)
        Me.lblUngrouped.Margin = New System.Windows.Forms.Padding(23, 2, 2, 2)
        Me.lblUngrouped.Name = "lblUngrouped"
        Me.lblUngrouped.Size = New System.Drawing.Size(400, 14)
        Me.lblUngrouped.TabIndex = 10
        Me.lblUngrouped.Text = "Writes a search set for all objects, which are not grouped."
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.lblLocation, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.UltraLabel3, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.comAttribute, 1, 1)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 135)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(425, 10)
        Me.TableLayoutPanel3.TabIndex = 11
        '
        'lblLocation
        '
        Me.lblLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLocation.AutoSize = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.lblLocation, 2)
        Me.lblLocation.Location = New System.Drawing.Point(23, 2)
        Me.lblLocation.Margin = New System.Windows.Forms.Padding(23, 2, 2, 2)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(400, 14)
        Me.lblLocation.TabIndex = 11
        Me.lblLocation.Text = "Divides each search set into locations based on selected property's values."
        '
        'UltraLabel3
        '
        Me.UltraLabel3.AutoSize = True
        Me.UltraLabel3.Location = New System.Drawing.Point(23, 29)
        Me.UltraLabel3.Margin = New System.Windows.Forms.Padding(23, 11, 2, 2)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Size = New System.Drawing.Size(47, 1)
        Me.UltraLabel3.TabIndex = 12
        Me.UltraLabel3.Text = "Property"
        '
        'comAttribute
        '
        Me.comAttribute.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comAttribute.Enabled = False
        Me.comAttribute.Location = New System.Drawing.Point(82, 29)
        Me.comAttribute.Margin = New System.Windows.Forms.Padding(10, 11, 2, 2)
        Me.comAttribute.Name = "comAttribute"
        Me.comAttribute.Size = New System.Drawing.Size(228, 21)
        Me.comAttribute.TabIndex = 13
        '
        'frmExportToNavisworks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(451, 333)
        Me.Controls.Add(Me.panelContent)
        Me.Controls.Add(Me.usbMain)
        Me.Controls.Add(Me.panelHeader)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExportToNavisworks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Tag = "NAVISWORKS_EXPORT"
        Me.Text = "frmExportToNavisworks"
        Me.panelHeader.ResumeLayout(False)
        Me.panelContent.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSearchSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSettings.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.comAttribute, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panelHeader As System.Windows.Forms.Panel
    Friend WithEvents ulblHeaderTitle As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upbHeaderImageSmall As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents usbMain As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents panelContent As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdBrowse As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtFile As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSearchSet As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents grpSettings As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ctlWriteSummarySearchSets As Altalin.v5.Platform.UI.Resources.CtlGlyphCheck
    Friend WithEvents ctlWriteObjectsByLocation As Altalin.v5.Platform.UI.Resources.CtlGlyphCheck
    Friend WithEvents ctlWriteUngroupedSearchSet As Altalin.v5.Platform.UI.Resources.CtlGlyphCheck
    Friend WithEvents lblAll As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblUngrouped As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblLocation As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents comAttribute As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ulblHeaderDescription As Infragistics.Win.Misc.UltraLabel
End Class
