Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.DC.Models.Classification
Imports Xunit

Public Class ClassificationSystemTests

    ' A template's classification system (006 TemplateEngine): the system is a group under the
    ' classification systems category, found again by name, with its item hanging below it.
    <Fact>
    Public Sub TemplateClassificationSystemHoldsItsItem()
        Dim model As DataModel.Model = New Cube().Models.Add()
        Dim systems As New ClassificationSystems(model)

        Dim system As ClassificationSystem = systems.GetOrAddClassificationSystem("Uniclass")
        Dim walls As ClassificationItem = systems.GetOrAddClassificationItem(system, "21", "Walls")

        Assert.True(walls.IsValid)
        Assert.Equal("Uniclass", walls.System.Name)
        Assert.Single(systems.GetOrAddClassificationSystem("Uniclass").Items)
    End Sub

End Class
