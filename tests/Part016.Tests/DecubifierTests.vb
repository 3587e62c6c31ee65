Imports System.IO
Imports System.IO.Compression
Imports System.Linq
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Modules
Imports Belritro.Simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dedravarex
Imports Belritro.Simplebim.Developer.Core.Runtime.Loader
Imports Xunit

Public Class DecubifierTests

    ''' <summary>A model view of the model built in the test: the exporter reads its in-scope tables.</summary>
    Private Class PlainView
        Inherits DataModelView.ModelView

        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A decubifier set to the IFC4 output view. The option key and value are hidden strings in the
    ''' exporter; the stand-in helper gives each number its GUID-shaped text.
    ''' </summary>
    Private Shared Function NewIfc4Decubifier(fileName As String) As Decubifier
        Dim decubifier As New Decubifier With {.FileName = fileName}
        decubifier.Configuration.Add(String.Format("{0:X8}-0000-0000-0000-000000000000", 3036),
                                     String.Format("{0:X8}-0000-0000-0000-000000000000", 3060))
        Return decubifier
    End Function

    Private Shared Function NewModelView() As DataModelView.ModelView
        Dim view As New PlainView()
        view.ConnectToModel(New Cube().Models.Add())
        Return view
    End Function

    Private Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub LoaderFindsTheDecubifier()
        Dim loader As New ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))

        Dim found As ModuleInfo = loader.DecubifierInfoCollection.Single(Function(m) m.Guid = New Guid("6A997E89-DAE3-4037-95C1-350EC94A48EF"))

        Assert.IsType(Of Decubifier)(loader.GetDecubifier(found.Guid))
    End Sub

    <Fact>
    Public Sub ExportWritesAnIfc4StepFileThatTheImporterReads()
        Dim fileName As String = Path.Combine(NewFolder(), "model.ifc")

        Assert.True(NewIfc4Decubifier(fileName).Decubify(NewModelView()))

        Assert.StartsWith("ISO-10303-21;", File.ReadAllText(fileName))
        ' Round trip through part 015's importer: it reads the schema from the written header.
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim cubifier As New IFC4Dravarex.IFCCubifier With {.FileName = fileName}
        Assert.Equal(OperationResult.Succeeded, cubifier.Prepare().Result)
        Dim model As DataModel.Model = New Cube().Models.Add()
        cubifier.Cubify(model)
        Assert.True(model.Metadata.Contains("IFC_Schema"))
    End Sub

    <Fact>
    Public Sub IfczipExportZipsTheModelAndFailsForAMissingFolder()
        Dim fileName As String = Path.Combine(NewFolder(), "model.ifczip")

        Assert.True(NewIfc4Decubifier(fileName).Decubify(NewModelView()))

        Using archive As ZipArchive = ZipFile.OpenRead(fileName)
            Assert.Equal("model.ifc", Assert.Single(archive.Entries).Name)
        End Using

        Dim missing As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "model.ifczip")
        Assert.ThrowsAny(Of IOException)(Function() NewIfc4Decubifier(missing).Decubify(NewModelView()))
    End Sub

End Class
