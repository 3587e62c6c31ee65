Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Xunit

Public Class ModelViewTests

    ' A wall table with a Name column holding the given values (Nothing leaves the cell out), its
    ' model view and the loaded index of the column view.
    Private Shared Function NameIndex(table As Table, ParamArray names As String()) As ColumnViewStringIndex
        Dim cube As Cube = table.Model.Cube
        Dim column As ColumnBase = table.Columns.Add(cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        For Each name As String In names
            Dim row As Row = table.Rows.Add()
            If name IsNot Nothing Then row.Cells.Add(column.Key, name)
        Next
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())
        Return CType(view.InScopeTables.First().InScopeColumns("Name").GetIndex(False), ColumnViewStringIndex)
    End Function

    Private Shared Function NewTable() As Table
        Dim cube As New Cube()
        Return cube.Models.Add().Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
    End Function

    ' Filtered-in reads made first after the index is loaded resolve the filtered-in values.
    <Fact>
    Public Sub FilteredInValuesAreResolvedWhenFirstRead()
        Dim index As ColumnViewStringIndex = NameIndex(NewTable(), "Door", "DOOR", "Wall")
        Assert.Equal(2, index.GetFilteredInRowsForCellValueCaseInsensitive(New StringValue("door")).Count)

        index = NameIndex(NewTable(), "Door", "DOOR")
        Assert.Equal(ValueDistributionType.UniqueValues, index.FilteredInValueDistribution)
    End Sub

    ' A row without a value leaves the table: the column then holds a single value.
    <Fact>
    Public Sub RemovingARowWithoutValueUpdatesTheDistribution()
        Dim table As Table = NewTable()
        Dim index As ColumnViewStringIndex = NameIndex(table, "A", Nothing)
        Assert.Equal(ValueDistributionType.MultipleValues, index.InScopeValueDistribution)

        table.Rows.Remove(table.Rows.Last().Key)

        Assert.Equal(ValueDistributionType.SingleValue, index.InScopeValueDistribution)
    End Sub

    ' The only classified row leaves the table: the view no longer reports the classification.
    <Fact>
    Public Sub RemovingTheOnlyClassifiedRowUnclassifiesTheView()
        Dim table As Table = NewTable()
        table.Rows.Add()
        table.Rows.Add()
        Dim zone = table.Model.Cube.Classifications.Add("Zone", "Zone", "", False)
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())
        Dim tableView As TableView = view.InScopeTables.First()
        tableView.RowClassifications.Add(zone, tableView.InScopeRows.First())
        Assert.True(view.HasClassifiedRows(zone.Key))

        table.Rows.Remove(table.Rows.First().Key)

        Assert.False(view.HasClassifiedRows(zone.Key))
    End Sub

    ' A 2D appearance override set on a new row view is what the row's 2D appearance resolves to.
    <Fact>
    Public Sub RowTwoDOverrideIsResolved()
        Dim table As Table = NewTable()
        table.Rows.Add()
        table.Model.Cube.Appearances2D.Add("Red", New Appearance2DInfo(System.Drawing.Color.Red, 2, New Line2DPattern(1, 1)))
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())
        Dim row As RowView = view.InScopeTables.First().InScopeRows.First()

        row.SetAppearance2DOverride("Red")

        Assert.Equal(System.Drawing.Color.Red.ToArgb(), row.GetAppearance2DInfo().Color.ToArgb())
    End Sub

    ' A user converts the column that is the table view's default column, and the one that is its
    ' name column: the default follows the new column view, and a name column that is no longer
    ' a string column is let go instead of pointing at the disposed view.
    <Fact>
    Public Sub ConvertedDefaultAndNameColumnsDoNotStayOnTheOldView()
        Dim table As Table = NewTable()
        Dim cube As Cube = table.Model.Cube
        Dim count As ColumnBase = table.Columns.Add(cube.Identities.Add("Count", "Count"), ColumnType.Integer, AggregationType.Single)
        Dim name As ColumnBase = table.Columns.Add(cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())
        Dim tableView As TableView = view.InScopeTables.First()
        tableView.DefaultColumn = tableView.InScopeColumns("Count")
        tableView.NameColumn = tableView.InScopeColumns("Name")

        table.Columns.ConvertColumn(table.Columns.PrepareConvertColumn(count, ColumnType.Double))
        table.Columns.ConvertColumn(table.Columns.PrepareConvertColumn(name, ColumnType.Integer))

        Assert.Same(tableView.InScopeColumns("Count"), tableView.DefaultColumn)
        Assert.Null(tableView.NameColumn)
    End Sub

    ' A kept list of groups whose view group was replaced (the view's groups cleared and the group
    ' added again) takes the current view group in the old one's place.
    <Fact>
    Public Sub RefreshPutsTheCurrentGroupInPlaceOfTheDisposedOne()
        Dim table As Table = NewTable()
        Dim zone As RowGroupBase = table.Model.Groups.Add("Zone 1", RowGroupType.Manual)
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())
        Dim groups As New RowViewGroupCollection(view.InScopeGroups.Add(zone))
        view.InScopeGroups.Clear()
        Dim current As RowViewGroup = view.InScopeGroups.Add(zone)

        groups.Refresh(view, False)

        Assert.Same(current, groups.First)
    End Sub

    ' Two ad-hoc groups made by name from one view are two groups, so one group list holds both.
    <Fact>
    Public Sub AdHocGroupsMadeByNameAreTwoGroups()
        Dim table As Table = NewTable()
        table.Rows.Add()
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())

        Dim groups As New RowViewGroupCollection({New RowViewGroup("A", view), New RowViewGroup("B", view)})

        Assert.Equal(2, groups.Count)
    End Sub

    ' Removing a view's appearance override announces the change beforehand, as setting one does.
    <Fact>
    Public Sub RemovingTheAppearanceOverrideAnnouncesTheChange()
        Dim table As Table = NewTable()
        table.Model.Cube.Appearances3D.Add("Red", System.Drawing.Color.Red)
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())
        view.SetAppearance3DOverride("Red")
        Dim announced As Integer = 0
        AddHandler view.BeforeConfigurationChange, Sub(source, e) announced += 1

        view.RemoveAppearance3DOverride()

        Assert.Equal(1, announced)
    End Sub

    ' A suspender resumes only the suspension it made itself: its own is ended, another caller's
    ' is left in place.
    <Fact>
    Public Sub SuspenderResumesOnlyItsOwnSuspension()
        Dim table As Table = NewTable()
        Dim view As New PlainView()
        table.Model.ModelViews.Add(view, Guid.NewGuid())

        Dim own As New ModelViewEventSuspender(view)
        own.SuspendEventsIfNeeded(False)
        own.ResumeEventsIfNeeded()
        Assert.False(view.IsSuspendedEvents)

        view.SuspendEvents(False)
        Dim other As New ModelViewEventSuspender(view)
        other.SuspendEventsIfNeeded(False)
        other.ResumeEventsIfNeeded()
        Assert.True(view.IsSuspendedEvents)
    End Sub

End Class
