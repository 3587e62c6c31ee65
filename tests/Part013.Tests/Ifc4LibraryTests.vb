Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Xunit

Public Class Ifc4LibraryTests

    Private Shared Function NewModel() As Model
        ' The host hands the application version in at start; the table builders record it.
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Return New Cube().Models.Add()
    End Function

    <Fact>
    Public Sub TablesAreAddedForEveryIfc4EntityOfTheDictionary()
        Dim model As Model = NewModel()

        Dim tableTypes = Tables.GetTableTypeDictionary(TableType.FullAccess, False)
        Dim added = Tables.AddTables(model, tableTypes, False)

        Assert.Equal(TableType.FullAccess, tableTypes("IfcWall"))
        Assert.Same(added("IfcWall"), model.Tables(EntityKeys.IfcWall))
        Assert.True(model.Metadata.Contains(Tables_Metadata.FILE_APPLICATION_VERSION))
    End Sub

    <Fact>
    Public Sub WrapperWritesANewRowAndReadsItBack()
        Dim model As Model = NewModel()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(TableType.FullAccess, False), False)
        Dim predefinedType = model.Cube.Identities.Add(AttributeKeys.PredefinedType_of_IfcWall, "PredefinedType")
        model.Tables(EntityKeys.IfcWall).Columns.Add(predefinedType, DataModel.Columns.ColumnType.String)

        Dim wall As New Models.Ifc4.IfcWall(model)
        wall.PredefinedType = "SHEAR"

        Dim again As Models.Ifc4.Ifc4Base = Models.Ifc4.Factory.GetWrapper(wall.Row)
        Assert.IsType(Of Models.Ifc4.IfcWall)(again)
        Assert.Equal("SHEAR", DirectCast(again, Models.Ifc4.IfcWall).PredefinedType)
        Assert.Equal(1, model.Tables(EntityKeys.IfcWall).Rows.Count)
    End Sub

End Class
