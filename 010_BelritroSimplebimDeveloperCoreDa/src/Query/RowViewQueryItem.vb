Namespace Query

''' <summary>
''' The base class for all row view query items.
''' </summary>
Public MustInherit Class RowViewQueryItem
    ''' <summary>
    ''' Protected, so only derived item types can create instances.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace
