Namespace Global.JalroNia.Core.Localization
    ''' <summary>
    ''' Stand-in for the hidden-string helper that ModelView names and no file defines. It decodes
    ''' nothing: a text id gives a stable GUID-shaped text made from the number.
    ''' </summary>
    Friend NotInheritable Class LocaleResourceHelper

        Friend Shared Function GetMessage(ByVal id As Integer) As String
            Return String.Format("{0:X8}-0000-0000-0000-000000000000", id)
        End Function

    End Class
End Namespace
