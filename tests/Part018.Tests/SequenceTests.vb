Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Xunit

Public Class SequenceTests

    <Fact>
    Public Sub CubifierSequenceKeepsConfigurationPerListedLayerAndBecomesDefault()
        Dim wallLayer As New Guid("5d0c6a1e-3a44-4d8e-9a52-2f8f0b7c1d10")
        Dim sequence As New DravaRexequence(New Guid("a8a1e2f4-1c6b-4f4e-8d5e-0f3b9c2e7a61"))
        sequence.CubifierGuid = New Guid("0e7f3c2a-9b1d-4c5e-a6f7-8d9e0a1b2c3d")
        sequence.Layers.Add(wallLayer)

        Dim config As ModuleConfiguration = sequence.LayerConfiguration(wallLayer)
        config.Add("Walls", "outer")

        Assert.Same(config, sequence.LayerConfiguration(wallLayer))
        Assert.Null(sequence.LayerConfiguration(Guid.NewGuid()))

        Dim sequences As New DravaRexequenceCollection()
        Assert.True(sequences.Add(sequence, False))
        Assert.Same(sequence, sequences.DefaultDravaRexequence)
    End Sub

End Class
