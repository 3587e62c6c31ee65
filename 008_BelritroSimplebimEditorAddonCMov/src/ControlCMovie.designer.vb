Namespace Belritro.Simplebim.Editor.Addon.CMovie
Partial Class ControlCMovie
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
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
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.utbTimeline = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.udteTimeline = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.upMain = New Infragistics.Win.Misc.UltraPanel()
        Me.utvMain = New Infragistics.Win.UltraWinSchedule.UltraTimelineView()
        Me.cmsTimeline = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.tsmiTaskProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiSwimlaneProperty = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiClear = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiShowStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiShowEnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiShowAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.usMain = New Infragistics.Win.Misc.UltraSplitter()
        Me.upSettings = New Infragistics.Win.Misc.UltraPanel()
        Me.tlpSettings = New System.Windows.Forms.TableLayoutPanel()
        Me.ulblColor = New Infragistics.Win.Misc.UltraLabel()
        Me.uneRenderTime = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.uceHideObjects = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.ucpHighlight = New Infragistics.Win.UltraWinEditors.UltraColorPicker()
        Me.ulblHideObjects = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblDuration = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblHeader = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblFrameRate = New Infragistics.Win.Misc.UltraLabel()
        Me.uneFrameRate = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.UltraTrackBarZoom = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        Me.ulblInterval = New Infragistics.Win.Misc.UltraLabel()
        Me.ucmdPlay = New Infragistics.Win.Misc.UltraButton()
        Me.ucmdRender = New Infragistics.Win.Misc.UltraButton()
        Me.UltraGridTaskItemEditor = New Infragistics.Win.UltraWinGrid.UltraGrid()
        SetCalendarLook(New Infragistics.Win.UltraWinSchedule.UltraCalendarLook(Me._components))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        SetCalendarInfo(New Infragistics.Win.UltraWinSchedule.UltraCalendarInfo(Me._components))
        Me.tlpMain.SuspendLayout()
        CType(Me.utbTimeline, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udteTimeline, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upMain.ClientArea.SuspendLayout()
        Me.upMain.SuspendLayout()
        CType(Me.utvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTimeline.SuspendLayout()
        Me.upSettings.ClientArea.SuspendLayout()
        Me.upSettings.SuspendLayout()
        Me.tlpSettings.SuspendLayout()
        CType(Me.uneRenderTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uceHideObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ucpHighlight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uneFrameRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTrackBarZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGridTaskItemEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 4
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.utbTimeline, 1, 0)
        Me.tlpMain.Controls.Add(Me.udteTimeline, 0, 0)
        Me.tlpMain.Controls.Add(Me.upMain, 0, 1)
        Me.tlpMain.Controls.Add(Me.UltraTrackBarZoom, 0, 2)
        Me.tlpMain.Controls.Add(Me.ulblInterval, 1, 2)
        Me.tlpMain.Controls.Add(Me.ucmdPlay, 2, 2)
        Me.tlpMain.Controls.Add(Me.ucmdRender, 3, 2)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 3
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.Size = New System.Drawing.Size(972, 417)
        Me.tlpMain.TabIndex = 0
        '
        'utbTimeline
        '
        Me.tlpMain.SetColumnSpan(Me.utbTimeline, 3)
        Me.utbTimeline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utbTimeline.Location = New System.Drawing.Point(206, 5)
        Me.utbTimeline.Margin = New System.Windows.Forms.Padding(2, 5, 5, 2)
        Me.utbTimeline.Name = "utbTimeline"
        Me.utbTimeline.Size = New System.Drawing.Size(761, 29)
        Me.utbTimeline.TabIndex = 1
        '
        'udteTimeline
        '
        Me.udteTimeline.DateTime = New Date(2015, 3, 9, 0, 0, 0, 0)
        Me.udteTimeline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.udteTimeline.FormatString = "dd-MM-yyyy"
        Me.udteTimeline.Location = New System.Drawing.Point(5, 5)
        Me.udteTimeline.Margin = New System.Windows.Forms.Padding(5, 5, 2, 2)
        Me.udteTimeline.MaskInput = "dd-mm-yyyy"
        Me.udteTimeline.Name = "udteTimeline"
        Me.udteTimeline.Size = New System.Drawing.Size(197, 21)
        Me.udteTimeline.TabIndex = 5
        Me.udteTimeline.Value = New Date(2015, 3, 9, 0, 0, 0, 0)
        '
        'upMain
        '
        '
        'upMain.ClientArea
        '
        Me.upMain.ClientArea.Controls.Add(Me.utvMain)
        Me.upMain.ClientArea.Controls.Add(Me.usMain)
        Me.upMain.ClientArea.Controls.Add(Me.upSettings)
        Me.tlpMain.SetColumnSpan(Me.upMain, 4)
        Me.upMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upMain.Location = New System.Drawing.Point(3, 39)
        Me.upMain.Name = "upMain"
        Me.upMain.Size = New System.Drawing.Size(966, 343)
        Me.upMain.TabIndex = 14
        '
        'utvMain
        '
        Me.utvMain.AllowDrop = True
        Me.utvMain.AppointmentDisplaySettings.DisplayLocation = Infragistics.Win.DefaultableBoolean.[False]
        Me.utvMain.AutoAppointmentCreate = False
        Me.utvMain.AutoAppointmentDialog = False
        Me.utvMain.ContextMenuStrip = Me.cmsTimeline
        Me.utvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utvMain.Location = New System.Drawing.Point(0, 0)
        Me.utvMain.Margin = New System.Windows.Forms.Padding(0)
        Me.utvMain.Name = "utvMain"
        Appearance1.TextHAlignAsString = "Left"
        Appearance1.TextVAlignAsString = "Middle"
        Me.utvMain.OwnerHeaderAppearance = Appearance1
        Me.utvMain.OwnerHeaderTextOrientation = New Infragistics.Win.TextOrientationInfo(0, Infragistics.Win.TextFlowDirection.Horizontal)
        Me.utvMain.Size = New System.Drawing.Size(754, 343)
        Me.utvMain.StyleSetName = CStr(GetLocalizedText(1182))
        Me.utvMain.TabIndex = 0
        '
        'cmsTimeline
        '
        Me.cmsTimeline.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiTaskProperty, Me.tsmiSwimlaneProperty, Me.tsmiClear, Me.ToolStripSeparator1, Me.tsmiShowStart, Me.tsmiShowEnd, Me.tsmiShowAll})
        Me.cmsTimeline.Name = "cmsTimeline"
        Me.cmsTimeline.Size = New System.Drawing.Size(174, 142)
        '
        'tsmiTaskProperty
        '
        Me.tsmiTaskProperty.Name = "tsmiTaskProperty"
        Me.tsmiTaskProperty.Size = New System.Drawing.Size(173, 22)
        Me.tsmiTaskProperty.Text = "Task Property"
        '
        'tsmiSwimlaneProperty
        '
        Me.tsmiSwimlaneProperty.Name = "tsmiSwimlaneProperty"
        Me.tsmiSwimlaneProperty.Size = New System.Drawing.Size(173, 22)
        Me.tsmiSwimlaneProperty.Text = "Swimlane Property"
        '
        'tsmiClear
        '
        Me.tsmiClear.Name = "tsmiClear"
        Me.tsmiClear.Size = New System.Drawing.Size(173, 22)
        Me.tsmiClear.Text = "Clear"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(170, 6)
        '
        'tsmiShowStart
        '
        Me.tsmiShowStart.Name = "tsmiShowStart"
        Me.tsmiShowStart.Size = New System.Drawing.Size(173, 22)
        Me.tsmiShowStart.Text = "Show &Start"
        '
        'tsmiShowEnd
        '
        Me.tsmiShowEnd.Name = "tsmiShowEnd"
        Me.tsmiShowEnd.Size = New System.Drawing.Size(173, 22)
        Me.tsmiShowEnd.Text = "Show &End"
        '
        'tsmiShowAll
        '
        Me.tsmiShowAll.Name = "tsmiShowAll"
        Me.tsmiShowAll.Size = New System.Drawing.Size(173, 22)
        Me.tsmiShowAll.Text = "Show &All"
        '
        'usMain
        '
        Me.usMain.BackColor = System.Drawing.SystemColors.Control
        Me.usMain.Dock = System.Windows.Forms.DockStyle.Right
        Me.usMain.Location = New System.Drawing.Point(754, 0)
        Me.usMain.Name = "usMain"
        Me.usMain.RestoreExtent = 204
        Me.usMain.Size = New System.Drawing.Size(8, 343)
        Me.usMain.TabIndex = 1
        '
        'upSettings
        '
        '
        'upSettings.ClientArea
        '
        Me.upSettings.ClientArea.Controls.Add(Me.tlpSettings)
        Me.upSettings.Dock = System.Windows.Forms.DockStyle.Right
        Me.upSettings.Location = New System.Drawing.Point(762, 0)
        Me.upSettings.Name = "upSettings"
        Me.upSettings.Size = New System.Drawing.Size(204, 343)
        Me.upSettings.TabIndex = 2
        '
        'tlpSettings
        '
        Me.tlpSettings.ColumnCount = 2
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpSettings.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettings.Controls.Add(Me.ulblColor, 0, 1)
        Me.tlpSettings.Controls.Add(Me.uneRenderTime, 1, 3)
        Me.tlpSettings.Controls.Add(Me.uceHideObjects, 1, 2)
        Me.tlpSettings.Controls.Add(Me.ucpHighlight, 1, 1)
        Me.tlpSettings.Controls.Add(Me.ulblHideObjects, 0, 2)
        Me.tlpSettings.Controls.Add(Me.ulblDuration, 0, 3)
        Me.tlpSettings.Controls.Add(Me.ulblHeader, 0, 0)
        Me.tlpSettings.Controls.Add(Me.ulblFrameRate, 0, 4)
        Me.tlpSettings.Controls.Add(Me.uneFrameRate, 1, 4)
        Me.tlpSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSettings.Location = New System.Drawing.Point(0, 0)
        Me.tlpSettings.Name = "tlpSettings"
        Me.tlpSettings.RowCount = 6
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpSettings.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSettings.Size = New System.Drawing.Size(204, 343)
        Me.tlpSettings.TabIndex = 14
        '
        'ulblColor
        '
        Appearance2.TextVAlignAsString = "Middle"
        Me.ulblColor.Appearance = Appearance2
        Me.ulblColor.AutoSize = True
        Me.ulblColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblColor.Location = New System.Drawing.Point(3, 32)
        Me.ulblColor.Name = "ulblColor"
        Me.ulblColor.Size = New System.Drawing.Size(104, 21)
        Me.ulblColor.TabIndex = 0
        Me.ulblColor.Text = "Highlight color"
        '
        'uneRenderTime
        '
        Me.uneRenderTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uneRenderTime.Location = New System.Drawing.Point(115, 93)
        Me.uneRenderTime.Margin = New System.Windows.Forms.Padding(5, 5, 2, 2)
        Me.uneRenderTime.MinValue = 1
        Me.uneRenderTime.Name = "uneRenderTime"
        Me.uneRenderTime.Size = New System.Drawing.Size(87, 21)
        Me.uneRenderTime.TabIndex = 12
        Me.uneRenderTime.Value = 10
        '
        'uceHideObjects
        '
        Me.uceHideObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uceHideObjects.Location = New System.Drawing.Point(115, 58)
        Me.uceHideObjects.Margin = New System.Windows.Forms.Padding(5, 2, 2, 2)
        Me.uceHideObjects.Name = "uceHideObjects"
        Me.uceHideObjects.Size = New System.Drawing.Size(87, 28)
        Me.uceHideObjects.TabIndex = 11
        '
        'ucpHighlight
        '
        Me.ucpHighlight.Color = System.Drawing.Color.Red
        Me.ucpHighlight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucpHighlight.Location = New System.Drawing.Point(113, 32)
        Me.ucpHighlight.Name = "ucpHighlight"
        Me.ucpHighlight.Size = New System.Drawing.Size(88, 21)
        Me.ucpHighlight.TabIndex = 13
        Me.ucpHighlight.Text = CStr(GetLocalizedText(1818))
        '
        'ulblHideObjects
        '
        Appearance3.TextVAlignAsString = "Middle"
        Me.ulblHideObjects.Appearance = Appearance3
        Me.ulblHideObjects.AutoSize = True
        Me.ulblHideObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblHideObjects.Location = New System.Drawing.Point(3, 59)
        Me.ulblHideObjects.Name = "ulblHideObjects"
        Me.ulblHideObjects.Size = New System.Drawing.Size(104, 26)
        Me.ulblHideObjects.TabIndex = 0
        Me.ulblHideObjects.Text = "Hide other objects"
        '
        'ulblDuration
        '
        Appearance4.TextVAlignAsString = "Middle"
        Me.ulblDuration.Appearance = Appearance4
        Me.ulblDuration.AutoSize = True
        Me.ulblDuration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblDuration.Location = New System.Drawing.Point(3, 91)
        Me.ulblDuration.Name = "ulblDuration"
        Me.ulblDuration.Size = New System.Drawing.Size(104, 22)
        Me.ulblDuration.TabIndex = 0
        Me.ulblDuration.Text = "Duration"
        '
        'ulblHeader
        '
        Appearance5.FontData.BoldAsString = "True"
        Appearance5.TextVAlignAsString = "Middle"
        Me.ulblHeader.Appearance = Appearance5
        Me.tlpSettings.SetColumnSpan(Me.ulblHeader, 2)
        Me.ulblHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblHeader.Location = New System.Drawing.Point(3, 3)
        Me.ulblHeader.Name = "ulblHeader"
        Me.ulblHeader.Size = New System.Drawing.Size(198, 23)
        Me.ulblHeader.TabIndex = 14
        Me.ulblHeader.Text = "Header"
        '
        'ulblFrameRate
        '
        Appearance6.TextVAlignAsString = "Middle"
        Me.ulblFrameRate.Appearance = Appearance6
        Me.ulblFrameRate.AutoSize = True
        Me.ulblFrameRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblFrameRate.Location = New System.Drawing.Point(3, 119)
        Me.ulblFrameRate.Name = "ulblFrameRate"
        Me.ulblFrameRate.Size = New System.Drawing.Size(104, 22)
        Me.ulblFrameRate.TabIndex = 0
        Me.ulblFrameRate.Text = "Frame rate"
        '
        'uneFrameRate
        '
        Me.uneFrameRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uneFrameRate.Location = New System.Drawing.Point(115, 121)
        Me.uneFrameRate.Margin = New System.Windows.Forms.Padding(5, 5, 2, 2)
        Me.uneFrameRate.MinValue = 1
        Me.uneFrameRate.Name = "uneFrameRate"
        Me.uneFrameRate.Size = New System.Drawing.Size(87, 21)
        Me.uneFrameRate.TabIndex = 12
        Me.uneFrameRate.Value = 25
        '
        'UltraTrackBarZoom
        '
        Me.UltraTrackBarZoom.LargeChange = 1
        Me.UltraTrackBarZoom.Location = New System.Drawing.Point(2, 387)
        Me.UltraTrackBarZoom.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.UltraTrackBarZoom.Name = "UltraTrackBarZoom"
        Me.UltraTrackBarZoom.Size = New System.Drawing.Size(200, 27)
        Me.UltraTrackBarZoom.TabIndex = 4
        Me.UltraTrackBarZoom.TrackThickness = 0
        '
        'ulblInterval
        '
        Appearance7.TextVAlignAsString = "Middle"
        Me.ulblInterval.Appearance = Appearance7
        Me.ulblInterval.Location = New System.Drawing.Point(207, 388)
        Me.ulblInterval.Name = "ulblInterval"
        Me.ulblInterval.Size = New System.Drawing.Size(152, 26)
        Me.ulblInterval.TabIndex = 13
        Me.ulblInterval.Text = "Interval"
        '
        'ucmdPlay
        '
        Appearance8.Image = Icons.ImageSource.Play_32x32()
        Me.ucmdPlay.Appearance = Appearance8
        Me.ucmdPlay.Location = New System.Drawing.Point(824, 387)
        Me.ucmdPlay.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ucmdPlay.Name = "ucmdPlay"
        Me.ucmdPlay.Size = New System.Drawing.Size(71, 28)
        Me.ucmdPlay.TabIndex = 6
        Me.ucmdPlay.Text = "Stop"
        '
        'ucmdRender
        '
        Appearance9.Image = Icons.ImageSource.Render_32x32()
        Me.ucmdRender.Appearance = Appearance9
        Me.ucmdRender.Location = New System.Drawing.Point(899, 387)
        Me.ucmdRender.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ucmdRender.Name = "ucmdRender"
        Me.ucmdRender.Size = New System.Drawing.Size(71, 28)
        Me.ucmdRender.TabIndex = 7
        Me.ucmdRender.Text = "Render"
        '
        'UltraGridTaskItemEditor
        '
        Me.UltraGridTaskItemEditor.AllowDrop = True
        Appearance10.BackColor = System.Drawing.SystemColors.Window
        Appearance10.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UltraGridTaskItemEditor.DisplayLayout.Appearance = Appearance10
        Me.UltraGridTaskItemEditor.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        Me.UltraGridTaskItemEditor.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraGridTaskItemEditor.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraGridTaskItemEditor.DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
        Appearance11.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance11.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance11.BorderColor = System.Drawing.SystemColors.Window
        Me.UltraGridTaskItemEditor.DisplayLayout.GroupByBox.Appearance = Appearance11
        Appearance12.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UltraGridTaskItemEditor.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance12
        Me.UltraGridTaskItemEditor.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance13.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance13.BackColor2 = System.Drawing.SystemColors.Control
        Appearance13.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance13.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UltraGridTaskItemEditor.DisplayLayout.GroupByBox.PromptAppearance = Appearance13
        Me.UltraGridTaskItemEditor.DisplayLayout.MaxColScrollRegions = 1
        Me.UltraGridTaskItemEditor.DisplayLayout.MaxRowScrollRegions = 1
        Appearance14.BackColor = System.Drawing.SystemColors.Window
        Appearance14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.ActiveCellAppearance = Appearance14
        Appearance15.BackColor = System.Drawing.SystemColors.Highlight
        Appearance15.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.ActiveRowAppearance = Appearance15
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[True]
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance16.BackColor = System.Drawing.SystemColors.Window
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.CardAreaAppearance = Appearance16
        Appearance17.BorderColor = System.Drawing.Color.Silver
        Appearance17.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.CellAppearance = Appearance17
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.CellPadding = 0
        Appearance18.BackColor = System.Drawing.SystemColors.Control
        Appearance18.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance18.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance18.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance18.BorderColor = System.Drawing.SystemColors.Window
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.GroupByRowAppearance = Appearance18
        Appearance19.TextHAlignAsString = "Left"
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.HeaderAppearance = Appearance19
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance20.BackColor = System.Drawing.SystemColors.Window
        Appearance20.BorderColor = System.Drawing.Color.Silver
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.RowAppearance = Appearance20
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[True]
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
        Appearance21.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UltraGridTaskItemEditor.DisplayLayout.Override.TemplateAddRowAppearance = Appearance21
        Me.UltraGridTaskItemEditor.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UltraGridTaskItemEditor.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UltraGridTaskItemEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGridTaskItemEditor.Location = New System.Drawing.Point(0, 0)
        Me.UltraGridTaskItemEditor.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.UltraGridTaskItemEditor.Name = "UltraGridTaskItemEditor"
        Me.UltraGridTaskItemEditor.Size = New System.Drawing.Size(96, 100)
        Me.UltraGridTaskItemEditor.TabIndex = 2
        Me.UltraGridTaskItemEditor.Text = "UltraGrid1"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.tlpMain)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.UltraGridTaskItemEditor)
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Size = New System.Drawing.Size(972, 417)
        Me.SplitContainer1.SplitterDistance = 617
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 3
        '
        'CalendarInfo
        '
        GetCalendarInfo().DataBindingsForAppointments.BindingContextControl = Me
        GetCalendarInfo().DataBindingsForOwners.BindingContextControl = Me
        '
        'ControlCMovie
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "ControlCMovie"
        Me.Size = New System.Drawing.Size(972, 417)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        CType(Me.utbTimeline, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udteTimeline, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upMain.ClientArea.ResumeLayout(False)
        Me.upMain.ResumeLayout(False)
        CType(Me.utvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTimeline.ResumeLayout(False)
        Me.upSettings.ClientArea.ResumeLayout(False)
        Me.upSettings.ResumeLayout(False)
        Me.tlpSettings.ResumeLayout(False)
        Me.tlpSettings.PerformLayout()
        CType(Me.uneRenderTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uceHideObjects, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ucpHighlight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uneFrameRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTrackBarZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGridTaskItemEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
