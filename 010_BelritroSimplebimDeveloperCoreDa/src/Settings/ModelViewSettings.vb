' Named settings collection that adds no behaviour; code in the same assembly creates it empty or
' by reading a stream section.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Settings
    ' ReSharper disable once ClassNeverInstantiated.Global, UnusedType.Global
    Public NotInheritable Class ModelViewSettings
        Inherits NamedSettingsCollectionBase

        Friend Sub New()
            MyBase.New()

        End Sub

        Friend Sub New(reader As StreamSectionReader)
            MyBase.New(reader)

        End Sub


    End Class
End Namespace
