<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class control3DPointInput
    Inherits System.Windows.Forms.UserControl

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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
<System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.ulblX = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblY = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblZ = New Infragistics.Win.Misc.UltraLabel()
        Me.uceUnit = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.uneX = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.uneY = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.uneZ = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.tlpMain.SuspendLayout()
        CType(Me.uceUnit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uneX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uneY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uneZ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 82.0!))
        Me.tlpMain.Controls.Add(Me.uceUnit, 0, 0)
        Me.tlpMain.Controls.Add(Me.ulblX, 0, 1)
        Me.tlpMain.Controls.Add(Me.uneX, 1, 1)
        Me.tlpMain.Controls.Add(Me.ulblY, 0, 2)
        Me.tlpMain.Controls.Add(Me.uneY, 1, 2)
        Me.tlpMain.Controls.Add(Me.ulblZ, 0, 3)
        Me.tlpMain.Controls.Add(Me.uneZ, 1, 3)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 4
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.tlpMain.Size = New System.Drawing.Size(353, 116)
        Me.tlpMain.TabIndex = 0
        '
        'ulblX
        '
        Appearance1.TextHAlignAsString = "Right"
        Appearance1.TextVAlignAsString = "Middle"
        Me.ulblX.Appearance = Appearance1
        Me.ulblX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblX.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblX.Name = "ulblX"
        Me.ulblX.TabIndex = 0
        Me.ulblX.Text = "X"
        '
        'ulblY
        '
        Appearance2.TextHAlignAsString = "Right"
        Appearance2.TextVAlignAsString = "Middle"
        Me.ulblY.Appearance = Appearance2
        Me.ulblY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblY.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblY.Name = "ulblY"
        Me.ulblY.TabIndex = 0
        Me.ulblY.Text = "Y"
        '
        'ulblZ
        '
        Appearance3.TextHAlignAsString = "Right"
        Appearance3.TextVAlignAsString = "Middle"
        Me.ulblZ.Appearance = Appearance3
        Me.ulblZ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ulblZ.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.ulblZ.Name = "ulblZ"
        Me.ulblZ.TabIndex = 0
        Me.ulblZ.Text = "Z"
        '
        'uceUnit
        '
        Me.tlpMain.SetColumnSpan(Me.uceUnit, 2)
        Me.uceUnit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uceUnit.Name = "uceUnit"
        Me.uceUnit.NullText = "[Unit]"
        Me.uceUnit.ReadOnly = True
        Me.uceUnit.TabIndex = 1
        Me.uceUnit.TabStop = False
        '
        'uneX
        '
        Me.uneX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uneX.Name = "uneX"
        Me.uneX.Nullable = True
        Me.uneX.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double
        Me.uneX.TabIndex = 2
        '
        'uneY
        '
        Me.uneY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uneY.Name = "uneY"
        Me.uneY.Nullable = True
        Me.uneY.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double
        Me.uneY.TabIndex = 3
        '
        'uneZ
        '
        Me.uneZ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uneZ.Name = "uneZ"
        Me.uneZ.Nullable = True
        Me.uneZ.NumericType = Infragistics.Win.UltraWinEditors.NumericType.Double
        Me.uneZ.TabIndex = 4
        '
        'control3DPointInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "control3DPointInput"
        Me.Size = New System.Drawing.Size(353, 116)
        CType(Me.uceUnit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uneX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uneY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uneZ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ulblX As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uneZ As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents ulblZ As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblY As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uneX As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents uneY As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents uceUnit As Infragistics.Win.UltraWinEditors.UltraComboEditor

End Class
