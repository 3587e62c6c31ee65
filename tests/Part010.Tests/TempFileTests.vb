Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Xunit

Public Class TempFileTests

    ' A file named by Cube.GetTempFile is recognised as a temp file; one elsewhere is not.
    <Fact>
    Public Sub GetTempFileNamesAFileThatIsTempFileKnows()
        Dim tempFile As String = Cube.GetTempFile()

        Assert.True(Cube.IsTempFile(tempFile))
        Assert.False(Cube.IsTempFile(Path.Combine(Path.GetTempPath(), Path.GetFileName(tempFile))))
    End Sub

End Class
