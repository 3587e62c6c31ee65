Imports System.Linq
Imports Belritro.Simplebim.Developer.Desktop
Imports Xunit

Public Class LoaderTests

    ' The desktop loader finds the palettes of the plug-in parts in the module folder, and
    ' GetPalette hands out a new instance of the one asked for.
    <Fact>
    Public Sub LoaderFindsPaletteModulesAndGetPaletteReturnsOne()
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))

        Dim info = loader.PaletteInfoCollection().First()
        Dim palette As IPaletteModule = loader.GetPalette(info.Guid, Nothing)

        Assert.NotNull(palette)
        Assert.Equal(info.Guid, palette.Guid)
        Assert.IsType(info.Type, palette)
        Assert.Null(loader.GetPalette(Guid.NewGuid(), Nothing))
    End Sub

End Class
