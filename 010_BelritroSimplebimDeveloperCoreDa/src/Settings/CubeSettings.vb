' Sealed collection of named settings that inherits all its behaviour and offers only
' assembly-internal constructors for an empty collection or one read from a stream.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Settings
    ' ReSharper disable once ClassNeverInstantiated.Global, UnusedAutoPropertyAccessor.Global, UnusedType.Global
    Public NotInheritable Class CubeSettings
        Inherits NamedSettingsCollectionBase

        Friend Sub New()
            MyBase.New()
        End Sub


        Friend Sub New(reader As StreamSectionReader)
            MyBase.New(reader)
        End Sub


    End Class
End Namespace
