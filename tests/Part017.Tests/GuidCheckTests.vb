Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Layers
Imports Xunit

Public Class GuidCheckTests

    ' The template keeps the first row of a repeated IFC GUID, and gives the repeat and an
    ' invalid value new, valid and distinct GUIDs.
    <Fact>
    Public Sub GuidCheckReplacesRepeatedAndInvalidGuids()
        Dim model As Model = New Cube().Models.Add()
        Dim ids = Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("IfcWall", model)
        ' The table is added under the wall identity's key, and the Ifc-Guid text column is what
        ' the template checks and rewrites.
        Dim table As Table = model.Tables.Add(ids.Key, 1)
        Dim column As ColumnBase = table.Columns.Add(Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("Ifc-Guid", model), ColumnType.String)
        ' A freshly made, valid IFC GUID, so the first row starts valid and should come back
        ' unchanged.
        Dim kept As String = Belritro.Simplebim.Developer.Core.Libraries.IFC4.Functions.GetIfcGuid(Guid.NewGuid())
        Dim rows As New List(Of Row)
        ' Row order matters: the first copy of the GUID is kept, its exact repeat comes second,
        ' and an invalid text comes third.
        For Each value As String In {kept, kept, "not a guid"}
            Dim row As Row = table.Rows.Add()
            row.Cells.Add(column.Key, value)
            rows.Add(row)
        Next
        Dim view As New PlainView()
        ' The view joins the model's views here, and that is how Apply on the view reaches this
        ' table.
        model.ModelViews.Add(view, Guid.NewGuid())

        Dim template As New GUIDCheckTemplate()
        template.Apply(view)

        Dim values As List(Of String) = rows.ConvertAll(Function(r) r.Helper.GetString(column))
        Assert.Equal(kept, values(0))
        ' Three distinct values mean the two new GUIDs differ from the kept one and from each
        ' other.
        Assert.Equal(3, values.Distinct().Count())
        ' Passing the value as the message shows which one failed.
        Assert.All(values, Sub(v) Assert.True(Belritro.Simplebim.Developer.Core.Libraries.IFC4.Functions.IsValidIfcGuid(v), v))
    End Sub

End Class
