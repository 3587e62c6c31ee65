' The base that KeyValueList.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    Friend MustInherit Class KeyValueRelationListBase



    End Class

End Namespace
