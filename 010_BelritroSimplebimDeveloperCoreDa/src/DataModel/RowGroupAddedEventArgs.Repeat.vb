' Adds no state; the added group is handed straight to RowGroupEventArgsBase.
Namespace DataModel

    Public Class RowGroupAddedEventArgs
        Inherits RowGroupEventArgsBase

        Friend Sub New(ByVal group As RowGroupBase)
            MyBase.New(group)
        End Sub
    End Class

End Namespace
