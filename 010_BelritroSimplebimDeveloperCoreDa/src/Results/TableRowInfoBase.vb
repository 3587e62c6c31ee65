' The base that TableRowInfo.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.CoreHelper.Globalization

Namespace Results

    Public MustInherit Class TableRowInfoBase



    End Class

End Namespace
