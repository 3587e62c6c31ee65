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
        ' The host hands the application version in at start.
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

    ' Writes an IFC file of the given schema, marked so that a copy of it can be told from other files.
    Private Shared Function WriteIfc(folder As String, name As String, schema As String, marker As String) As String
        Dim fileName As String = Path.Combine(folder, name)
        File.WriteAllText(fileName, SmallIfc4.Replace("'IFC4'", "'" & schema & "'").Replace("'tester'", "'" & marker & "'"))
        Return fileName
    End Function

    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Theory>
    <InlineData("IFC4")>
    <InlineData("IFC2X3")>
    Public Sub CubifyRecordsTheSchemaOfTheFile(schema As String)
        Dim cubifier As IFileCubifierModule = NewCubifier(WriteIfc(NewFolder(), "model.ifc", schema, "tester"))
        Assert.Equal(OperationResult.Succeeded, cubifier.Prepare().Result)
        Dim model As DataModel.Model = New Cube().Models.Add()
        cubifier.Cubify(model)

        Dim recorded As String = Nothing
        Assert.True(model.Metadata.TryGetValue("IFC_Schema", recorded))
        Assert.Equal(schema, recorded)
    End Sub

    ' A zip of two models opens the last; a zip whose model is no IFC file fails. Neither leaves an
    ' extracted copy in the cube's temp folder.
    <Fact>
    Public Sub NoExtractedCopyStaysInTheTempFolder()
        Dim folder As String = NewFolder()
        Dim marker As String = Guid.NewGuid().ToString("N")
        Dim twoModels As String = Path.Combine(folder, "two.ifczip")
        Using archive As ZipArchive = ZipFile.Open(twoModels, ZipArchiveMode.Create)
            archive.CreateEntryFromFile(WriteIfc(folder, "a.ifc", "IFC4", marker), "a.ifc")
            archive.CreateEntryFromFile(WriteIfc(folder, "b.ifc", "IFC4", marker), "b.ifc")
        End Using
        Dim noIfc As String = Path.Combine(folder, "text.ifczip")
        File.WriteAllText(Path.Combine(folder, "text.txt"), "plain text " & marker)
        Using archive As ZipArchive = ZipFile.Open(noIfc, ZipArchiveMode.Create)
            archive.CreateEntryFromFile(Path.Combine(folder, "text.txt"), "text.ifc")
        End Using

        Dim tempFolder As String = Cube.GetTempFolder(True)
        Dim before As String() = Directory.GetFiles(tempFolder)

        Dim cubifier As IFileCubifierModule = NewCubifier(twoModels)
        Assert.Equal(OperationResult.Succeeded, cubifier.Prepare().Result)
        cubifier.Cubify(New Cube().Models.Add())
        Assert.Equal(OperationResult.Failed, NewCubifier(noIfc).Prepare().Result)

        ' Other test runs share the folder; a file of theirs may go or be in use while it is read.
        Assert.DoesNotContain(Directory.GetFiles(tempFolder).Except(before),
            Function(f)
                Try
                    Return File.ReadAllText(f).Contains(marker)
                Catch ex As IOException
                    Return False
                End Try
            End Function)
    End Sub

    ' Under a Turkish culture "I" lowercases to a dotless i; the extension is still known.
    <Fact>
    Public Sub UpperCaseZipExtensionIsKnownUnderATurkishCulture()
        Dim folder As String = NewFolder()
        Dim zipped As String = Path.Combine(folder, "MODEL.IFCZIP")
        Using archive As ZipArchive = ZipFile.Open(zipped, ZipArchiveMode.Create)
            archive.CreateEntryFromFile(WriteIfc(folder, "model.ifc", "IFC4", "tester"), "model.ifc")
        End Using
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("tr-TR")
        Try
            Dim cubifier As IFileCubifierModule = NewCubifier(zipped)
            Assert.Equal(OperationResult.Succeeded, cubifier.Prepare().Result)
            cubifier.Cubify(New Cube().Models.Add())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
