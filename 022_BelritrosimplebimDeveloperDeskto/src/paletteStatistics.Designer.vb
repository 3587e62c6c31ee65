<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class paletteStatistics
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
    Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("0", -1)
    Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("name")
    Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("type")
    Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("rowcount")
    Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("columncount")
    Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("nullcolumncount")
    Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("nullrowpercent")
    Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("referencedbycount", -1, Nothing, 0, Infragistics.Win.UltraWinGrid.SortIndicator.Ascending, False)
    Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("bytecount")
    Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("rowbytecount")
    Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("cellbytecount")
    Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings1 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, "rowcount", 2, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "rowcount", 2, True)
    Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings2 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, "columncount", 3, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "columncount", 3, True)
    Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings3 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, "nullcolumncount", 4, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "nullcolumncount", 4, True)
    Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings4 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, "referencedbycount", 6, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "referencedbycount", 6, True)
    Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings5 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, "bytecount", 7, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "bytecount", 7, True)
    Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings6 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, Nothing, "rowbytecount", 8, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "rowbytecount", 8, True)
    Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim SummarySettings7 As Infragistics.Win.UltraWinGrid.SummarySettings = New Infragistics.Win.UltraWinGrid.SummarySettings("", Infragistics.Win.UltraWinGrid.SummaryType.Sum, "", "cellbytecount", 9, True, "0", 0, Infragistics.Win.UltraWinGrid.SummaryPosition.Right, "cellbytecount", 9, True)
    Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("name")
    Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("type")
    Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("rowcount")
    Dim UltraDataColumn4 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("columncount")
    Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("nullcolumncount")
    Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("nullrowpercent")
    Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("referencedbycount")
    Dim UltraDataColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("bytecount")
    Dim UltraDataColumn9 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("rowbytecount")
    Dim UltraDataColumn10 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("cellbytecount")
    Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
    Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
    Me.ugActiveModel = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.udsActiveModel = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    Me.utcMain = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
    Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
    Me.UltraTabPageControl1.SuspendLayout()
    CType(Me.ugActiveModel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.udsActiveModel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.utcMain, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.utcMain.SuspendLayout()
    Me.SuspendLayout()
    '
    'UltraTabPageControl1
    '
    Me.UltraTabPageControl1.Controls.Add(Me.ugActiveModel)
    Me.UltraTabPageControl1.Location = New System.Drawing.Point(1, 23)
    Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
    Me.UltraTabPageControl1.Size = New System.Drawing.Size(905, 508)
    '
    'ugActiveModel
    '
    Me.ugActiveModel.DataSource = Me.udsActiveModel
    Appearance1.BackColor = System.Drawing.SystemColors.Window
    Appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.ugActiveModel.DisplayLayout.Appearance = Appearance1
    UltraGridColumn1.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    UltraGridColumn1.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn1.Header.Caption = "name"
    UltraGridColumn1.Header.VisiblePosition = 0
    UltraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    UltraGridColumn2.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn2.Header.Caption = "type"
    UltraGridColumn2.Header.VisiblePosition = 1
    UltraGridColumn3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance2.TextHAlignAsString = "Right"
    UltraGridColumn3.CellAppearance = Appearance2
    UltraGridColumn3.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn3.Format = "#,##0"
    UltraGridColumn3.Header.Caption = "rowcount"
    UltraGridColumn3.Header.VisiblePosition = 2
    UltraGridColumn4.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance3.TextHAlignAsString = "Right"
    UltraGridColumn4.CellAppearance = Appearance3
    UltraGridColumn4.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn4.Format = "#,##0"
    UltraGridColumn4.Header.Caption = "columncount"
    UltraGridColumn4.Header.VisiblePosition = 3
    UltraGridColumn5.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance4.TextHAlignAsString = "Right"
    UltraGridColumn5.CellAppearance = Appearance4
    UltraGridColumn5.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn5.Format = "#,##0"
    UltraGridColumn5.Header.Caption = "nullcolumncount"
    UltraGridColumn5.Header.VisiblePosition = 4
    UltraGridColumn6.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance5.TextHAlignAsString = "Right"
    UltraGridColumn6.CellAppearance = Appearance5
    UltraGridColumn6.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn6.Format = "#,##0.00 %"
    UltraGridColumn6.Header.Caption = ""
    UltraGridColumn6.Header.VisiblePosition = 5
    UltraGridColumn6.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
    UltraGridColumn6.NullText = "0"
    UltraGridColumn7.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance6.TextHAlignAsString = "Right"
    UltraGridColumn7.CellAppearance = Appearance6
    UltraGridColumn7.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn7.Format = "#,##0"
    UltraGridColumn7.Header.Caption = "referencedby"
    UltraGridColumn7.Header.VisiblePosition = 6
    UltraGridColumn7.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
    UltraGridColumn7.NullText = "n/a"
    UltraGridColumn8.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance7.TextHAlignAsString = "Right"
    UltraGridColumn8.CellAppearance = Appearance7
    UltraGridColumn8.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn8.Format = "#,##0"
    UltraGridColumn8.Header.Caption = "bytecount"
    UltraGridColumn8.Header.VisiblePosition = 7
    UltraGridColumn8.Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
    UltraGridColumn8.NullText = "0"
    UltraGridColumn9.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance8.TextHAlignAsString = "Right"
    UltraGridColumn9.CellAppearance = Appearance8
    UltraGridColumn9.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn9.Format = "#,##0"
    UltraGridColumn9.Header.Caption = "rowbytecount"
    UltraGridColumn9.Header.VisiblePosition = 8
    UltraGridColumn10.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
    Appearance9.TextHAlignAsString = "Right"
    UltraGridColumn10.CellAppearance = Appearance9
    UltraGridColumn10.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
    UltraGridColumn10.Format = "#,##0"
    UltraGridColumn10.Header.Caption = "cellbytecount"
    UltraGridColumn10.Header.VisiblePosition = 9
    UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4, UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn9, UltraGridColumn10})
    Appearance10.TextHAlignAsString = "Right"
    SummarySettings1.Appearance = Appearance10
    SummarySettings1.DisplayFormat = "{0:#,##0}"
    SummarySettings1.GroupBySummaryValueAppearance = Appearance11
    Appearance12.TextHAlignAsString = "Right"
    SummarySettings2.Appearance = Appearance12
    SummarySettings2.DisplayFormat = "{0:#,##0}"
    SummarySettings2.GroupBySummaryValueAppearance = Appearance13
    Appearance14.TextHAlignAsString = "Right"
    SummarySettings3.Appearance = Appearance14
    SummarySettings3.DisplayFormat = "{0:#,##0}"
    SummarySettings3.GroupBySummaryValueAppearance = Appearance15
    Appearance16.TextHAlignAsString = "Right"
    SummarySettings4.Appearance = Appearance16
    SummarySettings4.DisplayFormat = "{0:#,##0}"
    SummarySettings4.GroupBySummaryValueAppearance = Appearance17
    Appearance18.TextHAlignAsString = "Right"
    SummarySettings5.Appearance = Appearance18
    SummarySettings5.DisplayFormat = "{0:#,##0}"
    SummarySettings5.GroupBySummaryValueAppearance = Appearance19
    Appearance20.TextHAlignAsString = "Right"
    SummarySettings6.Appearance = Appearance20
    SummarySettings6.DisplayFormat = "{0:#,##0}"
    SummarySettings6.GroupBySummaryValueAppearance = Appearance21
    Appearance22.TextHAlignAsString = "Right"
    SummarySettings7.Appearance = Appearance22
    SummarySettings7.DisplayFormat = "{0:#,##0}"
    SummarySettings7.GroupBySummaryValueAppearance = Appearance23
    UltraGridBand1.Summaries.AddRange(New Infragistics.Win.UltraWinGrid.SummarySettings() {SummarySettings1, SummarySettings2, SummarySettings3, SummarySettings4, SummarySettings5, SummarySettings6, SummarySettings7})
    Me.ugActiveModel.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
    Me.ugActiveModel.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
    Me.ugActiveModel.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
    Appearance24.BackColor = System.Drawing.SystemColors.ActiveBorder
    Appearance24.BackColor2 = System.Drawing.SystemColors.ControlDark
    Appearance24.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
    Appearance24.BorderColor = System.Drawing.SystemColors.Window
    Me.ugActiveModel.DisplayLayout.GroupByBox.Appearance = Appearance24
    Appearance25.ForeColor = System.Drawing.SystemColors.GrayText
    Me.ugActiveModel.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance25
    Me.ugActiveModel.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
    Appearance26.BackColor = System.Drawing.SystemColors.ControlLightLight
    Appearance26.BackColor2 = System.Drawing.SystemColors.Control
    Appearance26.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
    Appearance26.ForeColor = System.Drawing.SystemColors.GrayText
    Me.ugActiveModel.DisplayLayout.GroupByBox.PromptAppearance = Appearance26
    Me.ugActiveModel.DisplayLayout.MaxColScrollRegions = 1
    Me.ugActiveModel.DisplayLayout.MaxRowScrollRegions = 1
    Appearance27.BackColor = System.Drawing.SystemColors.Window
    Appearance27.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ugActiveModel.DisplayLayout.Override.ActiveCellAppearance = Appearance27
    Appearance28.BackColor = System.Drawing.SystemColors.Highlight
    Appearance28.ForeColor = System.Drawing.SystemColors.HighlightText
    Me.ugActiveModel.DisplayLayout.Override.ActiveRowAppearance = Appearance28
    Me.ugActiveModel.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[True]
    Me.ugActiveModel.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
    Me.ugActiveModel.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
    Appearance29.BackColor = System.Drawing.SystemColors.Window
    Me.ugActiveModel.DisplayLayout.Override.CardAreaAppearance = Appearance29
    Appearance30.BorderColor = System.Drawing.Color.Silver
    Appearance30.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
    Me.ugActiveModel.DisplayLayout.Override.CellAppearance = Appearance30
    Me.ugActiveModel.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
    Me.ugActiveModel.DisplayLayout.Override.CellPadding = 0
    Me.ugActiveModel.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
    Appearance31.BackColor = System.Drawing.SystemColors.Control
    Appearance31.BackColor2 = System.Drawing.SystemColors.ControlDark
    Appearance31.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
    Appearance31.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
    Appearance31.BorderColor = System.Drawing.SystemColors.Window
    Me.ugActiveModel.DisplayLayout.Override.GroupByRowAppearance = Appearance31
    Appearance32.TextHAlignAsString = "Left"
    Me.ugActiveModel.DisplayLayout.Override.HeaderAppearance = Appearance32
    Me.ugActiveModel.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
    Me.ugActiveModel.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
    Appearance33.BackColor = System.Drawing.SystemColors.Window
    Appearance33.BorderColor = System.Drawing.Color.Silver
    Me.ugActiveModel.DisplayLayout.Override.RowAppearance = Appearance33
    Me.ugActiveModel.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Me.ugActiveModel.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
    Appearance34.BackColor = System.Drawing.SystemColors.ControlLight
    Me.ugActiveModel.DisplayLayout.Override.TemplateAddRowAppearance = Appearance34
    Me.ugActiveModel.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
    Me.ugActiveModel.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
    Me.ugActiveModel.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
    Me.ugActiveModel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ugActiveModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ugActiveModel.Location = New System.Drawing.Point(0, 0)
    Me.ugActiveModel.Name = "ugActiveModel"
    Me.ugActiveModel.Size = New System.Drawing.Size(905, 508)
    Me.ugActiveModel.TabIndex = 0
    '
    'udsActiveModel
    '
    UltraDataColumn3.DataType = GetType(Integer)
    UltraDataColumn4.DataType = GetType(Integer)
    UltraDataColumn5.DataType = GetType(Integer)
    UltraDataColumn6.DataType = GetType(Double)
    UltraDataColumn7.DataType = GetType(Integer)
    UltraDataColumn8.DataType = GetType(Integer)
    UltraDataColumn9.DataType = GetType(Integer)
    UltraDataColumn10.DataType = GetType(Integer)
    Me.udsActiveModel.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2, UltraDataColumn3, UltraDataColumn4, UltraDataColumn5, UltraDataColumn6, UltraDataColumn7, UltraDataColumn8, UltraDataColumn9, UltraDataColumn10})
    '
    'utcMain
    '
    Me.utcMain.Controls.Add(Me.UltraTabSharedControlsPage1)
    Me.utcMain.Controls.Add(Me.UltraTabPageControl1)
    Me.utcMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.utcMain.Location = New System.Drawing.Point(0, 0)
    Me.utcMain.Name = "utcMain"
    Me.utcMain.SharedControlsPage = Me.UltraTabSharedControlsPage1
    Me.utcMain.Size = New System.Drawing.Size(909, 534)
    Me.utcMain.TabIndex = 0
    UltraTab1.Key = "connected"
    UltraTab1.TabPage = Me.UltraTabPageControl1
    UltraTab1.Text = "connected"
    Me.utcMain.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1})
    '
    'UltraTabSharedControlsPage1
    '
    Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
    Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
    Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(905, 508)
    '
    'paletteStatistics
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.utcMain)
    MyBase.Name = "paletteStatistics"
    Me.Size = New System.Drawing.Size(909, 534)
    Me.UltraTabPageControl1.ResumeLayout(False)
    CType(Me.ugActiveModel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.udsActiveModel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.utcMain, System.ComponentModel.ISupportInitialize).EndInit()
    Me.utcMain.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents utcMain As Infragistics.Win.UltraWinTabControl.UltraTabControl
  Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
  Friend WithEvents UltraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
  Friend WithEvents ugActiveModel As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents udsActiveModel As Infragistics.Win.UltraWinDataSource.UltraDataSource
End Class
