Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class paletteEventViewer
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
    Dim Appearance83 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Events", -1)
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(paletteEventViewer))
    Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventType")
    Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventText")
    Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventDeltaTime")
    Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EventLoad")
    Dim Appearance82 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance84 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance81 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
    Dim UltraGridColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventType")
    Dim UltraGridColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventText")
    Dim UltraGridColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventDeltaTime")
    Dim UltraGridColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EventLoad")
    Me.ugEvents = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.udsEvents = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
    CType(Me.ugEvents, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.udsEvents, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'ugEvents
    '
    Me.ugEvents.DataSource = Me.udsEvents
    Appearance83.BackColor = System.Drawing.SystemColors.Window
    Appearance83.BorderColor = System.Drawing.SystemColors.InactiveCaption
    Me.ugEvents.DisplayLayout.Appearance = Appearance83
    UltraGridColumn1.Header.VisiblePosition = 0
    UltraGridColumn2.Header.VisiblePosition = 1
    UltraGridColumn3.Header.VisiblePosition = 2
    UltraGridColumn4.Header.VisiblePosition = 3
    UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4})
    Me.ugEvents.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
    Me.ugEvents.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
    Me.ugEvents.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
    Appearance82.BackColor = System.Drawing.SystemColors.ActiveBorder
    Appearance82.BackColor2 = System.Drawing.SystemColors.ControlDark
    Appearance82.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
    Appearance82.BorderColor = System.Drawing.SystemColors.Window
    Me.ugEvents.DisplayLayout.GroupByBox.Appearance = Appearance82
    Appearance84.ForeColor = System.Drawing.SystemColors.GrayText
    Me.ugEvents.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance84
    Me.ugEvents.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
    Appearance81.BackColor = System.Drawing.SystemColors.ControlLightLight
    Appearance81.BackColor2 = System.Drawing.SystemColors.Control
    Appearance81.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
    Appearance81.ForeColor = System.Drawing.SystemColors.GrayText
    Me.ugEvents.DisplayLayout.GroupByBox.PromptAppearance = Appearance81
    Me.ugEvents.DisplayLayout.MaxColScrollRegions = 1
    Me.ugEvents.DisplayLayout.MaxRowScrollRegions = 1
    Appearance1.BackColor = System.Drawing.SystemColors.Window
    Appearance1.ForeColor = System.Drawing.SystemColors.ControlText
    Me.ugEvents.DisplayLayout.Override.ActiveCellAppearance = Appearance1
    Appearance16.BackColor = System.Drawing.SystemColors.Highlight
    Appearance16.ForeColor = System.Drawing.SystemColors.HighlightText
    Me.ugEvents.DisplayLayout.Override.ActiveRowAppearance = Appearance16
    Me.ugEvents.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
    Me.ugEvents.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
    Appearance3.BackColor = System.Drawing.SystemColors.Window
    Me.ugEvents.DisplayLayout.Override.CardAreaAppearance = Appearance3
    Appearance7.BorderColor = System.Drawing.Color.Silver
    Appearance7.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
    Me.ugEvents.DisplayLayout.Override.CellAppearance = Appearance7
    Me.ugEvents.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
    Me.ugEvents.DisplayLayout.Override.CellPadding = 0
    Appearance4.BackColor = System.Drawing.SystemColors.Control
    Appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark
    Appearance4.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
    Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
    Appearance4.BorderColor = System.Drawing.SystemColors.Window
    Me.ugEvents.DisplayLayout.Override.GroupByRowAppearance = Appearance4
    resources.ApplyResources(Appearance5, "Appearance5")
    Me.ugEvents.DisplayLayout.Override.HeaderAppearance = Appearance5
    Me.ugEvents.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
    Me.ugEvents.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
    Appearance6.BackColor = System.Drawing.SystemColors.Window
    Appearance6.BorderColor = System.Drawing.Color.Silver
    Me.ugEvents.DisplayLayout.Override.RowAppearance = Appearance6
    Me.ugEvents.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
    Appearance2.BackColor = System.Drawing.SystemColors.ControlLight
    Me.ugEvents.DisplayLayout.Override.TemplateAddRowAppearance = Appearance2
    Me.ugEvents.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
    Me.ugEvents.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
    resources.ApplyResources(Me.ugEvents, "ugEvents")
    Me.ugEvents.Name = "ugEvents"
    '
    'udsEvents
    '
    Me.udsEvents.Band.Columns.AddRange(New Object() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8})
    '
    'paletteEventViewer
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.ugEvents)
    MyBase.Name = "paletteEventViewer"
    CType(Me.ugEvents, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.udsEvents, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ugEvents As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents udsEvents As Infragistics.Win.UltraWinDataSource.UltraDataSource
End Class
