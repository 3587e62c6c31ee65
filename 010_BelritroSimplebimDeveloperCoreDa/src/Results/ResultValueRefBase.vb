' The base that ResultValueRef.vb inherit(s): written from the members they override.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Results

    Public MustInherit Class ResultValueRefBase



    End Class

End Namespace
