Imports System.IO
Imports System.IO.Compression
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Modules
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dedravarex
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

    ' The rows need about 70 hidden table and column names, so the file holds no entities: the
    ' IFC4 option picks the IFC4 schema file, which the engine writes the file from.
    <Fact>
    Public Sub ExportWritesAnIfc4StepFile()
        Dim fileName As String = Path.Combine(NewFolder(), "model.ifc")

        Assert.True(NewIfc4Decubifier(fileName).Decubify(NewModelView()))

        Dim text As String = File.ReadAllText(fileName)
        Assert.StartsWith("ISO-10303-21;", text)
        Assert.Contains("FILE_SCHEMA(('IFC4'))", text)
    End Sub

    ' The file's extension picks the output: .ifczip zips the model as model.ifc; another is refused.
    <Fact>
    Public Sub IfczipExportZipsTheModelAndAnUnknownExtensionIsRefused()
        Dim fileName As String = Path.Combine(NewFolder(), "model.ifczip")

        Assert.True(NewIfc4Decubifier(fileName).Decubify(NewModelView()))

        Using archive As ZipArchive = ZipFile.OpenRead(fileName)
            Assert.Equal("model.ifc", Assert.Single(archive.Entries).Name)
        End Using

        Dim errors As New List(Of String)
        Dim handler As EventLogItemAddedEventHandler = Sub(e) If e.Type = EventLogItemType.Error Then errors.Add(e.Message)
        AddHandler Application.EventLogItemAdded, handler
        Try
            Assert.False(NewIfc4Decubifier(Path.Combine(NewFolder(), "model.txt")).Decubify(NewModelView()))
        Finally
            RemoveHandler Application.EventLogItemAdded, handler
        End Try
        Assert.Equal("Error decubifying to file. IFC file extension unknown for .txt", Assert.Single(errors))
    End Sub

End Class
