Namespace Belritro.Simplebim.Editor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartupOptions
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLogFileName = New System.Windows.Forms.Label()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.cmdBrowseLogFile = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkLogModuleConfigurations = New System.Windows.Forms.CheckBox()
        Me.grpLogFile = New System.Windows.Forms.GroupBox()
        Me.grpCubeFile = New System.Windows.Forms.GroupBox()
        Me.chkIgnoreInvalidReferences = New System.Windows.Forms.CheckBox()
        Me.grpLogFile.SuspendLayout()
        Me.grpCubeFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLogFileName
        '
        Me.lblLogFileName.AutoSize = True
        Me.lblLogFileName.Location = New System.Drawing.Point(6, 29)
        Me.lblLogFileName.Name = "lblLogFileName"
        Me.lblLogFileName.Size = New System.Drawing.Size(54, 13)
        Me.lblLogFileName.TabIndex = 0
        Me.lblLogFileName.Text = "File name"
        '
        'txtLogFile
        '
        Me.txtLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLogFile.Location = New System.Drawing.Point(66, 26)
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.Size = New System.Drawing.Size(257, 20)
        Me.txtLogFile.TabIndex = 1
        '
        'cmdBrowseLogFile
        '
        Me.cmdBrowseLogFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowseLogFile.Location = New System.Drawing.Point(329, 24)
        Me.cmdBrowseLogFile.Name = "cmdBrowseLogFile"
        Me.cmdBrowseLogFile.Size = New System.Drawing.Size(75, 23)
        Me.cmdBrowseLogFile.TabIndex = 2
        Me.cmdBrowseLogFile.Text = "Browse..."
        Me.cmdBrowseLogFile.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(347, 177)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(266, 177)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'chkLogModuleConfigurations
        '
        Me.chkLogModuleConfigurations.AutoSize = True
        Me.chkLogModuleConfigurations.Location = New System.Drawing.Point(66, 52)
        Me.chkLogModuleConfigurations.Name = "chkLogModuleConfigurations"
        Me.chkLogModuleConfigurations.Size = New System.Drawing.Size(150, 17)
        Me.chkLogModuleConfigurations.TabIndex = 7
        Me.chkLogModuleConfigurations.Text = "Log Module Configurations"
        Me.chkLogModuleConfigurations.UseVisualStyleBackColor = True
        '
        'grpLogFile
        '
        Me.grpLogFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLogFile.Controls.Add(Me.lblLogFileName)
        Me.grpLogFile.Controls.Add(Me.chkLogModuleConfigurations)
        Me.grpLogFile.Controls.Add(Me.txtLogFile)
        Me.grpLogFile.Controls.Add(Me.cmdBrowseLogFile)
        Me.grpLogFile.Location = New System.Drawing.Point(12, 12)
        Me.grpLogFile.Name = "grpLogFile"
        Me.grpLogFile.Size = New System.Drawing.Size(410, 79)
        Me.grpLogFile.TabIndex = 8
        Me.grpLogFile.TabStop = False
        Me.grpLogFile.Text = "Log File"
        '
        'grpCubeFile
        '
        Me.grpCubeFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCubeFile.Controls.Add(Me.chkIgnoreInvalidReferences)
        Me.grpCubeFile.Location = New System.Drawing.Point(12, 97)
        Me.grpCubeFile.Name = "grpCubeFile"
        Me.grpCubeFile.Size = New System.Drawing.Size(410, 53)
        Me.grpCubeFile.TabIndex = 9
        Me.grpCubeFile.TabStop = False
        Me.grpCubeFile.Text = "Facade Cube"
        '
        'chkIgnoreInvalidReferences
        '
        Me.chkIgnoreInvalidReferences.AutoSize = True
        Me.chkIgnoreInvalidReferences.Location = New System.Drawing.Point(9, 26)
        Me.chkIgnoreInvalidReferences.Name = "chkIgnoreInvalidReferences"
        Me.chkIgnoreInvalidReferences.Size = New System.Drawing.Size(142, 17)
        Me.chkIgnoreInvalidReferences.TabIndex = 0
        Me.chkIgnoreInvalidReferences.Text = "Ignore invalid references"
        Me.chkIgnoreInvalidReferences.UseVisualStyleBackColor = True
        '
        'frmStartupOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 212)
        Me.Controls.Add(Me.grpCubeFile)
        Me.Controls.Add(Me.grpLogFile)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStartupOptions"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import"
        Me.grpLogFile.ResumeLayout(False)
        Me.grpLogFile.PerformLayout()
        Me.grpCubeFile.ResumeLayout(False)
        Me.grpCubeFile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLogFileName As System.Windows.Forms.Label
    Friend WithEvents txtLogFile As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowseLogFile As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkLogModuleConfigurations As System.Windows.Forms.CheckBox
    Friend WithEvents grpLogFile As System.Windows.Forms.GroupBox
    Friend WithEvents grpCubeFile As System.Windows.Forms.GroupBox
    Friend WithEvents chkIgnoreInvalidReferences As System.Windows.Forms.CheckBox
End Class
End Namespace
