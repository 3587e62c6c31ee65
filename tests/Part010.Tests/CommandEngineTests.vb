Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Xunit

Public Class CommandEngineTests

    ' A cell value set through the command engine comes back to its old value when the undo command
    ' the engine hands out is undone, and to the new one when the redo it hands out is done.
    <Fact>
    Public Sub SetCellValueIsUndoneAndDoneAgain()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim column As ColumnBase = table.Columns.Add(cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        Dim row As Row = table.Rows.Add()
        row.Cells.Add(column.Key, "A")
        Dim command As New SetCellValues(column, row, New StringValue("B"))
        Dim engine As CommandEngine = CommandEngine.Create()

        Dim undo As CommandBase = Nothing
        Dim redo As CommandBase = Nothing
        AddHandler engine.UndoableCommandDone, Sub(sender, e) undo = e.UndoCommand
        AddHandler engine.CommandUndone, Sub(sender, e) redo = e.RedoCommand

        engine.DoModelCommandWithUndo(model, command)
        Assert.Equal("B", row.Cells("Name").Value.ToString())
        engine.UndoModelCommand(model, CType(undo, ModelCommandBase))
        Assert.Equal("A", row.Cells("Name").Value.ToString())
        engine.DoModelCommandWithUndo(model, CType(redo, ModelCommandBase))
        Assert.Equal("B", row.Cells("Name").Value.ToString())
    End Sub

    ' Replacing a whole cell text with no text, trimming the result, clears the cell.
    <Fact>
    Public Sub ReplaceEverythingWithNoTextAndTrimClearsTheCell()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim name = cube.Identities.Add("Name", "Name")
        Dim column As ColumnBase = table.Columns.Add(name, ColumnType.String, AggregationType.Single)
        Dim row As Row = table.Rows.Add()
        row.Cells.Add(column.Key, "A")

        CommandEngine.Create().DoModelCommandWithUndo(model, New ReplaceCellValuesString(table, name, Query.StringOperator.Equal, False, "A",
                                                                                        ReplaceCellValueStringOperator.Everything, Nothing, True))
        Assert.False(row.Cells("Name").HasValue)
    End Sub

    ' Undoing the filtering in of two groups, one of them filtered in already, leaves that one
    ' filtered in.
    <Fact>
    Public Sub UndoingFilterInKeepsGroupsFilteredInBefore()
        Dim model As Model = New Cube().Models.Add()
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Dim before As RowViewGroup = view.InScopeGroups.Add(model.Groups.Add("G1", RowGroupType.Manual))
        Dim added As RowViewGroup = view.InScopeGroups.Add(model.Groups.Add("G2", RowGroupType.Manual))
        view.FilteredInGroups.Add(before)
        Dim engine As CommandEngine = CommandEngine.Create()
        Dim undo As CommandBase = Nothing
        AddHandler engine.UndoableCommandDone, Sub(sender, e) undo = e.UndoCommand

        engine.DoModelViewCommandWithUndo(view, New AddFilteredInRowViewGroups({before, added}, view))
        Assert.True(added.IsFilteredIn)
        engine.UndoModelViewCommand(view, CType(undo, ModelViewCommandBase))
        Assert.True(before.IsFilteredIn)
        Assert.False(added.IsFilteredIn)
    End Sub

    ' A status cell that replaces a reference drops the referenced row's link back to the old
    ' referencing cell; a status cell keeps the type name its CellData carries.
    <Fact>
    Public Sub StatusCellDropsTheOldReferenceAndKeepsItsTypeName()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim spaces As Table = model.Tables.Add(cube.Identities.Add("IfcSpace", "Space"))
        spaces.AllowReferencedBy = True
        Dim spaceName As ColumnBase = spaces.Columns.Add(cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        Dim space As Row = spaces.Rows.Add()
        space.Cells.Add(spaceName.Key, "Space 1")
        Dim walls As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim inSpace As ColumnBase = walls.Columns.Add(cube.Identities.Add("Space", "Space"), ColumnType.Reference, AggregationType.Single)
        Dim wall As Row = walls.Rows.Add()
        wall.Cells.Add(inSpace.Key, New ReferenceValue(spaces.Key, space.Key))
        Assert.Equal(1, space.ReferencedBy.Count)

        Dim cell As Cell = wall.Cells.Add(inSpace.Key, New CellData(CellStatus.Failed, "IfcLabel"))

        Assert.Equal(0, space.ReferencedBy.Count)
        Assert.Equal("IfcLabel", cell.TypeName)
    End Sub

    ' A group's rule with a date filter on two columns, replaced through the command engine, comes
    ' back whole when the change is undone.
    <Fact>
    Public Sub ReplacedDateRuleIsUndone()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim identities = {cube.Identities.Add("Built", "Built"), cube.Identities.Add("Checked", "Checked")}
        Dim item As New Query.DateTimeValueQueryItem(identities, Query.DateTimeOperator.Equal, New Date(2024, 5, 1))
        Dim rule As New Query.ModelRowQuery(model)
        rule.AddQueryItem(item)
        Dim group = CType(model.Groups.Add("Built in May", RowGroupType.RuleBased), RuleBasedRowGroup)
        group.Rule = rule
        Dim engine As CommandEngine = CommandEngine.Create()
        Dim undo As CommandBase = Nothing
        AddHandler engine.UndoableCommandDone, Sub(sender, e) undo = e.UndoCommand

        engine.DoModelCommandWithUndo(model, New SetRowGroupRule(group, New Query.ModelRowQuery(model)))
        engine.UndoModelCommand(model, CType(undo, ModelCommandBase))

        Dim restored = CType(group.Rule.QueryItems.Single(), Query.DateTimeValueQueryItem)
        Assert.Equal(identities, restored.ColumnIdentities)
        Assert.True(restored.Equals(item))
    End Sub

End Class
