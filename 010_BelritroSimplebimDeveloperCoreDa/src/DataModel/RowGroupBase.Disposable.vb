Namespace DataModel
    Partial Public MustInherit Class RowGroupBase
        Implements IDisposable

#Region "Events"
#End Region

    End Class
End Namespace
