<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class controlSchemaProperties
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(controlSchemaProperties))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraStatusPanel1 As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel = New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel()
        Me.uchkDetails = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.utrvProperties = New Infragistics.Win.UltraWinTree.UltraTree()
        Me.scInfo = New System.Windows.Forms.SplitContainer()
        Me.tlpDetails = New System.Windows.Forms.TableLayoutPanel()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel4 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel6 = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblName = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblDescription = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblType = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblDefinedBy = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblReference = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblLevel = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraLabel7 = New Infragistics.Win.Misc.UltraLabel()
        Me.ulblSourceKey = New Infragistics.Win.Misc.UltraLabel()
        Me.cmsCopyKey = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiCopyKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.usbProperties = New Infragistics.Win.UltraWinStatusBar.UltraStatusBar()
        CType(Me.uchkDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.utrvProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scInfo.Panel1.SuspendLayout()
        Me.scInfo.Panel2.SuspendLayout()
        Me.scInfo.SuspendLayout()
        Me.tlpDetails.SuspendLayout()
        Me.cmsCopyKey.SuspendLayout()
        CType(Me.usbProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.usbProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'uchkDetails
        '
        Me.uchkDetails.Checked = True
        Me.uchkDetails.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.uchkDetails, "uchkDetails")
        Me.uchkDetails.Name = "uchkDetails"
        Me.uchkDetails.StyleSetName = "StatusBar"
        '
        'utrvProperties
        '
        resources.ApplyResources(Me.utrvProperties, "utrvProperties")
        Me.utrvProperties.Name = "utrvProperties"
        Me.utrvProperties.StyleSetName = "VS2005"
        '
        'scInfo
        '
        resources.ApplyResources(Me.scInfo, "scInfo")
        Me.scInfo.BackColor = System.Drawing.Color.DarkSeaGreen
        Me.scInfo.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.scInfo.Name = "scInfo"
        '
        'scInfo.Panel1
        '
        Me.scInfo.Panel1.Controls.Add(Me.utrvProperties)
        '
        'scInfo.Panel2
        '
        Me.scInfo.Panel2.BackColor = System.Drawing.Color.White
        Me.scInfo.Panel2.Controls.Add(Me.tlpDetails)
        resources.ApplyResources(Me.scInfo.Panel2, "scInfo.Panel2")
        '
        'tlpDetails
        '
        resources.ApplyResources(Me.tlpDetails, "tlpDetails")
        Me.tlpDetails.Controls.Add(Me.UltraLabel2, 0, 1)
        Me.tlpDetails.Controls.Add(Me.UltraLabel3, 0, 3)
        Me.tlpDetails.Controls.Add(Me.UltraLabel4, 0, 4)
        Me.tlpDetails.Controls.Add(Me.UltraLabel5, 0, 5)
        Me.tlpDetails.Controls.Add(Me.UltraLabel6, 0, 6)
        Me.tlpDetails.Controls.Add(Me.ulblName, 0, 0)
        Me.tlpDetails.Controls.Add(Me.ulblDescription, 1, 1)
        Me.tlpDetails.Controls.Add(Me.ulblType, 1, 3)
        Me.tlpDetails.Controls.Add(Me.ulblDefinedBy, 1, 4)
        Me.tlpDetails.Controls.Add(Me.ulblReference, 1, 5)
        Me.tlpDetails.Controls.Add(Me.ulblLevel, 1, 6)
        Me.tlpDetails.Controls.Add(Me.UltraLabel7, 0, 2)
        Me.tlpDetails.Controls.Add(Me.ulblSourceKey, 1, 2)
        Me.tlpDetails.Name = "tlpDetails"
        '
        'UltraLabel2
        '
        resources.ApplyResources(Me.UltraLabel2, "UltraLabel2")
        Me.UltraLabel2.Name = "UltraLabel2"
        '
        'UltraLabel3
        '
        resources.ApplyResources(Me.UltraLabel3, "UltraLabel3")
        Me.UltraLabel3.Name = "UltraLabel3"
        '
        'UltraLabel4
        '
        resources.ApplyResources(Me.UltraLabel4, "UltraLabel4")
        Me.UltraLabel4.Name = "UltraLabel4"
        '
        'UltraLabel5
        '
        resources.ApplyResources(Me.UltraLabel5, "UltraLabel5")
        Me.UltraLabel5.Name = "UltraLabel5"
        '
        'UltraLabel6
        '
        resources.ApplyResources(Me.UltraLabel6, "UltraLabel6")
        Me.UltraLabel6.Name = "UltraLabel6"
        '
        'ulblName
        '
        Appearance1.FontData.BoldAsString = resources.GetString("boldFontData.BoldAsString")
        Me.ulblName.Appearance = Appearance1
        Me.tlpDetails.SetColumnSpan(Me.ulblName, 2)
        resources.ApplyResources(Me.ulblName, "ulblName")
        Me.ulblName.Name = "ulblName"
        '
        'ulblDescription
        '
        resources.ApplyResources(Me.ulblDescription, "ulblDescription")
        Me.ulblDescription.Name = "ulblDescription"
        '
        'ulblType
        '
        resources.ApplyResources(Me.ulblType, "ulblType")
        Me.ulblType.Name = "ulblType"
        '
        'ulblDefinedBy
        '
        resources.ApplyResources(Me.ulblDefinedBy, "ulblDefinedBy")
        Me.ulblDefinedBy.Name = "ulblDefinedBy"
        '
        'ulblReference
        '
        Appearance2.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ulblReference.Appearance = Appearance2
        resources.ApplyResources(Me.ulblReference, "ulblReference")
        Me.ulblReference.Name = "ulblReference"
        '
        'ulblLevel
        '
        resources.ApplyResources(Me.ulblLevel, "ulblLevel")
        Me.ulblLevel.Name = "ulblLevel"
        '
        'UltraLabel7
        '
        resources.ApplyResources(Me.UltraLabel7, "UltraLabel7")
        Me.UltraLabel7.Name = "UltraLabel7"
        '
        'ulblSourceKey
        '
        Me.ulblSourceKey.ContextMenuStrip = Me.cmsCopyKey
        resources.ApplyResources(Me.ulblSourceKey, "ulblSourceKey")
        Me.ulblSourceKey.Name = "ulblSourceKey"
        Me.ulblSourceKey.WrapText = False
        '
        'cmsCopyKey
        '
        Me.cmsCopyKey.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsCopyKey.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiCopyKey})
        Me.cmsCopyKey.Name = "cmsCopyKey"
        resources.ApplyResources(Me.cmsCopyKey, "cmsCopyKey")
        '
        'tsmiCopyKey
        '
        Me.tsmiCopyKey.Name = "tsmiCopyKey"
        resources.ApplyResources(Me.tsmiCopyKey, "tsmiCopyKey")
        '
        'usbProperties
        '
        Me.usbProperties.Controls.Add(Me.uchkDetails)
        resources.ApplyResources(Me.usbProperties, "usbProperties")
        Me.usbProperties.Name = "usbProperties"
        UltraStatusPanel1.Control = Me.uchkDetails
        UltraStatusPanel1.Padding = New System.Drawing.Size(5, 0)
        UltraStatusPanel1.Style = Infragistics.Win.UltraWinStatusBar.PanelStyle.Control
        Me.usbProperties.Panels.AddRange(New Infragistics.Win.UltraWinStatusBar.UltraStatusPanel() {UltraStatusPanel1})
        Me.usbProperties.StyleSetName = "StatusBar"
        '
        'controlSchemaProperties
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.usbProperties)
        Me.Controls.Add(Me.scInfo)
        MyBase.Name = "controlSchemaProperties"
        CType(Me.uchkDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.utrvProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scInfo.Panel1.ResumeLayout(False)
        Me.scInfo.Panel2.ResumeLayout(False)
        CType(Me.scInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scInfo.ResumeLayout(False)
        Me.tlpDetails.ResumeLayout(False)
        Me.cmsCopyKey.ResumeLayout(False)
        CType(Me.usbProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.usbProperties.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents utrvProperties As Infragistics.Win.UltraWinTree.UltraTree
    Friend WithEvents scInfo As System.Windows.Forms.SplitContainer
    Friend WithEvents tlpDetails As TableLayoutPanel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel4 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel6 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblName As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblDescription As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblType As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblDefinedBy As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblReference As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblLevel As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel7 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblSourceKey As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents usbProperties As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Friend WithEvents uchkDetails As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents cmsCopyKey As ContextMenuStrip
    Friend WithEvents tsmiCopyKey As ToolStripMenuItem
End Class
