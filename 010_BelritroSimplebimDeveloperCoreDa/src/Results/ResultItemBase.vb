' The base that ResultSetBase.vb, ResultValueBase.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    Public MustInherit Class ResultItemBase



    End Class

End Namespace
