Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Editor.Core
Imports Belritro.Simplebim.Editor.Core.Common
Imports Belritro.Simplebim.Editor.Core.Template
Imports Infragistics.Documents.Excel
Imports Xunit

Public Class TemplateApplyTests

    Private NotInheritable Class PlainView
        Inherits ModelView
        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ' A model with two walls named W1 and W2, seen through a plain model view.
    Friend Shared Function NewWallsView() As ModelView
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "IfcWall"))
        Dim name As ColumnBase = table.Columns.Add(cube.Identities.Add("Name", "Name"), ColumnType.String, AggregationType.Single)
        table.Rows.Add().Cells.Add(name.Key, "W1")
        table.Rows.Add().Cells.Add(name.Key, "W2")
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Return view
    End Function

    Private Shared Sub SetRow(sheet As Worksheet, row As Integer, ParamArray cells As String())
        For i As Integer = 0 To cells.Length - 1
            If cells(i) IsNot Nothing Then sheet.Rows(row).Cells(i + 1).Value = cells(i)
        Next
    End Sub

    ' An Excel template that turns on the grid export, adds a text property FireRating to walls and sets it
    ' to EI60 on the wall named W1; more rows of its Settings sheet may follow.
    Friend Shared Function WriteExcelTemplate(folder As String, key As String, ParamArray settingsRows As String()()) As String
        Dim wb As New Workbook()
        Dim settings As Worksheet = wb.Worksheets.Add("Settings")
        settings.Rows(0).Cells(0).Value = "Template Version 7.0"
        SetRow(settings, 2, "Template")
        SetRow(settings, 3, Nothing, "Name", "Fire ratings")
        SetRow(settings, 4, Nothing, "Key", key)
        SetRow(settings, 5, Nothing, "Version", "1.0")
        SetRow(settings, 7, "IFC Export Settings")
        SetRow(settings, 8, Nothing, "Setting", "Value")
        SetRow(settings, 9, Nothing, "Export grids", "yes")
        For i As Integer = 0 To settingsRows.Length - 1
            SetRow(settings, 11 + i, settingsRows(i))
        Next
        Dim resources As Worksheet = wb.Worksheets.Add("Resources")
        SetRow(resources, 1, "Add identity")
        SetRow(resources, 2, Nothing, "Source", "Key", "Name")
        SetRow(resources, 3, Nothing, Nothing, "FIRE_RATING", "FireRating")
        Dim model As Worksheet = wb.Worksheets.Add("Model")
        SetRow(model, 1, "Add property to object")
        SetRow(model, 2, Nothing, "Object", "Property", "Type")
        SetRow(model, 3, Nothing, "IfcWall", "FireRating", "Text")
        SetRow(model, 5, "Set property values based on text property value (after copy)")
        SetRow(model, 6, Nothing, "Object", "Property", "Operator", "Case sensitive", "Values", "Set property", "Set value")
        SetRow(model, 7, Nothing, "IfcWall", "Name", "Equals", "yes", "W1", "FireRating", "EI60")
        Dim file As String = Path.Combine(folder, key & ".xlsx")
        wb.Save(file)
        Return file
    End Function

    Friend Shared Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' The text of a wall's cell in the column of that name (Nothing for an empty cell).
    Friend Shared Function CellText(view As ModelView, wallName As String, columnName As String) As String
        Dim table As Table = view.Model.Tables.First()
        Dim nameColumn As ColumnBase = table.Columns.First(Function(c) c.Name = "Name")
        Dim column As ColumnBase = table.Columns.First(Function(c) c.Name = columnName)
        Dim row As Row = table.Rows.First(Function(r) r.Cells(nameColumn.Key).Value.ToString() = wallName)
        Dim cell = row.Cells(column.Key)
        Return If(cell Is Nothing OrElse cell.Value Is Nothing, Nothing, cell.Value.ToString())
    End Function

    <Fact>
    Public Sub ExcelTemplateChangesSettingsAddsAColumnAndSetsValues()
        Dim view As ModelView = NewWallsView()
        Settings.IncludedIfcExportOptions.Remove(Common.Constants.SETTING_WRITE_GRIDS)
        Dim file As String = WriteExcelTemplate(NewFolder(), "fire")

        Assert.True(TemplateEngine.ApplyTemplateFromFile(view, file))

        Assert.Contains(Common.Constants.SETTING_WRITE_GRIDS, Settings.IncludedIfcExportOptions)
        Assert.Equal("EI60", CellText(view, "W1", "FireRating"))
        Assert.Null(CellText(view, "W2", "FireRating"))
    End Sub

    ' An XML template (.sbt) that defines an identity and adds it to walls as a text property.
    <Fact>
    Public Sub XmlTemplateAddsAProperty()
        Dim view As ModelView = NewWallsView()
        Dim file As String = Path.Combine(NewFolder(), "fire.sbt")
        System.IO.File.WriteAllText(file,
            "<SimplebimTemplate Key=""fire-xml"" Name=""Fire ratings""><TemplateItems>" &
            "<DefineIdentity IdentityKey=""FIRE_RATING"" Name=""FireRating"" />" &
            "<AddProperty TargetKeyOrName=""IfcWall"" TargetType=""ObjectClass"" IdentityKeyOrName=""FIRE_RATING"" PropertyType=""String"" AggregationType=""Single"" />" &
            "</TemplateItems></SimplebimTemplate>")

        Assert.True(TemplateEngine.ApplyTemplateFromFile(view, file))

        Dim column As ColumnBase = view.Model.Tables.First().Columns.Single(Function(c) c.Name = "FireRating")
        Assert.Equal(ColumnType.String, column.ColumnType)
    End Sub

    ' The Excel template of WriteExcelTemplate packed in a signed archive (.sba).
    Private Shared Function WriteArchiveTemplate(signer As String) As String
        Dim folder As String = NewFolder()
        Dim workbook As String = WriteExcelTemplate(folder, "fire")
        Dim file As String = Path.Combine(folder, "fire.sba")
        Dim archive As ArchiveModel.Archive = Nothing
        Dim signature As New ArchiveModel.ArchiveSignature("Belritro", signer, "Editor", New Belritro.Simplebim.Developer.Core.Version("9.1"))
        Assert.True(ArchiveModel.Archive.TryCreate(signature, file, Nothing, archive))
        Using data As New MemoryStream(System.IO.File.ReadAllBytes(workbook))
            archive.AddArchiveEntry("fire.xlsx", data)
        End Using
        archive.Dispose()
        Return file
    End Function

    ' With a signer required, an archive of that signer is applied and one of another signer is refused.
    <Fact>
    Public Sub SignedArchiveTemplateIsAppliedOnlyWithTheRequiredSignature()
        Dim node = Belritro.Simplebim.Developer.Core.Application.Settings.Nodes.GetOrAdd("Settings required signature")
        node.SetOrAddValue("Setting required signature", "Belritro")
        Try
            Dim view As ModelView = NewWallsView()
            Assert.False(TemplateEngine.ApplyTemplateFromFile(view, WriteArchiveTemplate("Someone else")))
            Assert.DoesNotContain(view.Model.Tables.First().Columns, Function(c) c.Name = "FireRating")

            Assert.True(TemplateEngine.ApplyTemplateFromFile(view, WriteArchiveTemplate("Belritro")))
            Assert.Equal("EI60", CellText(view, "W1", "FireRating"))
        Finally
            Belritro.Simplebim.Developer.Core.Application.Settings.Nodes.Remove(node.Key)
        End Try
    End Sub

    ' The Excel template bad.xlsx, whose one row adds a property of the unknown type Colour.
    Private Shared Function WriteBadTemplate(folder As String) As String
        Dim wb As New Workbook()
        Dim model As Worksheet = wb.Worksheets.Add("Model")
        SetRow(model, 1, "Add property to object")
        SetRow(model, 2, Nothing, "Object", "Property", "Type")
        SetRow(model, 3, Nothing, "IfcWall", "Name", "Colour")
        Dim file As String = Path.Combine(folder, "bad.xlsx")
        wb.Save(file)
        Return file
    End Function

    ' A row of an unknown property type is reported in the event log of the last run.
    <Fact>
    Public Sub BadTemplateRowIsReportedInTheEventsOfTheRun()
        TemplateEngine.ApplyTemplateFromFile(NewWallsView(), WriteBadTemplate(NewFolder()))

        Assert.Contains(TemplateEventsBroker.CurrentEvents, Function(e) e.Message.Contains("unknown Property Type Colour"))
    End Sub

    ' A file of no template type applies nothing, yet its run is ended like any other: the events of
    ' the run before it are replaced.
    <Fact>
    Public Sub FileOfUnknownTypeEndsItsRun()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "not a template")
        TemplateEngine.ApplyTemplateFromFile(NewWallsView(), WriteBadTemplate(folder))

        Assert.False(TemplateEngine.ApplyTemplateFromFile(NewWallsView(), Path.Combine(folder, "notes.txt")))

        Assert.DoesNotContain(TemplateEventsBroker.CurrentEvents, Function(e) e.Message.Contains("unknown Property Type Colour"))
    End Sub

    ' An identity added by a template keeps the metadata that the same template sets on it.
    <Fact>
    Public Sub IdentityMetadataOfTheTemplateIsKept()
        Dim view As ModelView = NewWallsView()
        Dim wb As New Workbook()
        Dim resources As Worksheet = wb.Worksheets.Add("Resources")
        SetRow(resources, 1, "Add identity")
        SetRow(resources, 2, Nothing, "Source", "Key", "Name")
        SetRow(resources, 3, Nothing, Nothing, "FIRE_RATING", "FireRating")
        SetRow(resources, 5, "Add identity metadata")
        SetRow(resources, 6, Nothing, "Identity", "Key", "Value")
        SetRow(resources, 7, Nothing, "FIRE_RATING", "Unit", "minutes")
        Dim file As String = Path.Combine(NewFolder(), "meta.xlsx")
        wb.Save(file)

        Assert.True(TemplateEngine.ApplyTemplateFromFile(view, file))

        Assert.Equal("minutes", view.Model.Cube.Identities("FIRE_RATING").Metadata("Unit").Value)
    End Sub

    ' Under a culture whose decimal mark is ',' and group separator '.', a template number written
    ' "2,5" or "2.5" reads as 2.5, not 25. The separator probe is taken once; it is cleared so that
    ' it is taken under this culture, and again after, for the other tests.
    <Fact>
    Public Sub TemplateNumbersReadTheirDecimalMarkUnderADecimalCommaCulture()
        Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Dim probe = GetType(TemplateEngine).GetField("_dotIsDecimalSeparator", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        probe.SetValue(Nothing, Nothing)
        Try
            Dim item As New TemplateItem.MoveAndRotate("2,5", "2.5", Nothing, Nothing, Nothing, MoveAndRotateTarget.Site, False)
            Assert.Equal(2.5, item.XResolved)
            Assert.Equal(2.5, item.YResolved)
        Finally
            Globalization.CultureInfo.CurrentCulture = culture
            probe.SetValue(Nothing, Nothing)
        End Try
    End Sub

End Class
