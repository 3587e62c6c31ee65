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

End Class
