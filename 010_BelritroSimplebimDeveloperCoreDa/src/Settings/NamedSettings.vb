' Pairs a name with a standalone settings value; both are fixed at construction, and only code in
' the same assembly can create instances.
Imports Belritro.Simplebim.Developer.Core.Settings

Namespace Settings

    ' ReSharper disable once UnusedType.Global, UnusedAutoPropertyAccessor.Global
    Public NotInheritable Class NamedSettings

        Friend Sub New(name As String, value As StandaloneSettings)
            Me.Name = name
            Me.Settings = value
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property Settings As StandaloneSettings
    End Class
End Namespace
