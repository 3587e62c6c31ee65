Imports System.Text.RegularExpressions

Namespace Belritro.Simplebim.Developer.Desktop.Frame
''' <summary>
''' The frame's message boxes, owned by a window: warnings, errors, information, Yes/No questions,
''' the Yes/No/Cancel save prompt and an HTML text (shown without its tags). Written from its
''' callers (DockFrame.9, the about dialog, the cube save prompt); the first commit does not hold it.
''' </summary>
<HideModuleName()>
Friend Module MessageDialog

    Friend Sub ShowWarning(title As String, text As String, owner As IWin32Window)
        MessageBox.Show(owner, text, title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Friend Sub ShowError(title As String, text As String, owner As IWin32Window)
        MessageBox.Show(owner, text, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Friend Function ShowQuestion(title As String, text As String, owner As IWin32Window) As DialogResult
        Return MessageBox.Show(owner, text, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function

    ''' <summary>
    ''' The save prompt: the text comes first, then the title; Cancel keeps the cube open.
    ''' </summary>
    Friend Function Show(text As String, title As String, owner As IWin32Window) As DialogResult
        Return MessageBox.Show(owner, text, title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
    End Function

    Friend Sub ShowHtmlDialog(title As String, htmlText As String, owner As IWin32Window)
        Dim plainText As String = Regex.Replace(Regex.Replace(htmlText, "<br\s*/?>|</p>", Environment.NewLine, RegexOptions.IgnoreCase), "<[^>]+>", String.Empty)
        MessageBox.Show(owner, System.Net.WebUtility.HtmlDecode(plainText), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Module
End Namespace
