Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices
Imports Belritro.Simplebim.Editor.Core.Common
Imports Xunit

' The start runs as Sub Main runs it: the launcher's application class (Friend, so reached by name)
' is run with the command line. The licence check stays in force and the start ends before it, at
' the error box its code shows; a second thread answers each box, as a user would.
Public Class StartTests

    ''' <summary>
    ''' Clears the shared startup settings first, so each test sees only what this start sets. It
    ''' then runs the launcher on an STA thread while this thread closes each modal box once, every
    ''' 200 ms, and returns how many boxes it closed.
    ''' </summary>
    Private Shared Function Start(ParamArray args As String()) As Integer
        Settings.StartupScript.Clear()
        Settings.HasStartupParameters = False
        ' The True passed to GetType makes a missing launcher type throw here rather than return
        ' Nothing.
        Dim app = DirectCast(Activator.CreateInstance(Type.GetType("Launcher.DesktopApplication, 023_Launcher", True), True), WindowsFormsApplicationBase)
        Dim answered As New List(Of Form)
        ' Run blocks until the application ends, so it gets its own thread while this one answers
        ' the boxes.
        Dim runner As New Thread(Sub() app.Run(args))
        runner.SetApartmentState(ApartmentState.STA)
        runner.Start()
        Dim deadline As Date = Date.Now.AddSeconds(60)
        While runner.IsAlive AndAlso Date.Now < deadline
            For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                ' The answered list keeps a box that is still open on the next pass from being
                ' closed or counted twice.
                If box.Modal AndAlso Not answered.Contains(box) Then
                    answered.Add(box)
                    ' BeginInvoke posts Close to the box's own runner thread, since Windows Forms
                    ' controls may not be touched from another thread.
                    box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                End If
            Next
            Thread.Sleep(200)
        End While
        ' Join(0) does not wait: it fails the test when the runner is still alive after the
        ' 60-second deadline.
        Assert.True(runner.Join(0), "the start did not end")
        Return answered.Count
    End Function

    ''' <summary>
    ''' Each file gets a fresh folder of its own, so a test can place a model file beside it.
    ''' </summary>
    Private Shared Function NewFile(name As String, ParamArray lines As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, name)
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    <Fact>
    Public Sub StartWithoutFileEndsAfterItsErrorBox()
        Assert.Equal(1, Start())
        Assert.Empty(Settings.StartupScript)
    End Sub

    <Theory>
    <InlineData("tower.ifc", "import")>
    <InlineData("tower.scb", "open")>
    Public Sub FileArgumentBecomesTheStartupItem(name As String, key As String)
        Dim model As String = NewFile(name)
        Assert.Equal(1, Start(model))
        Dim item = Assert.Single(Settings.StartupScript)
        Assert.Equal(Tuple.Create(key, model), Tuple.Create(item.Key, item.Value))
        Assert.True(Settings.HasStartupParameters)
    End Sub

    <Fact>
    Public Sub IniArgumentIsReadAsStartupScriptForTheModelFile()
        ' The "# batch" line adds no item. For tower.ifc in folder D, {FILE} becomes its full path
        ' and {DIR}/{NAME} becomes D/tower.scb.
        Dim script As String = NewFile("run.ini", "# batch", "import: {FILE}", "save: {DIR}/{NAME}.scb")
        Dim model As String = Path.Combine(Path.GetDirectoryName(script), "tower.ifc")
        IO.File.WriteAllText(model, "")
        Start(script, model)
        Assert.Equal({"import", "save"}, Settings.StartupScript.Select(Function(i) i.Key))
        Assert.Equal({model, Path.GetDirectoryName(script) & "/tower.scb"}, Settings.StartupScript.Select(Function(i) i.Value))
    End Sub

End Class
