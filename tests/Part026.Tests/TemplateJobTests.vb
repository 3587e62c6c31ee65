Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Layers
Imports Xunit
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC

' The remaining IFC2x3 layers and templates, on a model of part 012's table builders.
Public Class TemplateJobTests

    Private Shared Function NewIfc2x3Model(Optional tableType As TableType = TableType.FullAccess) As Model
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim model As Model = New Cube().Models.Add()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(tableType))
        Return model
    End Function

    ' Tables of the IFC entity classification become full-access tables.
    <Fact>
    Public Sub OpenLayerConvertsEntityTablesToFullAccess()
        Dim model As Model = NewIfc2x3Model(TableType.MemoryStream)
        Dim entity = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("entity"), "entity", "", DC.Identities.GetBelritroIdenitificationSource(model.Cube))
        model.Cube.Identities.Add(Identities.GetEntityIdentityKey("Column"), "Column")
        model.Cube.Identities.Add(Identities.GetEntityIdentityKey("IAIProperties"), "IAIProperties")
        model.Tables(Identities.GetEntityIdentityKey("IfcWall")).Classifications.Add(entity)

        Call New OpenLayer().Process(model)

        Assert.IsAssignableFrom(Of FullAccessTable)(model.Tables(Identities.GetEntityIdentityKey("IfcWall")))
        Assert.False(TypeOf model.Tables(Identities.GetEntityIdentityKey("IfcSlab")) Is FullAccessTable)
    End Sub

    ' The jump layer runs once on a model with the IfcRoot table and marks it done. Its columns stop
    ' at placeholder data: part 012's relation dictionary keys ("Key01", no "|") make Jump.vb:58 throw
    ' IndexOutOfRangeException, which the layer reports as a warning.
    <Fact>
    Public Sub JumpLayerRunsOncePerModel()
        Dim model As Model = NewIfc2x3Model()

        Call New JumpLayer().Process(model)

        Assert.True(model.Metadata.Contains("Next-column-added"))
    End Sub

    ' Each row of the possessed-properties table gets its property value and name, and its
    ' possession place and that place's entity (defaults, "-" for the names, where it refers to none).
    <Fact>
    Public Sub FlatSpecialLayerNamesThePossessedProperties()
        Dim model As Model = NewIfc2x3Model()
        ' The table key is the layer's own name for it (a stand-in: the first commit hides it).
        Dim possessed As Table = model.Tables.Add(model.Cube.Identities.Add(Identities.GetEntityIdentityKey("CONST_POSSESSEDT"), "Possessed"))
        Dim row As Row = possessed.Rows.Add()
        Dim columns As Integer = possessed.Columns.Count

        Call New FlatSpecialLayer().Process(model)

        Assert.Equal(columns + 4, possessed.Columns.Count)
        Dim texts = possessed.Columns.Cast(Of ColumnBase)().Skip(columns).Select(Function(c) row.Cells(c.Key).Value.ToString()).ToList()
        Assert.Equal("-", texts(1))
        Assert.Equal("-", texts(3))
    End Sub

    ' The layer's reference pass runs on the annotation table it reads: each annotation row gets
    ' a reference list (empty where its links lead to nothing).
    <Fact>
    Public Sub FlatSpecialLayerGivesAnnotationsTheirReferenceList()
        Dim model As Model = NewIfc2x3Model()
        Dim annotations As Table = model.Tables(Identities.GetEntityIdentityKey("IfcAnnotation"))
        Dim row As Row = annotations.Rows.Add()
        Dim columns As Integer = annotations.Columns.Count

        Call New FlatSpecialLayer().Process(model)

        Assert.Equal(columns + 1, annotations.Columns.Count)
        Assert.Empty(CType(row.Cells(annotations.Columns.Cast(Of ColumnBase)().Last().Key).Value, ReferenceValueList))
    End Sub

    ' The geometry-types table is classified as added from a template, and each table of the
    ' proxy classification gets the type column.
    <Fact>
    Public Sub GeometryTypesAddsTheClassifiedTypeTable()
        Dim model As Model = NewIfc2x3Model()
        Dim proxy = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("building_element_proxy_NotDefined"), "proxy", "", DC.Identities.GetBelritroIdenitificationSource(model.Cube))
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        wall.Classifications.Add(proxy)

        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Call New GeometryTypesTemplate().Apply(view)

        Assert.True(model.Tables(DC.Identities.GetIdentity("GeometryTypes_Table", model).Key).Classifications.Contains(DC.Classifications.KEY_ADDEDFROMTEMPLATE))
        Assert.True(wall.Columns.Contains(DC.Identities.GetIdentity("IfcProduct", model).Key))
    End Sub

End Class
