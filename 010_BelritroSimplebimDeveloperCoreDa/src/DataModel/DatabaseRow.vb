' Abstract base for rows of a DatabaseTable, whose constructors forward the table plus either a
' key or a source row to Row.
Namespace DataModel
    Public MustInherit Class DatabaseRow
        Inherits Row

        Friend Sub New(ByVal table As DatabaseTable, ByVal keyValue As Int32)
            MyBase.New(table, keyValue)
        End Sub

        Friend Sub New(ByVal table As DatabaseTable, ByVal sourceRow As Row)
            MyBase.New(table, sourceRow)
        End Sub

    End Class
End Namespace
