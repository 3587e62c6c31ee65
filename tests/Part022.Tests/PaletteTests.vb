Imports System.Linq
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Desktop
Imports Xunit

' The Application's event log is shared by every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PaletteTests

    Private Shared Function NewLoader() As Loader.ModuleLoader
        Dim loader As New Loader.ModuleLoader()
        loader.Load(New List(Of String), New List(Of String))
        Return loader
    End Function

    Private Shared Function FindAll(Of T As Control)(root As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each child As Control In root.Controls
            If TypeOf child Is T Then found.Add(CType(child, T))
            found.AddRange(FindAll(Of T)(child))
        Next
        Return found
    End Function

    ' The desktop loader finds the seven palettes of this plug-in in the module folder, each under
    ' its own GUID.
    <Fact>
    Public Sub LoaderFindsTheSevenPalettes()
        Dim infos = NewLoader().PaletteInfoCollection().Where(Function(i) i.Type.Assembly.GetName().Name = "022_BelritrosimplebimDeveloperDeskto").ToList()

        Assert.Equal({"PaletteInfo", "controlDocumentationBrowser", "controlSchemaColumns", "controlSchemaProperties", "paletteEventViewer", "paletteSchemaTables", "paletteStatistics"},
                     infos.Select(Function(i) i.Type.Name).OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.Equal(7, infos.Select(Function(i) i.Guid).Distinct().Count())
    End Sub

    ' The event viewer, loaded as the frame loads it, lists each event the application reports,
    ' once, and stops listing after Unload.
    <Fact>
    Public Sub EventViewerListsReportedEvents()
        Dim palette As IPaletteModule = NewLoader().GetPalette(New Guid("B39CEC6C-77BE-1ECE-0BD1-DBCC98EFF1B4"), Nothing)
        palette.Load()
        Belritro.Simplebim.Developer.Core.Application.ReportWarning("Unit is missing")
        Belritro.Simplebim.Developer.Core.Application.ReportError("Model file could not be read")
        palette.Unload()
        Belritro.Simplebim.Developer.Core.Application.ReportError("After unload")

        Using form As New Form()
            form.Controls.Add(palette.UserControl)
            form.Show()
            Dim grid = FindAll(Of Infragistics.Win.UltraWinGrid.UltraGrid)(palette.UserControl).Single()
            Dim texts = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Select(Function(r) CStr(r.Cells("EventText").Value)).ToList()
            Assert.Equal({"Unit is missing", "Model file could not be read"}, texts)
        End Using
    End Sub

End Class
