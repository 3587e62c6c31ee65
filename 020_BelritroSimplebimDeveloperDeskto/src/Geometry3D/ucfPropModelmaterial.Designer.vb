Imports Belritro.Simplebim.Developer.Desktop
Namespace Geometry3D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucfPropModelmaterial
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GridPaletteColumn1 As Infragistics.Win.UltraColorPalette.GridPaletteColumn = New Infragistics.Win.UltraColorPalette.GridPaletteColumn()
        Dim GridPaletteColumn2 As Infragistics.Win.UltraColorPalette.GridPaletteColumn = New Infragistics.Win.UltraColorPalette.GridPaletteColumn()
        Dim GridPaletteColumn3 As Infragistics.Win.UltraColorPalette.GridPaletteColumn = New Infragistics.Win.UltraColorPalette.GridPaletteColumn()
        Dim GridPaletteColumn4 As Infragistics.Win.UltraColorPalette.GridPaletteColumn = New Infragistics.Win.UltraColorPalette.GridPaletteColumn()
        Dim GridPaletteColumn5 As Infragistics.Win.UltraColorPalette.GridPaletteColumn = New Infragistics.Win.UltraColorPalette.GridPaletteColumn()
        Dim GridPaletteColumn6 As Infragistics.Win.UltraColorPalette.GridPaletteColumn = New Infragistics.Win.UltraColorPalette.GridPaletteColumn()
        Dim GridPaletteRow1 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(0, 0, 0), System.Drawing.Color.FromArgb(147, 153, 156), System.Drawing.Color.FromArgb(185, 192, 197), System.Drawing.Color.FromArgb(216, 216, 221), System.Drawing.Color.FromArgb(235, 235, 238), System.Drawing.Color.FromArgb(245, 245, 248), System.Drawing.Color.FromArgb(255, 255, 255)})
        Dim GridPaletteRow2 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(102, 0, 6), System.Drawing.Color.FromArgb(145, 0, 5), System.Drawing.Color.FromArgb(207, 0, 15), System.Drawing.Color.FromArgb(203, 32, 46), System.Drawing.Color.FromArgb(215, 80, 91), System.Drawing.Color.FromArgb(236, 153, 159), System.Drawing.Color.FromArgb(245, 204, 207)})
        Dim GridPaletteRow3 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(124, 55, 19), System.Drawing.Color.FromArgb(176, 77, 24), System.Drawing.Color.FromArgb(242, 121, 53), System.Drawing.Color.FromArgb(238, 129, 69), System.Drawing.Color.FromArgb(242, 159, 111), System.Drawing.Color.FromArgb(250, 201, 174), System.Drawing.Color.FromArgb(252, 228, 215)})
        Dim GridPaletteRow4 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(127, 106, 16), System.Drawing.Color.FromArgb(181, 152, 20), System.Drawing.Color.FromArgb(244, 208, 63), System.Drawing.Color.FromArgb(246, 217, 101), System.Drawing.Color.FromArgb(248, 227, 140), System.Drawing.Color.FromArgb(251, 236, 178), System.Drawing.Color.FromArgb(253, 246, 217)})
        Dim GridPaletteRow5 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(66, 109, 54), System.Drawing.Color.FromArgb(92, 154, 75), System.Drawing.Color.FromArgb(135, 211, 124), System.Drawing.Color.FromArgb(145, 215, 126), System.Drawing.Color.FromArgb(171, 225, 157), System.Drawing.Color.FromArgb(198, 234, 189), System.Drawing.Color.FromArgb(231, 246, 229)})
        Dim GridPaletteRow6 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(23, 82, 38), System.Drawing.Color.FromArgb(31, 115, 52), System.Drawing.Color.FromArgb(38, 166, 91), System.Drawing.Color.FromArgb(71, 172, 101), System.Drawing.Color.FromArgb(110, 193, 137), System.Drawing.Color.FromArgb(154, 212, 173), System.Drawing.Color.FromArgb(212, 237, 222)})
        Dim GridPaletteRow7 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(27, 71, 114), System.Drawing.Color.FromArgb(36, 100, 162), System.Drawing.Color.FromArgb(52, 152, 219), System.Drawing.Color.FromArgb(80, 155, 223), System.Drawing.Color.FromArgb(118, 179, 231), System.Drawing.Color.FromArgb(160, 204, 240), System.Drawing.Color.FromArgb(214, 234, 248)})
        Dim GridPaletteRow8 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(32, 47, 91), System.Drawing.Color.FromArgb(42, 66, 127), System.Drawing.Color.FromArgb(68, 108, 179), System.Drawing.Color.FromArgb(88, 116, 184), System.Drawing.Color.FromArgb(126, 149, 201), System.Drawing.Color.FromArgb(166, 182, 220), System.Drawing.Color.FromArgb(218, 226, 240)})
        Dim GridPaletteRow9 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(46, 19, 75), System.Drawing.Color.FromArgb(63, 24, 106), System.Drawing.Color.FromArgb(102, 51, 152), System.Drawing.Color.FromArgb(113, 69, 161), System.Drawing.Color.FromArgb(145, 110, 184), System.Drawing.Color.FromArgb(180, 155, 207), System.Drawing.Color.FromArgb(243, 239, 248)})
        Dim GridPaletteRow10 As Infragistics.Win.UltraColorPalette.GridPaletteRow = New Infragistics.Win.UltraColorPalette.GridPaletteRow(New System.Drawing.Color() {System.Drawing.Color.FromArgb(78, 17, 65), System.Drawing.Color.FromArgb(104, 23, 87), System.Drawing.Color.FromArgb(131, 29, 109), System.Drawing.Color.FromArgb(156, 74, 138), System.Drawing.Color.FromArgb(181, 120, 167), System.Drawing.Color.FromArgb(205, 165, 197), System.Drawing.Color.FromArgb(230, 210, 226)})
        Me.UltraPaletteInfo = New Infragistics.Win.UltraColorPalette.UltraPaletteInfo(Me.components)
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.uchkColor = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.UltraColorPalette3D = New Infragistics.Win.UltraColorPalette.UltraColorPalette()
        Me.UltraButtonOK = New Infragistics.Win.Misc.UltraButton()
        Me.UltraButtonCancel = New Infragistics.Win.Misc.UltraButton()
        Me.upTransparency = New Infragistics.Win.Misc.UltraPanel()
        Me.tlpTransparency = New System.Windows.Forms.TableLayoutPanel()
        Me.uchkTransparency = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.utbTransparency = New Infragistics.Win.UltraWinEditors.UltraTrackBar()
        CType(Me.UltraPaletteInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpMain.SuspendLayout()
        CType(Me.uchkColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upTransparency.ClientArea.SuspendLayout()
        Me.upTransparency.SuspendLayout()
        Me.tlpTransparency.SuspendLayout()
        CType(Me.uchkTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utbTransparency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraPaletteInfo
        '
        Me.UltraPaletteInfo.AllowAlpha = Infragistics.Win.DefaultableBoolean.[False]
        GridPaletteColumn1.SpacingBefore = 2
        GridPaletteColumn2.SpacingBefore = 2
        GridPaletteColumn3.SpacingBefore = 2
        GridPaletteColumn4.SpacingBefore = 2
        GridPaletteColumn5.SpacingBefore = 2
        GridPaletteColumn6.SpacingBefore = 2
        Me.UltraPaletteInfo.Columns.Add(New Infragistics.Win.UltraColorPalette.GridPaletteColumn())
        Me.UltraPaletteInfo.Columns.Add(GridPaletteColumn1)
        Me.UltraPaletteInfo.Columns.Add(GridPaletteColumn2)
        Me.UltraPaletteInfo.Columns.Add(GridPaletteColumn3)
        Me.UltraPaletteInfo.Columns.Add(GridPaletteColumn4)
        Me.UltraPaletteInfo.Columns.Add(GridPaletteColumn5)
        Me.UltraPaletteInfo.Columns.Add(GridPaletteColumn6)
        GridPaletteRow2.SpacingBefore = 2
        GridPaletteRow3.SpacingBefore = 2
        GridPaletteRow4.SpacingBefore = 2
        GridPaletteRow5.SpacingBefore = 2
        GridPaletteRow6.SpacingBefore = 2
        GridPaletteRow7.SpacingBefore = 2
        GridPaletteRow8.SpacingBefore = 2
        GridPaletteRow9.SpacingBefore = 2
        GridPaletteRow10.SpacingBefore = 2
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow1)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow2)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow3)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow4)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow5)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow6)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow7)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow8)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow9)
        Me.UltraPaletteInfo.Rows.Add(GridPaletteRow10)
        Me.UltraPaletteInfo.ShowColorGrabber = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraPaletteInfo.ShowCustomColors = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraPaletteInfo.ShowOptionsButton = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraPaletteInfo.ShowSecondaryColor = Infragistics.Win.DefaultableBoolean.[False]
        Me.UltraPaletteInfo.ShowSwapButton = Infragistics.Win.DefaultableBoolean.[False]
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 3
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.uchkColor, 0, 0)
        Me.tlpMain.Controls.Add(Me.UltraColorPalette3D, 0, 1)
        Me.tlpMain.Controls.Add(Me.UltraButtonOK, 2, 4)
        Me.tlpMain.Controls.Add(Me.UltraButtonCancel, 1, 4)
        Me.tlpMain.Controls.Add(Me.upTransparency, 0, 2)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(4)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.Padding = New System.Windows.Forms.Padding(3)
        Me.tlpMain.RowCount = 5
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpMain.Size = New System.Drawing.Size(428, 317)
        Me.tlpMain.TabIndex = 1
        '
        'uchkColor
        '
        Me.uchkColor.AutoSize = True
        Me.uchkColor.Checked = True
        Me.uchkColor.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlpMain.SetColumnSpan(Me.uchkColor, 3)
        Me.uchkColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uchkColor.Location = New System.Drawing.Point(6, 6)
        Me.uchkColor.Name = "uchkColor"
        Me.uchkColor.Size = New System.Drawing.Size(416, 14)
        Me.uchkColor.TabIndex = 0
        Me.uchkColor.Text = ""
        '
        'UltraColorPalette3D
        '
        Me.UltraColorPalette3D.Color = System.Drawing.Color.Red
        Me.tlpMain.SetColumnSpan(Me.UltraColorPalette3D, 3)
        Me.UltraColorPalette3D.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraColorPalette3D.Location = New System.Drawing.Point(3, 23)
        Me.UltraColorPalette3D.Margin = New System.Windows.Forms.Padding(0)
        Me.UltraColorPalette3D.Name = "UltraColorPalette3D"
        Me.UltraColorPalette3D.PaletteInfo = Me.UltraPaletteInfo
        Me.UltraColorPalette3D.SecondaryColor = System.Drawing.Color.Blue
        Me.UltraColorPalette3D.Size = New System.Drawing.Size(421, 210)
        Me.UltraColorPalette3D.TabIndex = 0
        Me.UltraColorPalette3D.Text = ""
        '
        'UltraButtonOK
        '
        Me.UltraButtonOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraButtonOK.Location = New System.Drawing.Point(353, 292)
        Me.UltraButtonOK.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraButtonOK.Name = "UltraButtonOK"
        Me.UltraButtonOK.Size = New System.Drawing.Size(70, 20)
        Me.UltraButtonOK.TabIndex = 1
        Me.UltraButtonOK.Text = ""
        '
        'UltraButtonCancel
        '
        Me.UltraButtonCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraButtonCancel.Location = New System.Drawing.Point(279, 292)
        Me.UltraButtonCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.UltraButtonCancel.Name = "UltraButtonCancel"
        Me.UltraButtonCancel.Size = New System.Drawing.Size(70, 20)
        Me.UltraButtonCancel.TabIndex = 2
        Me.UltraButtonCancel.Text = ""
        '
        'upTransparency
        '
        '
        'upTransparency.ClientArea
        '
        Me.upTransparency.ClientArea.Controls.Add(Me.tlpTransparency)
        Me.tlpMain.SetColumnSpan(Me.upTransparency, 3)
        Me.upTransparency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.upTransparency.Location = New System.Drawing.Point(3, 233)
        Me.upTransparency.Margin = New System.Windows.Forms.Padding(0)
        Me.upTransparency.Name = "upTransparency"
        Me.upTransparency.Size = New System.Drawing.Size(422, 35)
        Me.upTransparency.TabIndex = 3
        '
        'tlpTransparency
        '
        Me.tlpTransparency.ColumnCount = 2
        Me.tlpTransparency.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpTransparency.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTransparency.Controls.Add(Me.uchkTransparency, 0, 0)
        Me.tlpTransparency.Controls.Add(Me.utbTransparency, 1, 0)
        Me.tlpTransparency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpTransparency.Location = New System.Drawing.Point(0, 0)
        Me.tlpTransparency.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpTransparency.Name = "tlpTransparency"
        Me.tlpTransparency.RowCount = 1
        Me.tlpTransparency.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpTransparency.Size = New System.Drawing.Size(422, 35)
        Me.tlpTransparency.TabIndex = 2
        '
        'uchkTransparency
        '
        Me.uchkTransparency.AutoSize = True
        Me.uchkTransparency.Location = New System.Drawing.Point(3, 3)
        Me.uchkTransparency.Name = "uchkTransparency"
        Me.uchkTransparency.Size = New System.Drawing.Size(90, 17)
        Me.uchkTransparency.TabIndex = 0
        Me.uchkTransparency.Text = ""
        '
        'utbTransparency
        '
        Me.utbTransparency.AutoSize = False
        Me.utbTransparency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.utbTransparency.Location = New System.Drawing.Point(99, 3)
        Me.utbTransparency.MaximumSize = New System.Drawing.Size(0, 20)
        Me.utbTransparency.MaxValue = 100
        Me.utbTransparency.Name = "utbTransparency"
        Me.utbTransparency.Size = New System.Drawing.Size(320, 20)
        Me.utbTransparency.TabIndex = 1
        Me.utbTransparency.TickmarkSettingsMajor.Extent = 8
        Me.utbTransparency.TickmarkSettingsMajor.Frequency = 25
        Me.utbTransparency.TickmarkSettingsMajor.Location = CType(1, Infragistics.Win.UltraWinEditors.TickmarkLocation)
        Me.utbTransparency.TickmarkSettingsMajor.TrackOffset = 0
        Me.utbTransparency.TickmarkSettingsMajor.Visible = Infragistics.Win.DefaultableBoolean.[True]
        Me.utbTransparency.ViewStyle = CType(3, Infragistics.Win.UltraWinEditors.TrackBarViewStyle)
        '
        'ucfPropModelmaterial
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(428, 317)
        Me.Controls.Add(Me.tlpMain)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = ""
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = ""
        CType(Me.UltraPaletteInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        CType(Me.uchkColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upTransparency.ClientArea.ResumeLayout(False)
        Me.upTransparency.ResumeLayout(False)
        Me.tlpTransparency.ResumeLayout(False)
        Me.tlpTransparency.PerformLayout()
        CType(Me.uchkTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utbTransparency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UltraPaletteInfo As Infragistics.Win.UltraColorPalette.UltraPaletteInfo
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents UltraButtonOK As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraButtonCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraColorPalette3D As Infragistics.Win.UltraColorPalette.UltraColorPalette
    Friend WithEvents upTransparency As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents tlpTransparency As TableLayoutPanel
    Friend WithEvents uchkTransparency As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents utbTransparency As Infragistics.Win.UltraWinEditors.UltraTrackBar
    Friend WithEvents uchkColor As Infragistics.Win.UltraWinEditors.UltraCheckEditor
End Class
End Namespace
