<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class control3DPointDisplay
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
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
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.ulblX = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblZ = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblY = New Infragistics.Win.Misc.UltraLabel()
        Me.uceUnit = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.ulblValueX = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblValueY = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblValueZ = New Infragistics.Win.Misc.UltraLabel()
        Me.tlpMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 82.0!))
        Me.tlpMain.Controls.Add(Me.ulblX, 0, 1)
        Me.tlpMain.Controls.Add(Me.ulblZ, 0, 3)
        Me.tlpMain.Controls.Add(Me.ulblY, 0, 2)
        Me.tlpMain.Controls.Add(Me.uceUnit, 0, 0)
        Me.tlpMain.Controls.Add(Me.ulblValueX, 1, 1)
        Me.tlpMain.Controls.Add(Me.ulblValueY, 1, 2)
        Me.tlpMain.Controls.Add(Me.ulblValueZ, 1, 3)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 4
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.tlpMain.Size = New System.Drawing.Size(353, 104)
        Me.tlpMain.TabIndex = 0
        '
        'ulblX
        '
        Me.ulblX.Appearance.FontData.SizeInPoints = 9.0!
        Appearance1.TextHAlignAsString = "Far"
        Appearance1.TextVAlignAsString = "Middle"
        Me.ulblX.Appearance = Appearance1
        Me.ulblX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblX.Location = New System.Drawing.Point(5, 35)
        Me.ulblX.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblX.Name = "ulblX"
        Me.ulblX.Size = New System.Drawing.Size(54, 14)
        Me.ulblX.TabIndex = 0
        Me.ulblX.Text = "X"
        '
        'ulblZ
        '
        Me.ulblZ.Appearance.FontData.SizeInPoints = 9.0!
        Appearance2.TextHAlignAsString = "Far"
        Appearance2.TextVAlignAsString = "Middle"
        Me.ulblZ.Appearance = Appearance2
        Me.ulblZ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblZ.Location = New System.Drawing.Point(5, 83)
        Me.ulblZ.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblZ.Name = "ulblZ"
        Me.ulblZ.Size = New System.Drawing.Size(54, 16)
        Me.ulblZ.TabIndex = 0
        Me.ulblZ.Text = "Z"
        '
        'ulblY
        '
        Me.ulblY.Appearance.FontData.SizeInPoints = 9.0!
        Appearance3.TextHAlignAsString = "Far"
        Appearance3.TextVAlignAsString = "Middle"
        Me.ulblY.Appearance = Appearance3
        Me.ulblY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblY.Location = New System.Drawing.Point(5, 59)
        Me.ulblY.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblY.Name = "ulblY"
        Me.ulblY.Size = New System.Drawing.Size(54, 14)
        Me.ulblY.TabIndex = 0
        Me.ulblY.Text = "Y"
        '
        'uceUnit
        '
        Me.tlpMain.SetColumnSpan(Me.uceUnit, 2)
        Me.uceUnit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uceUnit.Location = New System.Drawing.Point(3, 3)
        Me.uceUnit.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.uceUnit.Name = "uceUnit"
        Me.uceUnit.NullText = "[Unit]"
        Me.uceUnit.ReadOnly = True
        Me.uceUnit.Size = New System.Drawing.Size(347, 26)
        Me.uceUnit.Sorted = True
        Me.uceUnit.TabIndex = 1
        Me.uceUnit.TabStop = False
        '
        'ulblValueX
        '
        Appearance4.TextHAlignAsString = "Far"
        Appearance4.TextVAlignAsString = "Middle"
        Me.ulblValueX.Appearance = Appearance4
        Me.ulblValueX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblValueX.Location = New System.Drawing.Point(86, 35)
        Me.ulblValueX.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblValueX.Name = "ulblValueX"
        Me.ulblValueX.Size = New System.Drawing.Size(260, 14)
        Me.ulblValueX.TabIndex = 0
        Me.ulblValueX.Text = "-"
        '
        'ulblValueY
        '
        Appearance5.TextHAlignAsString = "Far"
        Appearance5.TextVAlignAsString = "Middle"
        Me.ulblValueY.Appearance = Appearance5
        Me.ulblValueY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblValueY.Location = New System.Drawing.Point(86, 59)
        Me.ulblValueY.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblValueY.Name = "ulblValueY"
        Me.ulblValueY.Size = New System.Drawing.Size(260, 14)
        Me.ulblValueY.TabIndex = 0
        Me.ulblValueY.Text = "-"
        '
        'ulblValueZ
        '
        Appearance6.TextHAlignAsString = "Far"
        Appearance6.TextVAlignAsString = "Middle"
        Me.ulblValueZ.Appearance = Appearance6
        Me.ulblValueZ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblValueZ.Location = New System.Drawing.Point(86, 83)
        Me.ulblValueZ.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblValueZ.Name = "ulblValueZ"
        Me.ulblValueZ.Size = New System.Drawing.Size(260, 16)
        Me.ulblValueZ.TabIndex = 0
        Me.ulblValueZ.Text = "-"
        '
        'control3DPointDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "control3DPointDisplay"
        Me.Size = New System.Drawing.Size(353, 104)
        Me.tlpMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents ulblX As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblZ As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblY As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uceUnit As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents ulblValueX As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblValueY As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblValueZ As Infragistics.Win.Misc.UltraLabel
End Class
