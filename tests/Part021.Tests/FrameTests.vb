Imports System.IO
Imports System.Reflection
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Xunit

''' <summary>
''' The main window as FrameFactory makes it once its licence check has passed (the check itself
''' refuses without a licence, see LicenceTests), and the jobs of its ribbon
''' dispatcher and built-in functions. Runs under Xvfb.
''' </summary>
Public Class FrameTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "Part021.Tests." & Guid.NewGuid().ToString("N"))
    Private ReadOnly _frame As DockFrame

    Public Sub New()
        Directory.CreateDirectory(_folder)
        _frame = CType(Activator.CreateInstance(GetType(DockFrame), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing,
                                                New Object() {New List(Of String), New List(Of String), Nothing, Nothing}, Nothing), DockFrame)
        _frame.Show()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _frame.Dispose()
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>A ribbon click as the ribbon manager reports it (context, tool name, tag).</summary>
    Private Sub Click(context As RibbonContext, toolName As String, Optional tag As Object = Nothing, Optional parameter As String = Nothing)
        Dim argsType = GetType(DockFrame).Assembly.GetType("RibbonEvents.RibbonTabContextEventArgs")
        Dim args = Activator.CreateInstance(argsType, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing,
                                            New Object() {context, toolName, Guid.Empty, Nothing, tag, Nothing, parameter}, Nothing)
        GetType(DockFrame).GetMethod("DoRibbonToolClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_frame, New Object() {Nothing, args})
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

    <Fact>
    Public Sub NewCubeSaveAndOpenAgain()
        Dim file = Path.Combine(_folder, "first.cube")
        Click(RibbonContext.BuiltInTool, "DawnOfTheCube")
        _frame.Cube.Metadata.SetItem("Test.Marker", "kept")

        Assert.Equal(OperationResult.OK, _frame.BuiltInFunctions.SaveCubeToFile(file).Result)
        Assert.Equal(file, _frame.CubeFileName)
        Click(RibbonContext.BuiltInTool, "SaveCube")
        Click(RibbonContext.BuiltInTool, "DawnOfTheCube")
        Assert.False(_frame.Cube.Metadata.Contains("Test.Marker"))

        Click(RibbonContext.BuiltInTool, "OpenCube", file)
        Assert.Equal("kept", _frame.Cube.Metadata("Test.Marker").Value)
        Assert.Equal(file, _frame.CubeFileName)
    End Sub

    <Fact>
    Public Sub MergeAddsTheModelsOfASecondCube()
        Dim file = Path.Combine(_folder, "second.cube")
        Click(RibbonContext.BuiltInTool, "DawnOfTheCube")
        _frame.CubePlayer.NewModel()
        Assert.Equal(OperationResult.OK, _frame.BuiltInFunctions.SaveCubeToFile(file).Result)

        Click(RibbonContext.BuiltInTool, "DawnOfTheCube")
        _frame.CubePlayer.NewModel()
        Assert.Equal(OperationResult.OK, _frame.BuiltInFunctions.MergeCubeFromFile(file).Result)
        Assert.Equal(2, _frame.Cube.Models.Count)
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
