Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core
Imports Xunit

Public Class ModuleConfigurationTests

    ' A module's configuration as the startup script (005) parses its items and a palette or the
    ' frame (020, 021, 022) later it: changed values raise ItemValueChanged, REMOVE_KEY deletes
    ' a key, and values read back typed (a colour too, e.g. a palette's colour setting).
    <Fact>
    Public Sub ScriptItemsAreOverriddenAndReadBackTyped()
        Dim config As New ModuleConfiguration()
        config.ParseAndAdd("FILE: C:\models\a.ifc")
        config.ParseAndAdd("SILENT:")
        config.Add("Layers", {"Walls", "Doors"})
        config.Add("Colour", Color.FromArgb(10, 20, 30))
        Assert.True(config.Contains("SILENT"))
        Dim changed As New List(Of String)
        AddHandler config.ItemValueChanged, Sub(s, e) changed.Add(e.Item.Key)

        Dim later As New ModuleConfiguration()
        later.Add("FILE", "b.ifc")
        later.Add("SILENT", ModuleConfiguration.CONFVALUE_REMOVE_KEY)
        later.Add("Scale", 2.5)
        config.Override(later)

        Assert.Equal({"FILE"}, changed)
        Assert.Equal("b.ifc", config("FILE").Value)
        Assert.False(config.Contains("SILENT"))
        Dim scale As Double
        Assert.True(config.TryGetDoubleValue("Scale", scale))
        Assert.Equal(2.5, scale)
        Dim layers As List(Of String) = Nothing
        Assert.True(config.TryGetStringListValue("Layers", layers))
        Assert.Equal({"Walls", "Doors"}, layers)
        Dim colour As Color
        Assert.True(config.TryGetRgbValue("Colour", colour))
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), colour.ToArgb())
    End Sub

    ' A configuration written with ToString reads back whole, even where a key holds a ":" or a
    ' value an "=" (a list) or a ";" (a colour).
    <Fact>
    Public Sub ToStringReadsBackWhole()
        Dim config As New ModuleConfiguration()
        config.Add("FILE", "C:\models\a.ifc")
        config.Add("Palette:Layers", {"Walls", "Doors"})
        config.Add("Colour", Color.FromArgb(10, 20, 30))

        Dim copy As New ModuleConfiguration(config.ToString())

        Assert.Equal(config.Select(Function(x) x.Key & "|" & x.Value), copy.Select(Function(x) x.Key & "|" & x.Value))
    End Sub

    ' The read-only copy a module hands out (020's BeforeOpeningWorkspaceEventArgs) shows the
    ' items, and the configuration it was made from keeps them.
    <Fact>
    Public Sub AsReadOnlyShowsTheItemsAndKeepsTheConfiguration()
        Dim config As New ModuleConfiguration()
        config.Add("FILE", "a.ifc")

        Dim readOnlyConfig As ReadOnlyModuleConfiguration = config.AsReadOnly()

        Assert.True(readOnlyConfig.Contains("FILE", "a.ifc"))
        Assert.True(config.Contains("FILE", "a.ifc"))
    End Sub

End Class
