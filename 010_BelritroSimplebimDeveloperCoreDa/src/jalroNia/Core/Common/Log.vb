Imports Belritro.Simplebim.Developer.Core

Namespace Global.JalroNia.Core.Common
    ''' <summary>
    ''' The information log that ModelView names (defined nowhere), written from its calls: the
    ''' message and the exception's message go to the application's information report.
    ''' </summary>
    Friend NotInheritable Class Log

        Friend Shared Sub ReportInfo(ByVal message As String, ByVal e As Exception)
            Application.ReportInformation(If(e Is Nothing, message, message & ": " & e.Message))
        End Sub

    End Class
End Namespace
