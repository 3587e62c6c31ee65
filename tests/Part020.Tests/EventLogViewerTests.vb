Imports System.Drawing
Imports System.Linq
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
    ' event, with the counts per severity in its footer.
    <Fact>
    Public Sub ViewerListsReportedEvents()
        Dim collector As New EventCollector
        collector.Start()
        Belritro.Simplebim.Developer.Core.Application.ReportError("Model file could not be read")
        Belritro.Simplebim.Developer.Core.Application.ReportWarning("Unit is missing")
        Belritro.Simplebim.Developer.Core.Application.ReportInformation("Model opened")
        collector.Stop()

        Using viewer As New frmEventLogViewer(collector, collector.Count, SystemIcons.Application)
            Dim tree = FindAll(Of Infragistics.Win.UltraWinTree.UltraTree)(viewer).Single()
            Dim texts = tree.Nodes.Cast(Of Infragistics.Win.UltraWinTree.UltraTreeNode)().Select(Function(n) n.Text).ToList()
            Assert.Equal({"Model file could not be read", "Unit is missing", "Model opened"}, texts)

            Dim footer = FindAll(Of Infragistics.Win.UltraWinStatusBar.UltraStatusBar)(viewer).Single()
            Assert.Equal("1 Errors", footer.Panels("Error").Text)
            Assert.Equal("1 Warnings", footer.Panels("Warning").Text)
            Assert.Equal("1 Informations", footer.Panels("Info").Text)
        End Using
    End Sub

End Class
