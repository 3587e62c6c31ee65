' The base that TableColumnInfo.vb, TableRelatedColumnInfo.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.Globalization

Namespace Results

    Public MustInherit Class TableColumnInfoBase



    End Class

End Namespace
