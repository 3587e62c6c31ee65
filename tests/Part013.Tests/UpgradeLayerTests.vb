Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Xunit

Public Class UpgradeLayerTests

    ' An IFC2x3 model (the IFC2x3 library's tables, with the IFC2x3 flag) goes through the cube-open
    ' layers the launcher registers: the model layer upgrades it and marks it, so its version reads
    ' IFC4, and the cube layer then runs over the upgraded cube.
    <Fact>
    Public Sub Ifc2x3ModelIsUpgradedToIfc4ByTheCubeOpenLayers()
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Libraries.IFC2x3.Tables.AddTables(model, Libraries.IFC2x3.Tables.GetTableTypeDictionary(TableType.FullAccess))
        model.Metadata.SetItem("ifc2x3", "")
        ' The upgrade layer finds the tables of an IFC2x3 cube under their plain entity names, and
        ' the object classes under their inheritance classification.
        For Each name As String In {"IfcObject", "IfcElement"}
            model.Tables("IFC2X3:" & name).Identities.Add(cube.Identities.Add(name, name))
        Next
        model.Tables("IfcObject").Classifications.Add(cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcObject"), "IfcObject", "", False))
        Assert.Equal(IfcVersion.Ifc2x3, Identities.GetIfcVersion(model))

        Dim modelLayer As New CubeLayerUpgradeIfc2x3ModelToIfc4()
        modelLayer.Process(model)
        Dim cubeLayer As New CubeLayerUpgradeIfc2x3ToIfc4()
        cubeLayer.Process(cube)

        Assert.Equal(IfcVersion.Ifc4, Identities.GetIfcVersion(model))
        Assert.True(model.Tables.Contains(EntityKeys.IfcWall))
    End Sub

End Class
