Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Xunit

Public Class RibbonConfigurationTests

    ''' <summary>
    ''' The launcher fills the frame's application menu with the built-in cube tools through
    ''' RibbonConfiguration.AddBuiltInTool, on the configuration the frame creates (its constructor
    ''' is Friend, so it is made as the frame makes it).
    ''' </summary>
    <Fact>
    Public Sub AddBuiltInToolAddsTheCubeToolsWithTheirImages()
        Dim configuration = CType(Activator.CreateInstance(GetType(FrameConfiguration), True), FrameConfiguration)
        Dim tools As RibbonToolCollection = configuration.Ribbon.ApplicationMenu.ToolAreaLeft

        Dim save = CType(configuration.Ribbon.AddBuiltInTool(BuiltInRibbonTool.SaveCube, tools), RibbonButton)

        Assert.Same(save, Assert.Single(tools))
        Assert.NotNull(save.Image)
        ' A value that names no tool adds nothing.
        Assert.Null(configuration.Ribbon.AddBuiltInTool(CType(2, BuiltInRibbonTool), tools))
        Assert.Single(tools)
    End Sub

End Class
