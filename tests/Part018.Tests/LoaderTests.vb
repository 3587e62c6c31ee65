Imports System.IO
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Xunit

Public Class LoaderTests

    ''' <summary>
    ''' Shared empty list, passed wherever a name argument must stay empty.
    ''' </summary>
    Private Shared ReadOnly NoNames As New List(Of String)

    <Fact>
    Public Sub AllowListNarrowsTheScanAndBlockListBeatsIt()
        Dim all As New ModuleLoader()
        all.Load(NoNames, NoNames)
        ' A full, unfiltered load supplies a real layer whose assembly and type names drive the
        ' filters below.
        Dim layer As ModuleInfo = all.LayerInfoCollection.First()
        Dim onlyThisLayer As New List(Of String) From {layer.Type.FullName}

        Dim allowed As New ModuleLoader()
        ' The assembly name is upper-cased, so the allow list must match assembly names
        ' case-insensitively. No cubifier passes both lists, so the cubifier collection must be
        ' empty.
        allowed.Load(NoNames, NoNames, New List(Of String) From {layer.Assembly.ToUpperInvariant()}, onlyThisLayer)
        Assert.Equal(layer.Guid, Assert.Single(allowed.LayerInfoCollection).Guid)
        Assert.Empty(allowed.CubifierInfoCollection)

        Dim blocked As New ModuleLoader()
        ' The block list names the same type in lower case, and the allow list of assemblies is
        ' Nothing; the layer must still be dropped, because blocking wins over the type allow
        ' list.
        blocked.Load(NoNames, New List(Of String) From {layer.Type.FullName.ToLowerInvariant()}, Nothing, onlyThisLayer)
        Assert.Empty(blocked.LayerInfoCollection)
    End Sub

    ' Each kind of module in opt/ is registered and handed out by its Guid as a new instance of its
    ' own type: the layers and templates of part 017, the IFC4 importer (015) and exporter (016). A
    ' Guid of another kind, or of none, finds nothing.
    <Fact>
    Public Sub LoadRegistersEachKindOfModuleOfTheBuildAndHandsItOutByGuid()
        Dim loader As New ModuleLoader()
        loader.Load(NoNames, NoNames)

        Dim layer As ModuleInfo = loader.LayerInfoCollection.First()
        Assert.IsType(layer.Type, loader.GetLayer(layer.Guid))
        Dim template As ModuleInfo = loader.TemplateInfoCollection.First()
        Assert.IsType(template.Type, loader.GetTemplate(template.Guid))
        ' Single requires exactly one cubifier whose assembly name starts with "015".
        Dim cubifier As ModuleInfo = loader.CubifierInfoCollection.Single(Function(i) i.Assembly.StartsWith("015"))
        Dim importer As ICubifierModule = loader.GetCubifier(cubifier.Guid)
        Assert.IsType(cubifier.Type, importer)
        ' Two calls with the same Guid must give different objects, so GetCubifier creates a new
        ' instance on every call.
        Assert.NotSame(importer, loader.GetCubifier(cubifier.Guid))
        Dim decubifier As ModuleInfo = loader.DecubifierInfoCollection.Single(Function(i) i.Assembly.StartsWith("016"))
        Assert.IsType(decubifier.Type, loader.GetDecubifier(decubifier.Guid))
        ' Guids are looked up per kind, so a decubifier's Guid finds no cubifier.
        Assert.Null(loader.GetCubifier(decubifier.Guid))
        Assert.Null(loader.GetLayer(Guid.NewGuid()))
    End Sub

    ' A file in opt/ that is no assembly is passed over, and a second Load keeps one module per
    ' Guid, reporting each repeat as an error.
    <Fact>
    Public Sub BrokenFileIsSkippedAndRepeatedGuidsAreReported()
        ' The junk file is written into the opt folder next to the loader's assembly, where the
        ' scan looks for modules.
        Dim junk As String = Path.Combine(Path.GetDirectoryName(GetType(ModuleLoader).Assembly.Location), "opt", "broken.dll")
        File.WriteAllText(junk, "not an assembly")
        Dim errors As New List(Of String)
        ' Only Error entries are collected; other log entries are ignored.
        Dim handler As EventLogItemAddedEventHandler = Sub(e) If e.Type = EventLogItemType.Error Then errors.Add(e.Message)
        AddHandler Application.EventLogItemAdded, handler
        Try
            Dim loader As New ModuleLoader()
            loader.Load(NoNames, NoNames)
            Dim count As Integer = loader.LayerInfoCollection.Count
            ' The broken file must not produce an error log entry.
            Assert.Empty(errors)
            Assert.True(count > 0)

            ' A second Load on the same loader meets every module again, and the layer count must
            ' stay the same.
            loader.Load(NoNames, NoNames)
            Assert.Equal(count, loader.LayerInfoCollection.Count)
            ' The error count must equal the sum of the four collections read with True, which
            ' means one error for each repeated module.
            Assert.Equal(loader.LayerInfoCollection(True).Count + loader.TemplateInfoCollection(True).Count + loader.CubifierInfoCollection(True).Count + loader.DecubifierInfoCollection(True).Count, errors.Count)
            Assert.Contains(errors, Function(m) m.Contains(loader.LayerInfoCollection.First().Name))
        Finally
            ' The handler is on a shared event and the junk file stays in the shared folder, so
            ' both are removed even when an assert fails.
            RemoveHandler Application.EventLogItemAdded, handler
            File.Delete(junk)
        End Try
    End Sub

End Class
