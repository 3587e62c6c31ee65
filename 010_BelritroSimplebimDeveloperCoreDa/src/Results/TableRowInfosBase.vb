' The base that TableRowInfos.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.CoreHelper.Globalization

Namespace Results

    Public MustInherit Class TableRowInfosBase



    End Class

End Namespace
