' Sealed subclass of the named settings collection whose two Friend constructors delegate to the
' base, giving an empty collection or one loaded from a reader.
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Settings
    ' ReSharper disable once ClassNeverInstantiated.Global, UnusedAutoPropertyAccessor.Global, UnusedType.Global
    Public NotInheritable Class ReferenceGeometrySettings
        Inherits NamedSettingsCollectionBase

        Friend Sub New()
            MyBase.New()

        End Sub

        Friend Sub New(reader As StreamSectionReader)
            MyBase.New(reader)

        End Sub


    End Class
End Namespace
