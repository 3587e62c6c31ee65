' Gathers startup choices in a dialog form: a log file path, typed in or picked through a save
' dialog, and two check box settings. A caller shows the form, then reads Cancel and the getter
' functions once it closes. Closing the window without either button leaves Cancel at False, its
' default.
Namespace Belritro.Simplebim.Editor
Public Class frmStartupOptions

    Private _Cancel As Boolean

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        _Cancel = True
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        _Cancel = False
        Me.Close()
    End Sub

    Friend ReadOnly Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
    End Property

    Friend Function GetLogFilePath() As String
        Return txtLogFile.Text
    End Function

    Friend Function GetLogModuleConfigurationsChecked() As Boolean
        Return chkLogModuleConfigurations.Checked
    End Function

    Friend Function GetIgnoreInvalidReferencesChecked() As Boolean
        Return chkIgnoreInvalidReferences.Checked
    End Function

    Private Sub cmdBrowseLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseLogFile.Click

        ' A save dialog lets the user name a file that does not exist yet. AddExtension with
        ' DefaultExt turns a typed name like run into run.csv.
        Dim _OpenFileDialog As New SaveFileDialog
        _OpenFileDialog.Title = "Specify the logfile."
        _OpenFileDialog.FileName = ""
        _OpenFileDialog.Filter = "Comma-Separated Values|*.csv|All files|*.*"
        _OpenFileDialog.DefaultExt = "csv"
        _OpenFileDialog.AddExtension = True
        ' The text box changes only on OK, so cancelling keeps any earlier path.
        If _OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtLogFile.Text = _OpenFileDialog.FileName
        End If
        ' The dialog is created fresh for each click, so it is disposed here.
        _OpenFileDialog.Dispose()
        _OpenFileDialog = Nothing

    End Sub

End Class
End Namespace
