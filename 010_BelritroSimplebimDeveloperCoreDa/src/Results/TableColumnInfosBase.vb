' The base that TableColumnInfos.vb inherit(s): written from the members they override.


Namespace Results

    Public MustInherit Class TableColumnInfosBase



    End Class

End Namespace
