Imports System.IO
Imports System.IO.Compression
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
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

    Private Shared Function Import(fileName As String) As DataModel.Model
        ' The host hands the application version in at start; Cubify records it as the schema's.
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim cubifier As New IFCCubifier With {.FileName = fileName}
        Dim prepared As PrepareResult = cubifier.Prepare()
        Assert.Equal(OperationResult.Succeeded, prepared.Result)
        Dim model As DataModel.Model = New Cube().Models.Add()
        cubifier.Cubify(model)
        Return model
    End Function

    <Fact>
    Public Sub LoaderFindsTheIfcCubifier()
        Dim loader As New ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))

        Dim found As ModuleInfo = loader.CubifierInfoCollection.Single(Function(m) m.Guid = New Guid("67651CF2-BAE8-44b3-96B7-52E7B685D347"))

        Assert.IsType(Of IFCCubifier)(loader.GetCubifier(found.Guid))
    End Sub

    <Fact>
    Public Sub PrepareOnAMissingFileFailsAsNoIfcFile()
        Dim cubifier As New IFCCubifier With {.FileName = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ifc")}

        Dim prepared As PrepareResult = cubifier.Prepare()

        Assert.Equal(OperationResult.Failed, prepared.Result)
        Assert.Contains("kein Industry Foundation Classes file", prepared.FailReason)
    End Sub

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

        For Each fileName As String In {plain, zipped}
            Dim model As DataModel.Model = Import(fileName)
            Dim timing As String = Nothing
            Assert.True(model.Metadata.TryGetValue("Cubification_Timimg_table", timing))
            Assert.Equal("csv", timing)
            Assert.True(model.Metadata.Contains("IFC_Schema"))
        Next
        Assert.True(File.Exists(plain))
    End Sub

End Class
