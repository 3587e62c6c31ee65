Imports System.IO
Imports System.Threading
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Progress
Imports Xunit

Public Class ApplicationTests

    <Fact>
    Public Sub ProgressStepsGetTheirTimeThroughApplicationProgress()
        Dim progress As ProgressManager = Application.Progress
        Dim steps As New ProgressStepCollection From {New ProgressStep("read"), New ProgressStep("write")}
        Dim completed As Integer = 0
        AddHandler progress.StepCompleted, Sub(s, e) completed += 1

        ' The run has a total of 10 and two steps. Forward(4) puts the position at 4, and Done
        ' leaves it there, since the test asserts 4 and not 10.
        progress.Start("Export", 10, steps)
        progress.Forward(4)
        ' The sleeps give each step a measurable duration, so Time > Zero cannot be met by a step
        ' of zero length.
        Thread.Sleep(30)
        ' StepComplete ends "read" and raises StepCompleted. Done then ends "write" without a
        ' second event, which is why completed stays 1.
        progress.StepComplete()
        Thread.Sleep(30)
        progress.Done()

        Assert.False(progress.IsRunning)
        Assert.Equal(4, progress.CurrentPosition)
        Assert.Equal(1, completed)
        Assert.True(steps(0).Time > TimeSpan.Zero)
        Assert.True(steps(1).Time > TimeSpan.Zero)
    End Sub

    ' A run of a single step ends with Done alone: that step still gets its time.
    <Fact>
    Public Sub TheOnlyStepGetsItsTimeAtDone()
        Dim progress As ProgressManager = Application.Progress
        Dim steps As New ProgressStepCollection From {New ProgressStep("read")}

        progress.Start("Import", 1, steps)
        Thread.Sleep(30)
        progress.Done()

        Assert.True(steps(0).Time > TimeSpan.Zero)
    End Sub

    <Fact>
    Public Sub ReportsRaiseEventLogItemsWithTheirGroupLevel()
        Dim items As New List(Of EventLogItemEventArgs)
        ' The handler is kept in a variable so that RemoveHandler detaches the same delegate from
        ' the shared Application event.
        Dim handler As EventLogItemAddedEventHandler = Sub(e) items.Add(e)
        AddHandler Application.EventLogItemAdded, handler

        ' The three calls raise a group start, a warning and a group end, in that order. The
        ' warning inside the group has a higher Level than the group start.
        Application.StartReportGroup("Import")
        Application.ReportWarning("No walls")
        Application.EndReportGroup()
        RemoveHandler Application.EventLogItemAdded, handler

        Assert.Equal({EventLogItemType.GroupStart, EventLogItemType.Warning, EventLogItemType.GroupEnd}, items.Select(Function(i) i.Type).ToArray())
        Assert.Equal("No walls", items(1).Message)
        Assert.True(items(1).Level > items(0).Level)
    End Sub

    ' The startup script's log item (023): reports go into the named file, each line indented by
    ' its group, until an empty name sends them back to standard output.
    <Fact>
    Public Sub ReportsGoIntoTheLogFileIndentedByGroup()
        Dim logFile As String = Path.GetTempFileName()
        ' From here on, reports go into logFile. The group is written as "+ Import" and the
        ' warning inside it is indented two spaces.
        Application.ReportToFile(logFile)
        Application.StartReportGroup("Import")
        Application.ReportWarning("No walls")
        Application.EndReportGroup()
        Assert.True(Application.IsReportingToFile)
        ' An empty name stops file reporting, so the next report does not reach the file.
        Application.ReportToFile("")
        Application.ReportInformation("Not in the file")

        Dim lines As New List(Of String)
        ' FileShare.ReadWrite lets the log be read even while a writer still holds it open.
        Using reader As New StreamReader(New FileStream(logFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Do While reader.Peek() >= 0
                lines.Add(reader.ReadLine())
            Loop
        End Using
        Assert.False(Application.IsReportingToFile)
        ' Skip(1) passes over the file's first line, which the test does not check.
        Assert.Equal({"+ Import", "  No walls"}, lines.Skip(1).Take(2))
        Assert.DoesNotContain("Not in the file", lines)
    End Sub

    ' Reporting into a second file releases the first one, which can then be opened alone.
    <Fact>
    Public Sub ANewLogFileReleasesThePreviousOne()
        Dim firstFile As String = Path.GetTempFileName()
        Application.ReportToFile(firstFile)
        Application.ReportToFile(Path.GetTempFileName())
        Try
            ' Opening with FileShare.None succeeds only if no other handle to the first file is
            ' open.
            Using New FileStream(firstFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
        Finally
            ' Finally sends reports back to standard output even when the open fails.
            Application.ReportToFile("")
        End Try
    End Sub

End Class
