<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class controlInfo
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(controlInfo))
        Me._wbInfo = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        '_wbInfo
        '
        resources.ApplyResources(Me._wbInfo, "_wbInfo")
        Me._wbInfo.Name = "_wbInfo"
        '
        'controlInfo
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._wbInfo)
        Me.Name = "controlInfo"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents _wbInfo As System.Windows.Forms.WebBrowser

End Class
