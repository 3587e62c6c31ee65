' The base that ResultValueKey.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    Public MustInherit Class ResultValueKeyBase



    End Class

End Namespace
