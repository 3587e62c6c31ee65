' A sealed model query that adds no behaviour of its own and only hands the target model to the
' base constructor.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Query

    Public NotInheritable Class ModelTableQuery
        Inherits ModelQueryBase

        Public Sub New(targetModel As Model)
            MyBase.New(targetModel)
        End Sub
    End Class

End Namespace
