Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Xunit

Public Class SequenceTests

    ''' <summary>
    ''' Checks that LayerConfiguration keys on layer Guids: two lookups for a layer in Layers give
    ''' back the same object, and a Guid never added gives Nothing rather than a new configuration.
    ''' </summary>
    <Fact>
    Public Sub CubifierSequenceKeepsConfigurationPerListedLayerAndBecomesDefault()
        Dim wallLayer As New Guid("5d0c6a1e-3a44-4d8e-9a52-2f8f0b7c1d10")
        Dim sequence As New DravaRexequence(New Guid("a8a1e2f4-1c6b-4f4e-8d5e-0f3b9c2e7a61"))
        sequence.CubifierGuid = New Guid("0e7f3c2a-9b1d-4c5e-a6f7-8d9e0a1b2c3d")
        sequence.Layers.Add(wallLayer)

        Dim config As ModuleConfiguration = sequence.LayerConfiguration(wallLayer)
        ' Assert.Same below shows that the lookup returns this instance, so the entry added here
        ' stays with the layer.
        config.Add("Walls", "outer")

        Assert.Same(config, sequence.LayerConfiguration(wallLayer))
        Assert.Null(sequence.LayerConfiguration(Guid.NewGuid()))

        Dim sequences As New DravaRexequenceCollection()
        ' Add returns True when it accepts a sequence; although False asks it not to be the
        ' default, it becomes the default because the collection has none yet.
        Assert.True(sequences.Add(sequence, False))
        Assert.Same(sequence, sequences.DefaultDravaRexequence)
    End Sub

    ' Of export sequences the first added is the default until one is added as default; the same
    ' sequence is not added twice.
    <Fact>
    Public Sub DecubifierSequenceAddedAsDefaultReplacesTheFirst()
        Dim first As New DedravaRexequence(New Guid("6b0f7a52-31c4-4e0a-9d3b-5a1c2e4f6a70"))
        Dim second As New DedravaRexequence(New Guid("1f2e3d4c-5b6a-4978-8695-a4b3c2d1e0f9"))

        Dim sequences As New DedravaRexequenceCollection()
        Assert.True(sequences.Add(first, False))
        Assert.Same(first, sequences.DefaultDedravaRexequence)
        Assert.True(sequences.Add(second, True))
        ' Adding the same instance a second time returns False, and the default stays on second.
        Assert.False(sequences.Add(second, True))
        Assert.Same(second, sequences.DefaultDedravaRexequence)
    End Sub

    ' Another sequence read with a Guid already in the collection is refused, not thrown on, and
    ' the default stays as it was.
    <Fact>
    Public Sub SequenceWithAGuidAlreadyAddedIsRefused()
        Dim used As New Guid("3c5e7a91-2b4d-4f6a-8c0e-1d3f5a7b9c2e")
        Dim exportSequences As New DedravaRexequenceCollection()
        Dim first As New DedravaRexequence(used)
        Assert.True(exportSequences.Add(first, False))
        ' A new instance with a Guid already present counts as a duplicate: Add returns False even
        ' when asked to be the default.
        Assert.False(exportSequences.Add(New DedravaRexequence(used), True))
        Assert.Same(first, exportSequences.DefaultDedravaRexequence)

        Dim importSequences As New DravaRexequenceCollection()
        Dim firstImport As New DravaRexequence(used)
        Assert.True(importSequences.Add(firstImport, False))
        ' The import collection keeps the same Guid rule as the export one.
        Assert.False(importSequences.Add(New DravaRexequence(used), True))
        Assert.Same(firstImport, importSequences.DefaultDravaRexequence)
    End Sub

End Class
