Imports System.Text.RegularExpressions

Namespace Belritro.Simplebim.Developer.Desktop.Frame
' The HTML information box the about dialog's ShowHtmlInformation calls (the first commit does not
' hold it): the text is shown without its tags through part 020's Messages.
Partial Public Class AboutDialog

    Private Shared Sub ShowHtmlDialog(title As String, htmlText As String, owner As Form)
        Dim plainText As String = Regex.Replace(Regex.Replace(htmlText, "<br\s*/?>|</p>", Environment.NewLine, RegexOptions.IgnoreCase), "<[^>]+>", String.Empty)
        Messages.ShowInfo(title, System.Net.WebUtility.HtmlDecode(plainText), owner)
    End Sub

End Class
End Namespace
