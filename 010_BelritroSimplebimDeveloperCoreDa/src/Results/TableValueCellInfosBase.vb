' The base that TableValueCellInfos.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Globalization

Namespace Results

    Public MustInherit Class TableValueCellInfosBase



    End Class

End Namespace
