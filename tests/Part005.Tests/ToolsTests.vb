Imports System.IO
Imports System.Text
Imports Belritro.Simplebim.Editor.Core.Common
Imports Xunit

Public Class ToolsTests

    <Fact>
    Public Sub MD5OfAFileIsItsLowerCaseHexHash()
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllText(file, "abc", New UTF8Encoding(False))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Tools.GetMD5(file, False))
        Assert.Equal(String.Empty, Tools.GetMD5(file & ".missing", False))
    End Sub

End Class
