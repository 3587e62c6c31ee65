Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Altalin.BIM.Engine.Models.Linking
Imports Altalin.BIM.Extensions.Basic
Imports Altalin.BIM.Extensions.Basic.QuantitySet
Imports Altalin.BIM.Models.Design
Imports Altalin.BIM.Models.Design.Metadata
Imports Altalin.v5.Platform.Enumerations
Imports NPOI.SS.UserModel
Imports Xunit

''' <summary>
''' Each test builds its own engine with NewEngine and writes to a fresh temp file named by a new
''' GUID, so no test shares a model or an output file with another.
''' </summary>
Public Class ExtensionTests

    ''' <summary>Walls W1, W2 (Level 1, Level 2) and W3 (no level); a group "Wall" of all walls.</summary>
    Private Shared Function NewEngine(applicationName As String) As Altalin.BIM.Engine.Engine
        Dim model As New DesignModel(applicationName, "Model")
        Dim wall As New EntityType("WALL", "Wall")
        Dim area As New AttributeType("AREA", "Area", AttributeCategory.Detail, True, "Area", "m2")
        wall.AttributeTypeDictionary.Add("AREA", area)
        wall.AttributeTypeDictionary.Add("VOLUME", New AttributeType("VOLUME", "Volume", AttributeCategory.Detail, True, "Volume", "m3"))
        wall.AttributeTypeDictionary.Add("LEVEL", New AttributeType("LEVEL", "Level", AttributeCategory.Location, False))
        ' The export's group row carries this attribute: its row shows Area in m2 with total 35 =
        ' 10 + 20 + 5, while Volume appears only as the extra attribute row a test asks for.
        wall.DefaultQuantityAttribute = area
        model.EntityTypeDictionary.Add(wall.ID, wall)
        For Each w In {Tuple.Create("w1", "Level 1", 10.0), Tuple.Create("w2", "Level 2", 20.0), Tuple.Create("w3", CStr(Nothing), 5.0)}
            Dim e As New Entity(w.Item1, "WALL")
            e.Values("AREA") = w.Item3
            ' Volume is area / 10, giving 1.0, 2.0 and 0.5 per wall and 3.5 in total, the numbers
            ' asserted for the workbook's volume row.
            e.Values("VOLUME") = w.Item3 / 10
            If w.Item2 IsNot Nothing Then e.Values("LEVEL") = w.Item2
            model.Entities.Add(e)
        Next
        Dim engine As New Altalin.BIM.Engine.Engine("Host", model)
        ' The group's Description is what the export test reads back as the cell comment on the
        ' group row's name cell.
        engine.Project.ActiveRuleSet.DesignEntityGroupDictionary.Add(New DesignEntityGroup(engine.Project, "G1", "Wall", wall) With {.Description = "All walls"})
        Return engine
    End Function

    <Fact>
    Public Sub ExportWritesGroupsAttributesAndLocationsToWorkbook()
        Dim extension = ".xls"
        ' The Excel 97-2003 format matches the .xls extension, so NPOI's WorkbookFactory can read
        ' the file back.
        Dim format = Aspose.Cells.FileFormatType.Excel97To2003
        Dim engine = NewEngine("Host")
        Dim attributes As New dsEntityAttributes
        ' Selects VOLUME of WALL as an attribute to export; it becomes the row below the group
        ' row.
        Dim type = attributes.ObjectType.AddObjectTypeRow("WALL")
        attributes.Attribute.AddAttributeRow("VOLUME", type, True, "Volume")
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & extension)

        ' LEVEL is the attribute whose values become the location columns of the sheet.
        Assert.True(New ExcelExporter(engine).Export(file, "LEVEL", attributes, False, True, True, format))

        Using wb = WorkbookFactory.Create(file)
            Dim ws = wb.GetSheet("Quantities")
            ' Takes 1-based row and column numbers as Excel shows them and turns them into NPOI's
            ' 0-based indexes; row 2 is the header, row 3 the group and row 4 its attribute.
            Dim cell = Function(r As Integer, c As Integer) ws.GetRow(r - 1).GetCell(c - 1)
            ' A cell never written comes back as Nothing, so the null-conditional read turns it
            ' into ""; the attribute row leaves Name and Type blank.
            Dim texts = Function(r As Integer) Enumerable.Range(1, 4).Select(Function(c) If(cell(r, c)?.StringCellValue, "")).ToArray()
            Dim numbers = Function(r As Integer) Enumerable.Range(5, 4).Select(Function(c) cell(r, c).NumericCellValue).ToArray()
            Assert.Equal({"Name", "Type", "Property", "Unit", "Total", "Level 1", "Level 2", "<none>"}, Enumerable.Range(1, 8).Select(Function(c) cell(2, c).StringCellValue))
            Assert.Equal({"Wall", "Wall", "Area", "m2"}, texts(3))
            ' The total 35 equals the sum of the three location columns, 10 + 20 + 5.
            Assert.Equal({35.0, 10.0, 20.0, 5.0}, numbers(3))
            Assert.Equal({"", "", "Volume", "m3"}, texts(4))
            Assert.Equal({3.5, 1.0, 2.0, 0.5}, numbers(4))
            Assert.Equal("All walls", cell(3, 1).CellComment.String.String)
        End Using
    End Sub

    <Fact>
    Public Sub ExportWithoutLocationValuesKeepsHeaderAndFoldsOnlyAttributeRows()
        Dim engine = NewEngine("Host")
        Dim attributes As New dsEntityAttributes
        attributes.Attribute.AddAttributeRow("VOLUME", attributes.ObjectType.AddObjectTypeRow("WALL"), True, "Volume")
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")

        ' No wall has a ROOM value, so the header gets no location column.
        Assert.True(New ExcelExporter(engine).Export(file, "ROOM", attributes, False, True, True, Aspose.Cells.FileFormatType.Excel97To2003))

        Using wb = WorkbookFactory.Create(file)
            Dim ws = wb.GetSheet("Quantities")
            ' GetRow(1) is the header row in 0-based terms; a missing cell reads as empty text
            ' instead of throwing.
            Assert.Equal({"Name", "Type", "Property", "Unit", "Total", "<none>"}, Enumerable.Range(0, 6).Select(Function(c) If(ws.GetRow(1).GetCell(c)?.StringCellValue, "")))
            ' The group row stays visible; its attribute row is folded under it.
            Assert.Equal({0, 1}, {CInt(ws.GetRow(2).OutlineLevel), CInt(ws.GetRow(3).OutlineLevel)})
        End Using
    End Sub

    <Fact>
    Public Sub NwsExporterWritesSearchSetsByTypeGroupAndLocation()
        ' Entity ids are given lower case here ("w1", "s1") and are matched upper case in the
        ' written conditions.
        Dim engine = NewEngine("Revit 2020")
        Dim model = engine.DesignModel
        Dim slab As New EntityType("SLAB", "Slab")
        model.EntityTypeDictionary.Add(slab.ID, slab)
        model.Entities.Add(New Entity("s1", "SLAB"))
        Dim exporter As New NwsExporter(engine)
        exporter.AddEntityType(model.GetEntityType("WALL"))
        exporter.AddEntityType(slab)
        ' The group is named like its type and has no criterion of its own.
        exporter.AddDesignEntityGroup(engine.Project.ActiveRuleSet.DesignEntityGroupDictionary("G1"), True, model.GetEntityType("WALL").AttributeTypeDictionary("LEVEL"))
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

        Assert.True(exporter.Write(file, "Sets", True, True))

        Dim doc = XDocument.Load(file)
        ' Sets are keyed by name, so two sets with one name would make ToDictionary throw.
        Dim sets = doc.Descendants("selectionset").ToDictionary(Function(e) e.Attribute("name").Value)
        ' <All> (4) is three walls and the slab; <Ungrouped> (1/4) is the slab, the only entity
        ' outside G1, of four; <Wall> (3, Area = 35 m2) sums the wall areas; there is no set for
        ' w3, which has no level.
        Assert.Equal({"<All> (4)", "<Ungrouped> (1/4)", "<Slab> (1)", "<Wall> (3)", "<Wall> (3, Area = 35 m2)",
                      "Wall - Level 1 (Area = 10 m2)", "Wall - Level 2 (Area = 20 m2)"}, sets.Keys)
        ' Single asserts that the Level 1 set holds exactly one condition.
        Dim level1 = sets("Wall - Level 1 (Area = 10 m2)").Descendants("condition").Single()
        Assert.Equal("LcRevitId", level1.Element("category").Element("name").Attribute("internal").Value)
        Assert.Equal("W1", level1.Element("value").Element("data").Value)
        Assert.Equal("S1", sets("<Ungrouped> (1/4)").Descendants("data").Single().Value)
    End Sub

    <Fact>
    Public Sub LaunchByAnotherHostShowsAnErrorAndNoDialog()
        Dim captions As New List(Of String)
        ' A Windows Forms timer ticks on this thread only while a message loop runs, so ticks come
        ' while Launch pumps messages; each tick records and closes every open form so that Launch
        ' can return.
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                       captions.Add(f.Text)
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            ' A bare Object is passed as host, not a host of the kind the integration works with.
            Dim host As Object = New Object()
            Call New ExcelIntegration().Launch(host)
        End Using
        ' Exactly one form was seen, carrying the error's caption, and no other dialog opened.
        Assert.Equal({"Altalin"}, captions)
    End Sub

End Class
