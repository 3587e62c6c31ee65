Partial Public Class Ifc2x3BindingLegacyIdentities
    ''' <summary>
    ''' Only code inside this class can create an instance.
    ''' </summary>
    Private Sub New()
        ' Hide the implicit public constructor.
    End Sub
End Class
