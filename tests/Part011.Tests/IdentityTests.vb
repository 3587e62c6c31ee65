Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Xunit

' Cubes, tables and rows take their keys from shared counters: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class IdentityTests

    Private Shared Function NewModel() As DataModel.Model
        Return New Cube().Models.Add()
    End Function

    <Fact>
    Public Sub IdentityIsAddedOnceUnderTheBelritroSource()
        Dim model As DataModel.Model = NewModel()

        Dim first As Identification.SemanticIdentity = Identities.GetIdentity("ReferencedBy", model)

        Assert.NotNull(first)
        Assert.Same(first, Identities.GetIdentity("ReferencedBy", model))
        Assert.Same(Identities.GetBelritroIdenitificationSource(model), first.Source)
    End Sub

    <Fact>
    Public Sub ClassificationIsAddedOnceAndUnknownKeysAreNot()
        Dim model As DataModel.Model = NewModel()

        Dim allowed As Identification.SemanticClassification = Classifications.GetClassificationIdentity(Classifications.KEY_ALLOWED, model)

        Assert.NotNull(allowed)
        Assert.Same(allowed, Classifications.GetClassificationIdentity(Classifications.KEY_ALLOWED, model))
        Assert.Null(Classifications.GetClassificationIdentity("DC:NO:SUCH:CLASSIFICATION", model))
    End Sub

    ' A DC identity is added under its key and named by it: the space-summary keys each name their own.
    <Fact>
    Public Sub WallCountAndWindowTypeNameKeysNameTheirOwnIdentities()
        Dim model As DataModel.Model = NewModel()

        Assert.Equal("DC:NUMBEROFWALLS", Identities.GetIdentity(Identities.KEY_NUMBEROFWALLS, model).Name)
        Assert.Equal("DC:WINDOWTYPENAME", Identities.GetIdentity(Identities.KEY_WINDOWTYPENAME, model).Name)
    End Sub

    ' The importers (015, 025) store a model's geometry offset in its metadata; offsets of thousands
    ' read back.
    <Fact>
    Public Sub GeometryOffsetOfThousandsReadsBack()
        Dim model As DataModel.Model = NewModel()
        Dim offset As New Vector3(1234567.25, -2500.5, 0.125)

        Metadata.SetGeometry3DOffsetValue(model.Metadata, offset)
        Dim read As Vector3 = Nothing

        Assert.True(Metadata.TryGetGeometry3DOffsetValue(model.Metadata, read))
        Assert.Equal(offset.mX, read.mX)
        Assert.Equal(offset.mY, read.mY)
        Assert.Equal(offset.mZ, read.mZ)
    End Sub

    ' The editor's model view (005) gives a view to a table with a DC identity and takes that
    ' identity as the table's default: the table's Belritro identity is the one under the DC source.
    <Fact>
    Public Sub TableUnderADcIdentityHasItAsItsBelritroIdentity()
        Dim model As DataModel.Model = NewModel()
        Dim identity As Identification.SemanticIdentity = Identities.GetIdentity("ReferencedBy", model)
        Dim table As DataModel.Table = model.Tables.Add(identity, 4)
        Dim other As DataModel.Table = model.Tables.Add(model.Cube.Identities.Add("IFC4:IfcWall", "IfcWall"), 4)

        Assert.Same(identity, Identities.GetBelritroIdentity(table))
        Assert.True(Identities.HasBelritroIdentity(table))
        Assert.False(Identities.HasBelritroIdentity(other))
    End Sub

End Class
