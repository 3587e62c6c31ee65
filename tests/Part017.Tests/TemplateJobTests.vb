Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Layers
Imports Xunit
Imports DC = Belritro.Simplebim.Developer.Core.Libraries.DC

' The IFC4 templates and the remaining layers, on a model of part 013's table builders.
Public Class TemplateJobTests

    Private Shared Function NewIfc4Model(Optional tableType As TableType = TableType.FullAccess) As Model
        Application.Version = New Version(New System.Version(1, 2, 3, 4))
        Dim model As Model = New Cube().Models.Add()
        Tables.AddTables(model, Tables.GetTableTypeDictionary(tableType, False), False)
        Return model
    End Function

    Private Shared Sub AddReferences(row As Row, column As ColumnBase, ParamArray targets As Row())
        Dim values As New ReferenceValueList()
        For Each target In targets
            values.Add(target.Reference)
        Next
        row.Cells.Add(column.Key, values)
    End Sub

    ' An element whose DCTable138 references reach a row of the ToPart table has parts.
    <Fact>
    Public Sub ElementsWithPartsMarksElementsThatHaveParts()
        Dim model As Model = NewIfc4Model()
        Dim toPart As Table = model.Tables.Add(model.Cube.Identities.Add("ToPart", "ToPart"))
        Dim wall As Table = model.Tables(Identities.GetEntityIdentityKey("IfcWall"))
        Dim parts As ColumnBase = wall.Columns.Add(model.Cube.Identities.Add("DCTable138", "DCTable138"), DataModel.Columns.ColumnType.Reference, AggregationType.List)
        Dim withParts As Row = wall.Rows.Add()
        Dim withoutParts As Row = wall.Rows.Add()
        AddReferences(withParts, parts, toPart.Rows.Add())

        Call New ElementsWithPartsTemplate().Apply(NewView(model))

        Dim hasParts As ColumnBase = wall.Columns(DC.Identities.GetIdentity("HasParts", model).Key)
        Assert.True(withParts.Helper.GetBooleanValue(hasParts).Value)
        Assert.False(withoutParts.Helper.GetBooleanValue(hasParts).Value)
    End Sub

    ' Tables of the common-subtyping classification become full-access tables.
    <Fact>
    Public Sub OpenLayerConvertsSubtypingTablesToFullAccess()
        Dim model As Model = NewIfc4Model(TableType.MemoryStream)
        Dim source = DC.Identities.GetBelritroIdenitificationSource(model.Cube)
        Dim subtyping = model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcCommonSubtyping"), "IfcCommonSubtyping", "", source)
        model.Cube.Classifications.Add(Classifications.GetInheritanceHierarchyKey("IfcExcludeSemantics"), "IfcExcludeSemantics", "", source)
        model.Cube.Identities.Add("IfcSemanticIdentity", "IfcSemanticIdentity")
        model.Cube.Identities.Add("IfcPrimaryKeyIdentity", "IfcPrimaryKeyIdentity")
        model.Tables(Identities.GetEntityIdentityKey("IfcWall")).Classifications.Add(subtyping)

        Call New IFCOpenLayer().Process(model)

        Assert.IsAssignableFrom(Of FullAccessTable)(model.Tables(Identities.GetEntityIdentityKey("IfcWall")))
        Assert.False(TypeOf model.Tables(Identities.GetEntityIdentityKey("IfcSlab")) Is FullAccessTable)
    End Sub

    Private NotInheritable Class PlainView
        Inherits DataModelView.ModelView
        Public Overrides ReadOnly Property DefaultDragSolver As Query.DragSolver
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private Shared Function NewView(model As Model) As DataModelView.ModelView
        Dim view As New PlainView()
        model.ModelViews.Add(view, Guid.NewGuid())
        Return view
    End Function

End Class
