Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Layers
Imports Xunit

' The IFC2x3 layers run on a model whose tables part 012's table builders made, as after an import.
Public Class LayerJobTests

    Private Shared Function NewIfc2x3Model() As Model
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim model As Model = New Cube().Models.Add()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess))
        Return model
    End Function

    ' The IFC tables (identified by the IAI source) and their columns get plain identities.
    <Fact>
    Public Sub PlainLayerGivesIfcTablesAndColumnsPlainIdentities()
        Dim model As Model = NewIfc2x3Model()
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        Dim column As ColumnBase = wall.Columns.Add(model.Cube.Identities.Add("Test.Tag", "Tag"), DataModel.Columns.ColumnType.String)
        ' The import classifies the entity attribute columns (which the layer leaves alone) as "entity".
        model.Cube.Classifications.Add("entity", "entity", "", Libraries.DC.Identities.GetBelritroIdenitificationSource(model.Cube))

        Call New PlainLayer().Process(model)

        Assert.True(wall.Identities.Contains(Identities.GetPlainEntityIdentity(wall.Name, model).Key))
        Assert.True(column.Identities.Contains(Identities.GetPlainAttributeIdentity(wall.Name, column.Name, model).Key))
    End Sub

    ' A model with the IFC product table gets the category colours as 3D appearances of its cube.
    <Fact>
    Public Sub BasicObjectColorsLayerRegistersTheCategoryColours()
        Dim model As Model = NewIfc2x3Model()
        Dim before As Integer = model.Cube.Appearances3D.Count

        Call New BasicObjectColorsLayer().Process(model)

        Assert.True(model.Cube.Appearances3D.Count >= before + 11)
    End Sub

End Class
