Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Editor.Core.Common
Imports Xunit

''' <summary>
''' Settings keeps the startup script and its flags in shared state, so every test starts from
''' NewScript, which resets them.
''' </summary>
Public Class StartupScriptTests

    Private Shared Function NewScript(ParamArray lines As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim script As String = Path.Combine(folder, "run.txt")
        File.WriteAllLines(script, lines)
        ' Clears the items and the startup flag left in the shared Settings by an earlier test.
        Settings.StartupScript.Clear()
        Settings.ApplicationStartupCompleted = False
        Return script
    End Function

    <Fact>
    Public Sub ScriptWithVariablesAndCommentsIsSteppedThroughByItsDoneMarkers()
        ' The comment line, the variable line and the blank line are not commands, which leaves 4
        ' items: import, apply, export and close.
        Dim script As String = NewScript("# batch export", "variable: out={PATH}/out", "import: {FILE}", "",
                                         "apply: {DIR}/walls.sbt", "export: {out}/{NAME}.{EXT}", "close: {out}/fail.log")
        Dim folder As String = Path.GetDirectoryName(script)
        Dim model As String = Path.Combine(folder, "tower.ifc")
        File.WriteAllText(model, "")
        ' The model sits in the script's folder, so {DIR} and {PATH} both give that folder here.
        Settings.ParseStartupScriptFile(script, model)

        Dim item As ModuleConfigurationItem = Nothing
        Assert.True(Settings.HasStartupScript)
        Assert.Equal(4, Settings.StartupScript.Count)
        ' At first the one-argument call yields nothing while the overload given False yields the
        ' import; after FileImportDone the one-argument call moves on.
        Assert.False(Settings.TryGetNextStartupScriptItem(item))
        Assert.True(Settings.TryGetNextStartupScriptItem(False, item))
        Assert.Equal(Tuple.Create("import", model), Tuple.Create(item.Key, item.Value))

        ' Each done call marks the current item, so the next call returns the one after it.
        Settings.FileImportDone()
        Assert.True(Settings.TryGetNextStartupScriptItem(item))
        Assert.Equal(Tuple.Create("apply", folder & "/walls.sbt"), Tuple.Create(item.Key, item.Value))
        Settings.TemplateApplyDone()
        Assert.True(Settings.TryGetNextStartupScriptItem(item))
        ' {out} expands to folder/out, {NAME} to tower and {EXT} to ifc, all taken from tower.ifc.
        Assert.Equal(Tuple.Create("export", folder & "/out/tower.ifc"), Tuple.Create(item.Key, item.Value))
        Settings.FileExportDone()
        Assert.True(Settings.TryGetNextStartupScriptItem(item))
        Assert.Equal("close", item.Key)

        Dim failLog As String = Nothing
        ' The close item's value, with {out} expanded, becomes the fail log path.
        Assert.True(Settings.HasStartupClose)
        Assert.True(Settings.TryGetStartupFailLogFile(failLog))
        Assert.Equal(folder & "/out/fail.log", failLog)
    End Sub

    <Fact>
    Public Sub UnknownCommandInAnyLetterCaseIsMarkedDone()
        Settings.ParseStartupScriptFile(NewScript("Frobnicate: now", "save: model.sbc"), Nothing)
        ' Set here, unlike the first test, so the one-argument call yields the first item at once.
        Settings.ApplicationStartupCompleted = True

        Dim item As ModuleConfigurationItem = Nothing
        Assert.True(Settings.TryGetNextStartupScriptItem(item))
        ' The key keeps the letter case it has in the script.
        Assert.Equal("Frobnicate", item.Key)
        ' UnknownDone takes the key as written, so an unknown command is passed over like a known
        ' one.
        Settings.UnknownDone(item.Key)
        Assert.True(Settings.TryGetNextStartupScriptItem(item))
        Assert.Equal("save", item.Key)
        Settings.FileSaveDone()
        ' Both items are done, so nothing is left to return.
        Assert.False(Settings.TryGetNextStartupScriptItem(item))
    End Sub

    <Fact>
    Public Sub ModelFileWithoutExtensionGivesAnEmptyExtAndTheScriptIsParsed()
        Dim script As String = NewScript("import: {FILE}", "export: {DIR}/{NAME}.{EXT}")
        ' No extension: {EXT} becomes empty and the export value ends in a bare dot, model & ".".
        Dim model As String = Path.Combine(Path.GetDirectoryName(script), "tower")
        File.WriteAllText(model, "")
        Settings.ParseStartupScriptFile(script, model)

        Dim item As ModuleConfigurationItem = Nothing
        ' Two command lines give two items.
        Assert.Equal(2, Settings.StartupScript.Count)
        Assert.True(Settings.TryGetNextStartupScriptItem(False, item))
        Settings.FileImportDone()
        Assert.True(Settings.TryGetNextStartupScriptItem(False, item))
        Assert.Equal(Tuple.Create("export", model & "."), Tuple.Create(item.Key, item.Value))
    End Sub

End Class
