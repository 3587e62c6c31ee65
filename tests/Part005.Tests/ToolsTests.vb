Imports System.IO
Imports System.Text
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Editor.Core.Common
Imports Xunit

Public Class ToolsTests

    <Fact>
    Public Sub MD5OfAFileIsItsLowerCaseHexHash()
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(file, "abc", New UTF8Encoding(False))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Tools.GetMD5(file, False))
        Assert.Equal(String.Empty, Tools.GetMD5(file & ".missing", False))
    End Sub

    ' A template module of the build is found by its name in any letter case and by its GUID.
    <Fact>
    Public Sub ToolIsFoundByNameOrGuid()
        Dim loader As New Belritro.Simplebim.Developer.Core.Runtime.Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Dim info = loader.TemplateInfoCollection.First()
        Dim tool As Belritro.Simplebim.Developer.Core.DataCube.Layers.ITemplateModule = Nothing

        Assert.True(Tools.TryGetToolByNameOrGuid(" " & info.Name.ToUpperInvariant() & " ", loader, tool))
        Assert.Equal(info.Guid, tool.Guid)
        tool = Nothing
        Assert.True(Tools.TryGetToolByNameOrGuid(info.Guid.ToString(), loader, tool))
        Assert.Equal(info.Guid, tool.Guid)
        Assert.False(Tools.TryGetToolByNameOrGuid(Guid.NewGuid().ToString(), loader, tool))
    End Sub

    ' The launcher's export step (023) takes the model's IFC version from its metadata: a DC deployment
    ' package wins over an MVD entry; a model with neither has none.
    <Fact>
    Public Sub IfcVersionOfAModelComesFromItsMetadata()
        Dim model As DataModel.Model = New Cube().Models.Add()
        Assert.Equal(IfcVersion.None, Tools.GetIfcVersionFromModel(model))
        model.Metadata.SetItem("MVD", "ReferenceView")
        Assert.Equal(IfcVersion.Ifc4, Tools.GetIfcVersionFromModel(model))
        model.Metadata.SetItem("DeploymentPackageOfProject", "Walls")
        Assert.Equal(IfcVersion.DC4, Tools.GetIfcVersionFromModel(model))
    End Sub

End Class
