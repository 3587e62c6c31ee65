<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class controlSchemaTables
    Inherits System.Windows.Forms.UserControl

    'UserControl 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(controlSchemaTables))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.utrvTables = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.uttmTree = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.uceHideEmpty = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.utxtFilter = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.upHeader = New Infragistics.Win.Misc.UltraPanel()
        Me.uceStyle = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        CType(Me.utrvTables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uceHideEmpty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utxtFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.upHeader.ClientArea.SuspendLayout()
        Me.upHeader.SuspendLayout()
        CType(Me.uceStyle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'utrvTables
        '
        resources.ApplyResources(Me.utrvTables, "utrvTables")
        Me.utrvTables.Name = "utrvTables"
        Me.utrvTables.StyleSetName = "ScenarioTree"
        Me.utrvTables.ViewStyle = Infragistics.Win.UltraWinTree.ViewStyle.Standard
        '
        'uttmTree
        '
        Me.uttmTree.AutoPopDelay = 0
        Me.uttmTree.ContainingControl = Me
        Me.uttmTree.InitialDelay = 1000
        Me.uttmTree.ToolTipTextStyle = Infragistics.Win.ToolTipTextStyle.Formatted
        '
        'uceHideEmpty
        '
        resources.ApplyResources(Me.uceHideEmpty, "uceHideEmpty")
        resources.ApplyResources(Appearance1, Licensing.LicenseManager.ResolveString(834))
        Me.uceHideEmpty.Appearance = Appearance1
        Me.uceHideEmpty.BackColor = System.Drawing.Color.Transparent
        Me.uceHideEmpty.BackColorInternal = System.Drawing.Color.Transparent
        Me.uceHideEmpty.Checked = True
        Me.uceHideEmpty.CheckState = System.Windows.Forms.CheckState.Checked
        Me.uceHideEmpty.Name = "uceHideEmpty"
        Me.uceHideEmpty.StyleSetName = "ScenarioTree"
        '
        'utxtFilter
        '
        resources.ApplyResources(Me.utxtFilter, "utxtFilter")
        Me.utxtFilter.Name = "utxtFilter"
        Appearance24.ForeColor = System.Drawing.Color.Gray
        Me.utxtFilter.NullTextAppearance = Appearance24
        Me.utxtFilter.StyleSetName = "ScenarioTree"
        '
        'UltraLabel2
        '
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Me.UltraLabel2.Appearance = Appearance2
        resources.ApplyResources(Me.UltraLabel2, "UltraLabel2")
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.StyleSetName = "Hidden"
        '
        'UltraLabel1
        '
        Appearance3.BackColor = System.Drawing.Color.Transparent
        Me.UltraLabel1.Appearance = Appearance3
        resources.ApplyResources(Me.UltraLabel1, "UltraLabel1")
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.StyleSetName = "Hidden"
        '
        'upHeader
        '
        resources.ApplyResources(Me.upHeader, "upHeader")
        Me.upHeader.ClientArea.Controls.Add(Me.uceHideEmpty)
        Me.upHeader.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.upHeader.ClientArea.Controls.Add(Me.utxtFilter)
        Me.upHeader.Name = "upHeader"
        Me.upHeader.StyleSetName = "Hidden"
        Me.upHeader.TabStop = False
        '
        'uceStyle
        '
        resources.ApplyResources(Me.uceStyle, "uceStyle")
        Me.uceStyle.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.uceStyle.Name = "uceStyle"
        Me.uceStyle.StyleSetName = "ScenarioTree"
        '
        'controlSchemaTables
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UltraLabel2)
        Me.Controls.Add(Me.upHeader)
        Me.Controls.Add(Me.uceStyle)
        Me.Controls.Add(Me.utrvTables)
        Me.Name = "controlSchemaTables"
        CType(Me.utrvTables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uceHideEmpty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utxtFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.upHeader.ClientArea.ResumeLayout(False)
        Me.upHeader.ClientArea.PerformLayout()
        Me.upHeader.ResumeLayout(False)
        CType(Me.uceStyle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents utrvTables As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents uttmTree As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents upHeader As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents utxtFilter As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uceHideEmpty As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents uceStyle As Infragistics.Win.UltraWinEditors.UltraComboEditor

End Class
