Imports System.Drawing
Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.Settings.Xml
Imports Xunit

Public Class SettingsTests

    Private Shared Function FillSettings() As StandaloneSettings
        Dim settings As New StandaloneSettings("Export", "Modules\Ifc")
        settings.SetOrAddValue("Name", "Wall types")
        settings.SetOrAddValue("Count", 42)
        settings.SetOrAddValue("Ratio", 2.5)
        settings.SetOrAddValue("Enabled", True)
        settings.SetOrAddValue("Id", New Guid("0c2b1a54-8d17-4f2b-9a35-6a6e4f2f8b11"))
        settings.SetOrAddValue("Site", New Uri("http://example.org/a"))
        settings.SetOrAddValue("Colour", Color.FromArgb(255, 10, 20, 30))
        settings.SetOrAddValue("Layers", New List(Of String) From {"A", "B"})
        settings.SetOrAddValue("Widths", New List(Of Integer) From {1, 2, 3})
        settings.SetOrAddTextValue("Note", "two words")
        settings.SetOrAddValue("Walls\Outer", "Thickness", 300)
        Return settings
    End Function

    Private Shared Sub CheckSettings(read As StandaloneSettings)
        Assert.Equal("Wall types", read.GetStringValue("Name", "").Value)
        Assert.Equal(42, read.GetIntegerValue("Count", 0).Value)
        Assert.Equal(2.5, read.GetValueAsObject("Ratio"))
        Assert.True(read.GetBooleanValue("Enabled", False).Value)
        Assert.Equal(New Guid("0c2b1a54-8d17-4f2b-9a35-6a6e4f2f8b11"), read.GetGuidValue("Id", Guid.Empty).Value)
        Assert.Equal("http://example.org/a", read.GetUriValue("Site", Nothing).Value.ToString())
        Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), read.GetArgbValue("Colour").Value.ToArgb())
        Assert.Equal({"A", "B"}, read.GetStringListValue("Layers", Nothing).Value)
        Assert.Equal({1, 2, 3}, read.GetIntegerListValue("Widths", Nothing).Value)
        Assert.Equal("two words", read.GetValueAsObject("Note"))
        Assert.Equal(300, read.GetIntegerValue("Walls\Outer", "Thickness", 0).Value)
    End Sub

    ' Settings written as an XML file and as XML text (ToString, read back through the stream
    ' constructor as 005's archives do) give their nodes and values back.
    <Fact>
    Public Sub XmlFileAndXmlTextReadBackIntoStandaloneSettings()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        XmlFileSerializer.Write(FillSettings(), folder, "settings", "xml")

        Dim read As StandaloneSettings = XmlFileSerializer.ReadStandalone(Path.Combine(folder, "settings.xml"))

        Assert.Equal("Export", read.Key)
        Assert.Equal("Modules\Ifc", read.Path)
        CheckSettings(read)
        Directory.Delete(folder, True)
        CheckSettings(New StandaloneSettings(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(FillSettings().ToString()))))
    End Sub

    <Fact>
    Public Sub ByteArrayReadsBackIntoStandaloneSettings()
        Dim settings As StandaloneSettings = FillSettings()
        settings.SetOrAddValue("Icon", New Bitmap(2, 2))

        Dim read As New StandaloneSettings(settings.AsByteArray())

        Assert.Equal("Modules\Ifc", read.Path)
        CheckSettings(read)
        Assert.Equal(2, read.GetImageValue("Icon").Value.Width)
    End Sub

    ' The application's own settings as the launcher (023) writes them on exit and reads them at
    ' start: a node with a Location goes into a file of its own and comes back from it, also when
    ' it sits in another linked node (006's template cache: an index file and a file per folder),
    ' and values changed since the write are replaced by the file's.
    <Fact>
    Public Sub ApplicationSettingsWrittenWithLinkedNodesReadBack()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim settings As SettingsNode = Application.Settings
        settings.SetOrAddValue("Language", "fi")
        Dim index As SettingsNode = settings.GetOrAddNode("TemplateCache")
        index.Location = "User.TemplateCache.Index"
        Dim templates As SettingsNode = index.GetOrAddNode("Templates")
        templates.Location = "User.TemplateCache.Templates"
        templates.SetOrAddValue("Walls", "Count", 2)
        XmlFileSerializer.Write(folder, "settings", "xml")

        settings.SetOrAddValue("Language", "en")
        templates.SetOrAddValue("Walls", "Count", 3)
        XmlFileSerializer.Read(folder, "settings", "xml")

        Assert.Equal(3, Directory.GetFiles(folder, "*.xml", SearchOption.AllDirectories).Length)
        Assert.Equal("fi", Application.Settings.GetStringValue("Language", "").Value)
        Assert.Equal(2, Application.Settings.GetIntegerValue("TemplateCache\Templates\Walls", "Count", 0).Value)
        Directory.Delete(folder, True)
    End Sub

    ' A node stored inline whose child links to a file in a subfolder ("Parts/Outer"): the child
    ' is written into that subfolder and reads back from it.
    <Fact>
    Public Sub LinkedChildOfAnInlineNodeReadsBackFromItsSubfolder()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim settings As New StandaloneSettings("Export", "Modules\Ifc")
        settings.SetOrAddValue("Walls\Outer", "Thickness", 300)
        settings.GetOrAddNode("Walls\Outer").Location = "Parts/Outer"
        XmlFileSerializer.Write(settings, folder, "settings", "xml")

        Dim read As StandaloneSettings = XmlFileSerializer.ReadStandalone(Path.Combine(folder, "settings.xml"))

        Directory.Delete(folder, True)
        Assert.Equal(300, read.GetIntegerValue("Walls\Outer", "Thickness", 0).Value)
    End Sub

End Class
