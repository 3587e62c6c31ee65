' The base that TableValueCellInfo.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.Globalization

Namespace Results

    Public MustInherit Class TableValueCellInfoBase



    End Class

End Namespace
