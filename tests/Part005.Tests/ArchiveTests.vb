Imports System.IO
Imports System.Text
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Common.ArchiveModel
Imports Xunit

''' <summary>
''' Each test works on its own archive file in the temp folder, named by a new GUID.
''' </summary>
Public Class ArchiveTests

    ' Writes a signed archive with one entry and returns its file.
    Private Shared Function WriteArchive(signature As String, password As String) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sba")
        Dim archive As Archive = Nothing
        ' Only the second argument differs between tests; the refusal test passes a value other
        ' than the required signer.
        Dim sign As New ArchiveSignature("Belritro", signature, "Editor", New Version("9.1"))
        ' A Nothing password writes an archive without one.
        Assert.True(Archive.TryCreate(sign, file, password, archive))
        Using data As New MemoryStream(Encoding.UTF8.GetBytes("<template name=""walls"" />"))
            archive.AddArchiveEntry("template.xml", data)
        End Using
        ' The archive is disposed before the path is returned, so the file is closed before a test
        ' opens it again.
        archive.Dispose()
        Return file
    End Function

    Private Shared Function ReadEntry(file As String, password As String) As String
        Dim archive As Archive = Nothing
        Dim message As String = Nothing
        Dim entry As ArchiveEntry = Nothing
        Dim stream As MemoryStream = Nothing
        ' The message is handed to the assertion so that a refusal shows its reason.
        Assert.True(Archive.TryCreate(file, True, password, message, archive), message)
        Try
            ' "*.xml" matches the single entry, template.xml.
            Assert.True(archive.TryGetFirstValidEntry("*.xml", entry))
            Assert.True(archive.TryGetMemoryStream(entry, message, stream), message)
            Return Encoding.UTF8.GetString(stream.ToArray())
        Finally
            archive.Dispose()
        End Try
    End Function

    <Fact>
    Public Sub PasswordProtectedArchiveIsReadBackOnlyWithItsPassword()
        Dim file As String = WriteArchive("Belritro", "walls2024")
        Assert.Equal("<template name=""walls"" />", ReadEntry(file, "walls2024"))

        Dim archive As Archive = Nothing
        Dim message As String = Nothing
        Dim entry As ArchiveEntry = Nothing
        Dim stream As MemoryStream = Nothing
        ' Without the password the archive still opens and its entry is found, but reading the
        ' entry's content fails.
        Assert.True(Archive.TryCreate(file, True, Nothing, message, archive))
        Assert.True(archive.TryGetFirstValidEntry("*.xml", entry))
        Assert.False(archive.TryGetMemoryStream(entry, message, stream))
        archive.Dispose()
    End Sub

    <Fact>
    Public Sub ArchiveSignedByAnotherSignerIsRefused()
        Dim file As String = WriteArchive("Someone else", Nothing)
        ' The required signer comes from the application settings (plain key texts of Resources.resx).
        Dim node = Application.Settings.Nodes.GetOrAdd("Settings required signature")
        ' Requires a signer different from the one written into the archive above.
        node.SetOrAddValue("Setting required signature", "Belritro")
        Try
            Dim archive As Archive = Nothing
            Dim message As String = Nothing
            Assert.False(Archive.TryCreate(file, True, Nothing, message, archive))
            ' The refusal message names the archive file.
            Assert.Contains(file, message)
        Finally
            ' The node is removed even when the test fails, since Application.Settings is shared
            ' and a leftover required signer would also apply to other tests' archives.
            Application.Settings.Nodes.Remove(node.Key)
        End Try
    End Sub

    <Fact>
    Public Sub InvalidArchiveIsRefusedAndItsFileReleased()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sba")
        ' Plain text content that is not a zip archive.
        IO.File.WriteAllText(file, "not a zip file")
        Dim archive As Archive = Nothing
        Dim message As String = Nothing

        Assert.False(Archive.TryCreate(file, False, Nothing, message, archive))

        ' Opening with FileShare.None throws if TryCreate left a handle on the file, so reaching
        ' the delete shows the file was released.
        Using exclusive As New FileStream(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
        IO.File.Delete(file)
    End Sub

End Class
