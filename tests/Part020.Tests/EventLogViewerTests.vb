Imports System.Drawing
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Desktop
Imports Xunit

' The Application's event log is shared by every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class EventLogViewerTests

    Private Shared Function FindAll(Of T As Control)(root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(FindAll(Of T)(child))
        Next
        Return found
    End Function

    ' The events that an EventCollector gathers from the application's reports are listed by the
    ' event-log viewer (as the launcher and SingleModelPlayer.ShowEventLog open it), one node per
    ' event, a report group as a node of its own that holds its events and shows the most severe
    ' icon below it, with the counts per severity in its footer. The footer's severity buttons
    ' hide and show their events again, and Expand opens the groups of the shown events.
    <Fact>
    Public Sub ViewerListsReportedEvents()
        Dim collector As New EventCollector
        collector.Start()
        Belritro.Simplebim.Developer.Core.Application.StartReportGroup("Open model")
        Belritro.Simplebim.Developer.Core.Application.ReportError("Model file could not be read")
        Belritro.Simplebim.Developer.Core.Application.ReportWarning("Unit is missing")
        Belritro.Simplebim.Developer.Core.Application.EndReportGroup()
        Belritro.Simplebim.Developer.Core.Application.ReportInformation("Model opened")
        collector.Stop()

        Using viewer As New frmEventLogViewer(collector, collector.Count, SystemIcons.Application)
            Dim tree = FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(viewer).Single()
            Dim texts = tree.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Select(Function(n) n.Text).ToList()
            Assert.Equal({"Open model", "Model opened"}, texts)
            Dim group = tree.Nodes(0)
            ' The group's events that the tree shows (the TreeView's own nodes).
            Dim shown = Function() CType(group, TreeNode).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToList()
            Assert.Equal({"Model file could not be read", "Unit is missing"}, shown())
            Assert.Same(group.Nodes(0).Cells("Type").Appearance.Image, group.Cells("Type").Appearance.Image)
            Assert.NotSame(group.Nodes(1).Cells("Type").Appearance.Image, group.Cells("Type").Appearance.Image)

            Dim footer = FindAll(Of Infragistics.Win.UltraWinStatusBar.UltraStatusBar)(viewer).Single()
            Assert.Equal("1 Errors", footer.Panels("Error").Text)
            Assert.Equal("1 Warnings", footer.Panels("Warning").Text)
            Assert.Equal("1 Informations", footer.Panels("Info").Text)

            ' A click on a footer button, as the status strip reports it.
            Dim click = Sub(key As String) GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(footer, {New ToolStripItemClickedEventArgs(footer.Items.Cast(Of ToolStripItem)().Single(Function(item) item.Tag Is footer.Panels(key)))})
            click("Warning")
            Assert.Equal({"Model file could not be read"}, shown())
            click("Warning")
            Assert.Equal({"Model file could not be read", "Unit is missing"}, shown())

            group.Expanded = False
            click("expander2")
            Assert.False(group.Expanded)
            click("expander2")
            Assert.True(group.Expanded)

            ' Shown, the tree fills the viewer above its footer, and every footer panel lies within it.
            viewer.Show()
            Dim area = viewer.ClientSize
            Assert.Equal(New Rectangle(0, 0, area.Width, area.Height - footer.Height), tree.Bounds)
            Assert.Equal(New Rectangle(0, tree.Bottom, area.Width, footer.Height), footer.Bounds)
            For Each item As ToolStripItem In footer.Items
                Assert.True(item.Placement = ToolStripItemPlacement.Main AndAlso item.Bounds.Right <= area.Width, item.Text & " lies outside the viewer")
            Next
        End Using
    End Sub

    ' With nothing reported, the viewer (as SingleModelPlayer.ShowEventLog opens it after a quiet
    ' run) still takes a click on a severity button and on the copy button.
    <Fact>
    Public Sub EmptyViewerTakesFilterAndCopyClicks()
        Dim collector As New EventCollector
        Using viewer As New frmEventLogViewer(collector, collector.Count, SystemIcons.Application)
            Dim footer = FindAll(Of Infragistics.Win.UltraWinStatusBar.UltraStatusBar)(viewer).Single()
            Dim click = Sub(key As String) GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(footer, {New ToolStripItemClickedEventArgs(footer.Items.Cast(Of ToolStripItem)().Single(Function(item) item.Tag Is footer.Panels(key)))})
            click("Warning")
            click("Exceptions")
            Assert.Empty(FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(viewer).Single().Nodes)
        End Using
    End Sub

    ' A collector disposed by a Using block without Stop no longer collects, and the
    ' application's later reports still reach the collectors that run.
    <Fact>
    Public Sub DisposedCollectorLeavesLaterReportsToTheRunningOnes()
        Using early As New EventCollector
            early.Start()
        End Using
        Dim collector As New EventCollector
        collector.Start()
        Belritro.Simplebim.Developer.Core.Application.ReportError("Model file could not be read")
        collector.Stop()

        Assert.Equal(1, collector.Errors)
    End Sub

End Class
