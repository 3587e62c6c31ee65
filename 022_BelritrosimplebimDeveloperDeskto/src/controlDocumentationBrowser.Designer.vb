<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class controlDocumentationBrowser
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(controlDocumentationBrowser))
        Me.upHeader = New Infragistics.Win.Misc.UltraPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblURL = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.wbIdentity = New System.Windows.Forms.WebBrowser()
        Me.upHeader.ClientArea.SuspendLayout()
        Me.upHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'upHeader
        '
        resources.ApplyResources(Me.upHeader, "upHeader")
        '
        'upHeader.ClientArea
        '
        resources.ApplyResources(Me.upHeader.ClientArea, "upHeader.ClientArea")
        Me.upHeader.ClientArea.Controls.Add(Me.Label1)
        Me.upHeader.ClientArea.Controls.Add(Me.lblURL)
        Me.upHeader.ClientArea.Controls.Add(Me.Label3)
        Me.upHeader.ClientArea.Controls.Add(Me.lblSource)
        Me.upHeader.ClientArea.Controls.Add(Me.lblName)
        Me.upHeader.ClientArea.Controls.Add(Me.Label2)
        Me.upHeader.Name = "upHeader"
        Me.upHeader.StyleSetName = "BackInBack"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Name = "Label1"
        '
        'lblURL
        '
        resources.ApplyResources(Me.lblURL, "lblURL")
        Me.lblURL.BackColor = System.Drawing.Color.Transparent
        Me.lblURL.Name = "lblURL"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Name = "Label3"
        '
        'lblSource
        '
        resources.ApplyResources(Me.lblSource, "lblSource")
        Me.lblSource.BackColor = System.Drawing.Color.Transparent
        Me.lblSource.Name = "lblSource"
        '
        'lblName
        '
        resources.ApplyResources(Me.lblName, "lblName")
        Me.lblName.BackColor = System.Drawing.Color.Transparent
        Me.lblName.Name = "lblName"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Name = "Label2"
        '
        'wbIdentity
        '
        resources.ApplyResources(Me.wbIdentity, "wbIdentity")
        Me.wbIdentity.Name = "wbIdentity"
        '
        'controlDocumentationBrowser
        '
        resources.ApplyResources(Me, "$this")
        Me.AllowDrop = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.upHeader)
        Me.Controls.Add(Me.wbIdentity)
        MyBase.Name = "controlDocumentationBrowser"
        Me.upHeader.ClientArea.ResumeLayout(False)
        Me.upHeader.ClientArea.PerformLayout()
        Me.upHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblURL As System.Windows.Forms.Label
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents wbIdentity As System.Windows.Forms.WebBrowser
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents upHeader As Infragistics.Win.Misc.UltraPanel
End Class
