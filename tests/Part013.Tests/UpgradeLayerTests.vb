Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Xunit

Public Class UpgradeLayerTests

    ' An IFC2x3 cube (the IFC2x3 library's tables, with the IFC2x3 flag) opened with the cube-open
    ' model layer the launcher registers: it upgrades the model as Cube.New reads it, so its version
    ' reads IFC4. (Its later steps stop at the inheritance tree's tables, named by hidden ids.)
    <Fact>
    Public Sub Ifc2x3CubeIsUpgradedToIfc4ByTheCubeOpenLayers()
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim saved As New Cube()
        Dim model As Model = saved.Models.Add()
        Libraries.IFC2x3.Tables.AddTables(model, Libraries.IFC2x3.Tables.GetTableTypeDictionary(TableType.FullAccess))
        model.Metadata.SetItem("ifc2x3", "")
        ' The upgrade layer finds the tables of an IFC2x3 cube under their plain entity names, and
        ' the object classes under their inheritance classification.
        For Each name As String In {"IfcObject", "IfcElement"}
            model.Tables("IFC2X3:" & name).Identities.Add(saved.Identities.Add(name, name))
        Next
        model.Tables("IfcObject").Classifications.Add(saved.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcObject"), "IfcObject", "", False))
        Assert.Equal(IfcVersion.Ifc2x3, Identities.GetIfcVersion(model))
        Dim fileName As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cube")
        saved.GetStream(fileName).Dispose()

        Try
            Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim opened As New Cube(stream, Nothing, DataCube.ReferenceGeometry.GeometryStorageType.Default, False, False, New CubeLayerUpgradeIfc2x3ModelToIfc4())

                Dim upgraded As Model = opened.Models.First()
                Assert.Equal(IfcVersion.Ifc4, Identities.GetIfcVersion(upgraded))
            End Using
        Finally
            File.Delete(fileName)
        End Try
    End Sub

End Class
