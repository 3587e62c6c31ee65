Imports System.Linq
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Xunit

Public Class LoaderTests

    ''' <summary>
    ''' Shared empty list, passed as both name arguments of Load so that only the loader's own scan
    ''' decides what gets registered.
    ''' </summary>
    Private Shared ReadOnly NoNames As New List(Of String)

    <Fact>
    Public Sub LoaderFindsTheIfc4LayersAndTemplatesAndCreatesThemByGuid()
        Dim loader As New ModuleLoader()
        ' Load has to run before the info collections or the getters are read, because those only
        ' reflect what a load has registered.
        loader.Load(NoNames, NoNames)

        Dim layers As Guid() = loader.LayerInfoCollection.Select(Function(i) i.Guid).ToArray()
        ' IFCNaturalLanguageLayer, IFCOpenLayer, IFCJumpLayer, AddBelritroIdentitiesLayer, IFCFlatLayer,
        ' IFCBasicObjectColorsLayer.
        For Each g As String In {"dbb66b8d-0d14-4582-8dfc-e6d6b31ecc98", "0468ede7-20bd-4fd5-a046-c4efe84f4eab",
                                 "94F7DE55-EEBE-4E90-AAE9-2AD223D72D4E", "FA25C808-DF5A-4CEA-9A36-9C59C6FB51C9",
                                 "4C70D147-B719-4246-8A49-E9EF2D4283D8", "23c55d43-d02d-4550-aa44-c936ddea0035"}
            ' Both the info collection and GetLayer are checked, so a layer that is listed but
            ' cannot be created still fails the test.
            Assert.Contains(New Guid(g), layers)
            Assert.NotNull(loader.GetLayer(New Guid(g)))
        Next
        Dim guidCheck As New Guid("E3078832-89FD-47D5-BFA3-5BFF6A67F9C2")
        ' The template is matched by its runtime type name, so the test needs no compile-time
        ' reference to the template class.
        Assert.Equal("GUIDCheckTemplate", loader.GetTemplate(guidCheck).GetType().Name)
    End Sub

End Class
