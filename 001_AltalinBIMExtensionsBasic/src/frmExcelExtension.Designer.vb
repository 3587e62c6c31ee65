<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelExtension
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
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExcelExtension))
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel2 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraStatusPanel3 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblLocation = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel()
        Me.comAttribute = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.uwgAttribute = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.lblQuantities = New Infragistics.Win.Misc.UltraLabel()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.comObjectType = New Infragistics.Win.UltraWinGrid.UltraCombo()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdSelectAll = New Infragistics.Win.Misc.UltraButton()
        Me.cmdClearAll = New Infragistics.Win.Misc.UltraButton()
        Me.UltraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.uchkWriteComments = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uchkWriteObjectTypes = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.uchkWriteFlags = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.panelHeader = New System.Windows.Forms.Panel()
        Me.ulblHeaderTitle = New Infragistics.Win.Misc.UltraLabel()
        Me.upbHeaderImageSmall = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.usbMain = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        Me.panelContent = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdBrowse = New Infragistics.Win.Misc.UltraButton()
        Me.txtFile = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.grpSettings = New Infragistics.Win.Misc.UltraGroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tabSettings = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.UltraTabPageControl1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.comAttribute, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        CType(Me.uwgAttribute, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel5.SuspendLayout()
        CType(Me.comObjectType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        CType(Me.uchkWriteComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uchkWriteObjectTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uchkWriteFlags, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelHeader.SuspendLayout()
        CType(Me.usbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelContent.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grpSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSettings.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.tabSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.TableLayoutPanel3)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(11, 33)
        Me.UltraTabPageControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(500, 308)
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.lblLocation, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.UltraLabel3, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.comAttribute, 1, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(500, 308)
        Me.TableLayoutPanel3.TabIndex = 12
        '
        'lblLocation
        '
        Me.lblLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLocation.AutoSize = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.lblLocation, 2)
        Me.lblLocation.Location = New System.Drawing.Point(2, 2)
        Me.lblLocation.Margin = New System.Windows.Forms.Padding(2)
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(496, 14)
        Me.lblLocation.TabIndex = 11
        Me.lblLocation.Text = "Divides each row's total quantity into locations based on selected property's valu"& _
            "es."
        '
        'UltraLabel3
        '
        Me.UltraLabel3.AutoSize = True
        Me.UltraLabel3.Location = New System.Drawing.Point(2, 29)
        Me.UltraLabel3.Margin = New System.Windows.Forms.Padding(2, 11, 2, 2)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Size = New System.Drawing.Size(47, 14)
        Me.UltraLabel3.TabIndex = 12
        Me.UltraLabel3.Text = "Property"
        '
        'comAttribute
        '
        Me.comAttribute.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comAttribute.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comAttribute.Location = New System.Drawing.Point(61, 29)
        Me.comAttribute.Margin = New System.Windows.Forms.Padding(10, 11, 2, 2)
        Me.comAttribute.Name = "comAttribute"
        Me.comAttribute.Size = New System.Drawing.Size(437, 21)
        Me.comAttribute.TabIndex = 13
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.TableLayoutPanel4)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl2.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(500, 308)
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.uwgAttribute, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.lblQuantities, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel5, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.TableLayoutPanel7, 0, 3)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 4
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(500, 308)
        Me.TableLayoutPanel4.TabIndex = 0
        '
        'uwgAttribute
        '
        Me.uwgAttribute.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uwgAttribute.Location = New System.Drawing.Point(2, 71)
        Me.uwgAttribute.Margin = New System.Windows.Forms.Padding(2)
        Me.uwgAttribute.Name = "uwgAttribute"
        Me.uwgAttribute.Size = New System.Drawing.Size(496, 195)
        Me.uwgAttribute.TabIndex = 16
        Me.uwgAttribute.Tag = ""
        Me.uwgAttribute.Text = "UltraGrid1"
        '
        'lblQuantities
        '
        Me.lblQuantities.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblQuantities.AutoSize = True
        Me.TableLayoutPanel4.SetColumnSpan(Me.lblQuantities, 2)
        Me.lblQuantities.Location = New System.Drawing.Point(2, 2)
        Me.lblQuantities.Margin = New System.Windows.Forms.Padding(2, 2, 2, 5)
        Me.lblQuantities.Name = "lblQuantities"
        Me.lblQuantities.Size = New System.Drawing.Size(496, 27)
        Me.lblQuantities.TabIndex = 12
        Me.lblQuantities.Text = "All rows have at least one quantity, which is the default quantity for the group’"& _
            "s object type. You can also specify, if you want to write other quantities for ea"& _
            "ch object type and group."
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.comObjectType, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.UltraLabel2, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 37)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(494, 29)
        Me.TableLayoutPanel5.TabIndex = 13
        '
        'comObjectType
        '
        Me.comObjectType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.comObjectType.Location = New System.Drawing.Point(62, 2)
        Me.comObjectType.Margin = New System.Windows.Forms.Padding(21, 2, 2, 2)
        Me.comObjectType.Name = "comObjectType"
        Me.comObjectType.Size = New System.Drawing.Size(430, 22)
        Me.comObjectType.TabIndex = 15
        '
        'UltraLabel2
        '
        Me.UltraLabel2.AutoSize = True
        Me.UltraLabel2.Location = New System.Drawing.Point(2, 2)
        Me.UltraLabel2.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(37, 14)
        Me.UltraLabel2.TabIndex = 4
        Me.UltraLabel2.Text = "Object"
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 3
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.cmdSelectAll, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.cmdClearAll, 2, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 271)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(494, 34)
        Me.TableLayoutPanel7.TabIndex = 17
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdSelectAll.Location = New System.Drawing.Point(310, 6)
        Me.cmdSelectAll.Margin = New System.Windows.Forms.Padding(4, 6, 2, 2)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.Size = New System.Drawing.Size(89, 26)
        Me.cmdSelectAll.TabIndex = 1
        Me.cmdSelectAll.Text = "Select all"
        '
        'cmdClearAll
        '
        Me.cmdClearAll.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdClearAll.Location = New System.Drawing.Point(406, 6)
        Me.cmdClearAll.Margin = New System.Windows.Forms.Padding(4, 6, 2, 2)
        Me.cmdClearAll.Name = "cmdClearAll"
        Me.cmdClearAll.Size = New System.Drawing.Size(86, 26)
        Me.cmdClearAll.TabIndex = 2
        Me.cmdClearAll.Text = "Clear all"
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Controls.Add(Me.TableLayoutPanel6)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl3.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(500, 308)
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.uchkWriteComments, 0, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.uchkWriteObjectTypes, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.uchkWriteFlags, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 3
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(500, 308)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'uchkWriteComments
        '
        Me.uchkWriteComments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uchkWriteComments.Checked = True
        Me.uchkWriteComments.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableLayoutPanel6.SetColumnSpan(Me.uchkWriteComments, 2)
        Me.uchkWriteComments.Location = New System.Drawing.Point(2, 62)
        Me.uchkWriteComments.Margin = New System.Windows.Forms.Padding(2)
        Me.uchkWriteComments.Name = "uchkWriteComments"
        Me.uchkWriteComments.Size = New System.Drawing.Size(496, 20)
        Me.uchkWriteComments.TabIndex = 11
        Me.uchkWriteComments.Text = "Write comments"
        '
        'uchkWriteObjectTypes
        '
        Me.uchkWriteObjectTypes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uchkWriteObjectTypes.Checked = True
        Me.uchkWriteObjectTypes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableLayoutPanel6.SetColumnSpan(Me.uchkWriteObjectTypes, 2)
        Me.uchkWriteObjectTypes.Location = New System.Drawing.Point(2, 32)
        Me.uchkWriteObjectTypes.Margin = New System.Windows.Forms.Padding(2)
        Me.uchkWriteObjectTypes.Name = "uchkWriteObjectTypes"
        Me.uchkWriteObjectTypes.Size = New System.Drawing.Size(496, 20)
        Me.uchkWriteObjectTypes.TabIndex = 10
        Me.uchkWriteObjectTypes.Text = "Write object types"
        '
        'uchkWriteFlags
        '
        Me.uchkWriteFlags.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uchkWriteFlags.Checked = True
        Me.uchkWriteFlags.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableLayoutPanel6.SetColumnSpan(Me.uchkWriteFlags, 2)
        Me.uchkWriteFlags.Location = New System.Drawing.Point(2, 2)
        Me.uchkWriteFlags.Margin = New System.Windows.Forms.Padding(2)
        Me.uchkWriteFlags.Name = "uchkWriteFlags"
        Me.uchkWriteFlags.Size = New System.Drawing.Size(496, 20)
        Me.uchkWriteFlags.TabIndex = 9
        Me.uchkWriteFlags.Text = "Write flags"
        '
        'panelHeader
        '
        Me.panelHeader.BackColor = System.Drawing.Color.White
        Me.panelHeader.Controls.Add(Me.ulblHeaderTitle)
        Me.panelHeader.Controls.Add(Me.upbHeaderImageSmall)
        Me.panelHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelHeader.Location = New System.Drawing.Point(0, 0)
        Me.panelHeader.Name = "panelHeader"
        Me.panelHeader.Size = New System.Drawing.Size(564, 40)
        Me.panelHeader.TabIndex = 4
        '
        'ulblHeaderTitle
        '
        Me.ulblHeaderTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.TextVAlignAsString = "Middle"
        Me.ulblHeaderTitle.Appearance = Appearance1
        Me.ulblHeaderTitle.Location = New System.Drawing.Point(47, 0)
        Me.ulblHeaderTitle.Name = "ulblHeaderTitle"
        Me.ulblHeaderTitle.Size = New System.Drawing.Size(517, 40)
        Me.ulblHeaderTitle.StyleSetName = "Label_Dialog_Header"
        Me.ulblHeaderTitle.TabIndex = 6
        Me.ulblHeaderTitle.Text = "Export Groups to Excel"
        '
        'upbHeaderImageSmall
        '
        Appearance2.Image = resources.GetObject("Appearance2.Image")
        Appearance2.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance2.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.upbHeaderImageSmall.Appearance = Appearance2
        Me.upbHeaderImageSmall.BorderShadowColor = System.Drawing.Color.Empty
        Me.upbHeaderImageSmall.Location = New System.Drawing.Point(0, 0)
        Me.upbHeaderImageSmall.Name = "upbHeaderImageSmall"
        Me.upbHeaderImageSmall.ScaleImage = Infragistics.Win.ScaleImage.Never
        Me.upbHeaderImageSmall.Size = New System.Drawing.Size(41, 40)
        Me.upbHeaderImageSmall.TabIndex = 5
        '
        'usbMain
        '
        Me.usbMain.Location = New System.Drawing.Point(0, 470)
        Me.usbMain.Name = "usbMain"
        Me.usbMain.Padding = New Infragistics.Win.UltraWinStatusBar.UIElementMargins(10, 10, 10, 10)
        UltraStatusPanel1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        UltraStatusPanel1.SizingMode = Infragistics.Win.UltraWinStatusBar.PanelSizingMode.Spring
        UltraStatusPanel1.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Spacer
        UltraStatusPanel2.Enabled = False
        UltraStatusPanel2.Key = "EXPORT"
        UltraStatusPanel2.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel2.Text = "Export"
        UltraStatusPanel3.Key = "CANCEL"
        UltraStatusPanel3.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Button
        UltraStatusPanel3.Text = "Cancel"
        Me.usbMain.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1, UltraStatusPanel2, UltraStatusPanel3})
        Me.usbMain.Size = New System.Drawing.Size(564, 47)
        Me.usbMain.SizeGripVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.usbMain.TabIndex = 5
        Me.usbMain.Text = "<nothing>"
        '
        'panelContent
        '
        Me.panelContent.Controls.Add(Me.TableLayoutPanel1)
        Me.panelContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelContent.Location = New System.Drawing.Point(0, 40)
        Me.panelContent.Margin = New System.Windows.Forms.Padding(2)
        Me.panelContent.Name = "panelContent"
        Me.panelContent.Padding = New System.Windows.Forms.Padding(8, 8, 8, 3)
        Me.panelContent.Size = New System.Drawing.Size(564, 430)
        Me.panelContent.TabIndex = 6
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cmdBrowse, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFile, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.UltraLabel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.grpSettings, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 8)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(548, 419)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'cmdBrowse
        '
        Me.cmdBrowse.AutoSize = True
        Me.cmdBrowse.Location = New System.Drawing.Point(485, 2)
        Me.cmdBrowse.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(61, 24)
        Me.cmdBrowse.TabIndex = 0
        Me.cmdBrowse.Text = "Browse..."
        '
        'txtFile
        '
        Me.txtFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFile.Location = New System.Drawing.Point(63, 2)
        Me.txtFile.Margin = New System.Windows.Forms.Padding(10, 2, 2, 2)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(418, 21)
        Me.txtFile.TabIndex = 1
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
        'grpSettings
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.grpSettings, 3)
        Me.grpSettings.Controls.Add(Me.TableLayoutPanel2)
        Me.grpSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSettings.Location = New System.Drawing.Point(2, 30)
        Me.grpSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.grpSettings.Name = "grpSettings"
        Me.grpSettings.Size = New System.Drawing.Size(544, 387)
        Me.grpSettings.TabIndex = 5
        Me.grpSettings.Text = "Settings"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.tabSettings, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 16)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(538, 368)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.tabSettings.Controls.Add(Me.UltraTabPageControl1)
        Me.tabSettings.Controls.Add(Me.UltraTabPageControl2)
        Me.tabSettings.Controls.Add(Me.UltraTabPageControl3)
        Me.tabSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabSettings.Location = New System.Drawing.Point(7, 7)
        Me.tabSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.tabSettings.Size = New System.Drawing.Size(524, 354)
        Me.tabSettings.StyleSetName = "Tabs_About"
        Me.tabSettings.TabIndex = 4
        Me.tabSettings.TabPageMargins.Bottom = 10
        Me.tabSettings.TabPageMargins.Left = 10
        Me.tabSettings.TabPageMargins.Right = 10
        Me.tabSettings.TabPageMargins.Top = 10
        UltraTab1.Key = "LOCATIONS"
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "Locations"
        UltraTab2.Key = "QUANTITIES"
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "Quantities"
        UltraTab3.Key = "ADVANCED"
        UltraTab3.TabPage = Me.UltraTabPageControl3
        UltraTab3.Text = "Advanced"
        Me.tabSettings.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(500, 308)
        '
        'frmExcelExtension
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 517)
        Me.Controls.Add(Me.panelContent)
        Me.Controls.Add(Me.usbMain)
        Me.Controls.Add(Me.panelHeader)
        Me.Name = "frmExcelExtension"
        Me.Text = "frmExcelExtension"
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.UltraTabPageControl1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.comAttribute, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        CType(Me.uwgAttribute, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        CType(Me.comObjectType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        CType(Me.uchkWriteComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uchkWriteObjectTypes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uchkWriteFlags, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelHeader.ResumeLayout(False)
        CType(Me.usbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelContent.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.txtFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grpSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSettings.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.tabSettings, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panelHeader As System.Windows.Forms.Panel
    Friend WithEvents ulblHeaderTitle As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents upbHeaderImageSmall As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents usbMain As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents panelContent As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdBrowse As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtFile As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents grpSettings As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tabSettings As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents UltraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblLocation As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents comAttribute As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblQuantities As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents comObjectType As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents uwgAttribute As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents uchkWriteFlags As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents uchkWriteComments As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents uchkWriteObjectTypes As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdSelectAll As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdClearAll As Infragistics.Win.Misc.UltraButton
End Class
