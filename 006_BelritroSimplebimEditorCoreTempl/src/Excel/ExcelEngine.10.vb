Namespace Excel

    Partial Public Class ExcelEngine

    End Class

End Namespace
