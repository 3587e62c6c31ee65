Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Desktop.Frame
Imports Xunit

''' <summary>
''' The main window as FrameFactory makes it once its licence check has passed (the check itself
''' refuses without a licence, see LicenceTests), and the jobs of its ribbon dispatcher and built-in
''' functions. The frame is not shown: its Load stops in the ribbon manager at a tool looked up by a
''' hidden-string key (see FrameLoadTests, which wait). Runs under Xvfb.
''' </summary>
Public Class FrameTests
    Inherits FrameFixture

    Public Sub New()
        MyBase.New(False)
    End Sub

    <Fact>
    Public Sub FrameLoadsTheCubifierFromTheModuleFolder()
        Assert.NotNull(_frame.ModuleLoader.GetCubifier(New Guid("67651CF2-BAE8-44b3-96B7-52E7B685D347")))
    End Sub

    ' The cube's model holds a table with a Name column and two rows with values: closing such a
    ' cube (new cube, or opening another) disposes its rows and their cells.
    <Fact>
    Public Sub NewCubeSaveAndOpenAgain()
        Dim file = Path.Combine(_folder, "first.cube")
        Dim second = Path.Combine(_folder, "second.cube")
        Click(RibbonContext.BuiltInTool, "DawnOfTheCube")
        Dim table As Table = _frame.CubePlayer.NewModel().Tables.Add(_frame.Cube.Identities.Add("IfcWall", "Wall"))
        Dim column As ColumnBase = table.Columns.Add(_frame.Cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(column.Key, "Wall 1")
        table.Rows.Add().Cells.Add(column.Key, "Wall 2")
        _frame.Cube.Metadata.SetItem("Test.Marker", "second")
        Assert.Equal(OperationResult.OK, _frame.BuiltInFunctions.SaveCubeToFile(second).Result)
        _frame.Cube.Metadata.SetItem("Test.Marker", "kept")

        Assert.Equal(OperationResult.OK, _frame.BuiltInFunctions.SaveCubeToFile(file).Result)
        Assert.Equal(file, _frame.CubeFileName)
        Click(RibbonContext.BuiltInTool, "SaveCube")
        Click(RibbonContext.BuiltInTool, "DawnOfTheCube")
        Assert.False(_frame.Cube.Metadata.Contains("Test.Marker"))

        Click(RibbonContext.BuiltInTool, "OpenCube", file)
        Assert.Equal("kept", _frame.Cube.Metadata("Test.Marker").Value)
        Assert.Equal(file, _frame.CubeFileName)

        Click(RibbonContext.BuiltInTool, "OpenCube", second)
        Assert.Equal("second", _frame.Cube.Metadata("Test.Marker").Value)
        Assert.Equal(second, _frame.CubeFileName)
        Assert.Equal("Wall 2", _frame.Cube.Models.First().Tables("IfcWall").Rows.Last().Cells("Name").Value.ToString())
        ' Opening leaves no handle on the file, and the opened cube saves over it.
        Assert.Equal(OperationResult.OK, _frame.BuiltInFunctions.SaveCubeToFile(second).Result)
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

End Class
