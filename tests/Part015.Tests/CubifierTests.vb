Imports System.IO
Imports System.IO.Compression
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Xunit

Public Class CubifierTests

    Private Const SmallIfc4 As String =
        "ISO-10303-21;" & vbLf &
        "HEADER;" & vbLf &
        "FILE_DESCRIPTION(('ViewDefinition [ReferenceView]'),'2;1');" & vbLf &
        "FILE_NAME('small.ifc','2026-01-01T00:00:00',('tester'),(''),'','','');" & vbLf &
        "FILE_SCHEMA(('IFC4'));" & vbLf &
        "ENDSEC;" & vbLf &
        "DATA;" & vbLf &
        "#1=IFCPROJECT('0YvctVUKr0kugbFTf53O9L',$,'Small',$,$,$,$,$,$);" & vbLf &
        "ENDSEC;" & vbLf &
        "END-ISO-10303-21;" & vbLf

    ' Part 018's loader tests find this importer in opt/ by its Guid. Made here, it finds the engine
    ' stand-in beside the test (a copy loaded from opt/ looks for it in opt/ only).
    Private Shared Function NewCubifier(fileName As String) As IFileCubifierModule
        Return New Modules.IFC4Dravarex.IFCCubifier With {.FileName = fileName}
    End Function

    <Fact>
    Public Sub PrepareOnAMissingFileFailsAsNoIfcFile()
        Dim prepared As PrepareResult = NewCubifier(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ifc")).Prepare()

        Assert.Equal(OperationResult.Failed, prepared.Result)
        Assert.Contains("kein Industry Foundation Classes file", prepared.FailReason)
    End Sub

    ' The rows themselves wait behind a hidden-string flag (CubeImporter.ProcessRows); the import
    ' records the schema and timing, and deletes only the copy it extracted from a zip.
    <Fact>
    Public Sub PlainAndZippedIfc4FilesImportIntoTheModel()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim plain As String = Path.Combine(folder, "small.ifc")
        File.WriteAllText(plain, SmallIfc4)
        Dim zipped As String = Path.Combine(folder, "small.ifczip")
        Using archive As ZipArchive = ZipFile.Open(zipped, ZipArchiveMode.Create)
            archive.CreateEntryFromFile(plain, "small.ifc")
        End Using
        ' The host hands the application version in at start; Cubify records it as the schema's.
        Application.Version = New Version(New System.Version(1, 2, 3, 4))

        For Each fileName As String In {plain, zipped}
            Dim cubifier As IFileCubifierModule = NewCubifier(fileName)
            Assert.Equal(OperationResult.Succeeded, cubifier.Prepare().Result)
            Dim model As DataModel.Model = New Cube().Models.Add()
            cubifier.Cubify(model)
            Dim timing As String = Nothing
            Assert.True(model.Metadata.TryGetValue("Cubification_Timimg_table", timing))
            Assert.Equal("csv", timing)
            Assert.True(model.Metadata.Contains("IFC_Schema"))
            Assert.Equal(fileName Is plain, File.Exists(cubifier.FileName))
        Next
    End Sub

End Class
