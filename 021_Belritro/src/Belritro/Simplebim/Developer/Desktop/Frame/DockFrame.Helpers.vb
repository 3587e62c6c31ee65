Namespace Belritro.Simplebim.Developer.Desktop.Frame
' The value check GetNameFromFullPath (DockFrame.Properties) calls; the first commit does not hold it.
Partial Public Class DockFrame

    Private Shared Function IsNothingOrDBNull(value As Object) As Boolean
        Return value Is Nothing OrElse Convert.IsDBNull(value)
    End Function

End Class
End Namespace
