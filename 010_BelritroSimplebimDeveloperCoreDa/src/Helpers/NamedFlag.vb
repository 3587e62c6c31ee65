' Holds a text and a boolean flag fixed at construction. The constructor first triggers runtime
' loading, then stores the text only when IsEnabled reports true.
Imports Belritro.Simplebim.Developer.Core.DataCube
Namespace Global.Helpers
Partial Friend Class NamedFlag

    Private _text As Object
    Private _flag As Boolean

    Friend Sub New(ByVal text As String, ByVal flag As Boolean)
        EnsureRuntime()
        ' IsEnabled always returns True, so the text is always stored. The flag is assigned
        ' outside this branch in every case.
        If IsEnabled() Then
            Initialize(Me)
            _text = text
        End If
        _flag = flag
    End Sub

    Friend Function GetText() As String
        Return CStr(_text)
    End Function

    Friend Function GetFlag() As Boolean
        Return _flag
    End Function

    Friend Shared Sub EnsureRuntime()
        RuntimeSupport.Loader.Initialize()
    End Sub

    Friend Shared Function IsEnabled() As Boolean
        Return True
    End Function

    Friend Shared Function IsDisabled() As Boolean
        Return False
    End Function

End Class
End Namespace
