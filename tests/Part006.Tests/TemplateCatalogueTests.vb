Imports System.IO
Imports Belritro.Simplebim.Editor.Core.Template
Imports Xunit

Public Class TemplateCatalogueTests

    ' A user template folder with an Excel, an XML template and a file of another kind: the two
    ' templates are catalogued under their keys and the default template is found by its key.
    <Fact>
    Public Sub TemplatesOfAFolderAreCataloguedByKey()
        Dim folder As String = TemplateApplyTests.NewFolder()
        TemplateApplyTests.WriteExcelTemplate(folder, "fire")
        File.WriteAllText(Path.Combine(folder, "doors.sbt"), "<SimplebimTemplate Key=""doors"" Name=""Doors""><TemplateItems /></SimplebimTemplate>")
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "not a template")
        TemplateEngine.ClearTemplates()
        TemplateEngine.DefaultTemplateKey = "doors"

        Assert.Equal(2, TemplateEngine.AddTemplateFilesFromFolder(folder))

        Assert.Equal({"doors", "fire"}, TemplateEngine.Templates.Keys.OrderBy(Function(k) k).ToArray())
        Assert.Equal("Fire ratings", TemplateEngine.Templates("fire").Name)
        Assert.Equal("Doors", TemplateEngine.DefaultTemplate.Name)
    End Sub

    ' The import template stack (023's add-on import): a template resolves to the templates it depends
    ' on, those first, and the IFC import sections of the stack make one import configuration.
    <Fact>
    Public Sub TemplateStackGivesTheImportConfigurationOfItsTemplates()
        Dim folder As String = TemplateApplyTests.NewFolder()
        Dim base As String = TemplateApplyTests.WriteExcelTemplate(folder, "base",
            {"IFC Import Settings"}, {Nothing, "Setting", "Value"}, {Nothing, "Import 3D faces", "no"},
            {"IFC Import Configuration (advanced)"}, {Nothing, "Action", "Key", "Value"}, {Nothing, "Set", "Reference", "A"})
        Dim top As String = TemplateApplyTests.WriteExcelTemplate(folder, "import",
            {"Depends on templates"}, {Nothing, "Template"}, {Nothing, "Base"},
            {"IFC Import Settings"}, {Nothing, "Setting", "Value"}, {Nothing, "Import 2D annotations", "yes"},
            {"IFC Import Configuration (advanced)"}, {Nothing, "Action", "Key", "Value"}, {Nothing, "Append value", "Reference", "B"})
        TemplateEngine.ClearTemplates()
        TemplateEngine.AddTemplateFilesFromFolder(folder)

        Dim stack As List(Of String) = TemplateEngine.ResolveTemplateStackFromExcelFile(top)

        Assert.Equal({base, top}, stack)
        Dim configuration = TemplateEngine.GetIfcImportConfigurationFromExcelFileStack(stack)
        Assert.Equal("OFF", configuration("IMPORTFACES").Value)
        Assert.Equal("OFF", configuration("SKIPANNOTATIONS").Value)
        Assert.Equal("AB", configuration("Reference").Value)
    End Sub

    ' Two templates that depend on each other: the stack holds each once, the one depended on first.
    <Fact>
    Public Sub TemplatesThatDependOnEachOtherAreStackedOnce()
        Dim folder As String = TemplateApplyTests.NewFolder()
        Dim first As String = TemplateApplyTests.WriteExcelTemplate(folder, "first",
            {"Depends on templates"}, {Nothing, "Template"}, {Nothing, "second"})
        Dim second As String = TemplateApplyTests.WriteExcelTemplate(folder, "second",
            {"Depends on templates"}, {Nothing, "Template"}, {Nothing, "first"})
        TemplateEngine.ClearTemplates()
        TemplateEngine.AddTemplateFilesFromFolder(folder)

        Assert.Equal({second, first}, TemplateEngine.ResolveTemplateStackFromExcelFile(first))
    End Sub

End Class
