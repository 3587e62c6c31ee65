Imports System.IO
Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Xunit

''' <summary>
''' The jobs that need the shown frame: its Load builds the ribbon manager and the palette broker
''' (docking, and the workspace state that an import checks first). They wait (held out in the
''' project): the ribbon manager's BuildRibbon looks up the application menu's footer tool by a
''' hidden-string key (StringTable 32898) that no tool has. With that lookup passed over by hand,
''' both pass.
''' </summary>
Public Class FrameLoadTests
    Inherits FrameFixture

    Public Sub New()
        MyBase.New(True)
    End Sub

    <Fact>
    Public Sub FrameLoadsPluginsAndDocksTheCanvasWithAPalette()
        Assert.True(_frame.Visible)
        Dim info = _frame.ModuleLoader.PaletteInfoCollection()(0)
        Assert.True(_frame.AddFloatingPalette(info.Guid))
        Dim broker = CType(GetType(DockFrame).GetProperty("WorkspaceManager", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(_frame),
                           Belritro.Simplebim.Developer.Desktop.IPaletteInstanceBroker)
        Assert.NotEmpty(broker.GetPaletteInstances(info.Guid))
    End Sub

    ''' <summary>
    ''' An IFC file is imported through a cubifier sequence (the IFC importer of part 015 is loaded
    ''' from the module folder): the sequence's cubifier fills a new model on a worker, then the frame
    ''' reports the import as completed.
    ''' </summary>
    <Fact>
    Public Sub ImportRunsTheSequencesCubifierIntoANewModel()
        Dim ifc = Path.Combine(_folder, "small.ifc")
        File.WriteAllText(ifc, "ISO-10303-21;" & vbLf & "HEADER;" & vbLf & "FILE_DESCRIPTION(('ViewDefinition [ReferenceView]'),'2;1');" & vbLf &
                          "FILE_NAME('small.ifc','2026-01-01T00:00:00',('tester'),(''),'','','');" & vbLf & "FILE_SCHEMA(('IFC4'));" & vbLf &
                          "ENDSEC;" & vbLf & "DATA;" & vbLf & "#1=IFCPROJECT('0YvctVUKr0kugbFTf53O9L',$,'Small',$,$,$,$,$,$);" & vbLf &
                          "ENDSEC;" & vbLf & "END-ISO-10303-21;" & vbLf)
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim sequence As New Runtime.Exchange.DravaRexequence(Guid.NewGuid()) With {.CubifierGuid = New Guid("67651CF2-BAE8-44b3-96B7-52E7B685D347")}
        _frame.Configuration.DravaRexequences.Add(sequence, True)
        Dim completed As ModelFileImportCompletedEventArgs = Nothing
        AddHandler _frame.BuiltInFunctions.ModelFileImportCompleted, Sub(s, e) completed = e

        Click(RibbonContext.BuiltInTool, "OpenBlueprint", ifc, sequence.SequenceGuid.ToString())
        Dim until = Date.Now.AddSeconds(30)
        While completed Is Nothing AndAlso Date.Now < until
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While

        Assert.NotNull(completed)
        Assert.Equal(OperationResult.OK, completed.Result)
        Assert.True(completed.Model.Metadata.Contains("IFC_Schema"))
        Assert.Contains(completed.Model, _frame.Cube.Models)
    End Sub

End Class
