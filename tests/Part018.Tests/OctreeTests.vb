Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Xunit

Public Class OctreeTests

    Private Shared Function Box(min As Double, max As Double) As AxisAlignedBoundingBox
        Return New AxisAlignedBoundingBox(min, min, min, max, max, max)
    End Function

    ' A row whose box spans the middle of a split tree sits in every octant; once removed, a
    ' query over the whole tree no longer finds it.
    <Fact>
    Public Sub RowSpanningSeveralOctantsIsRemovedFromAllOfThem()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim near As Row = table.Rows.Add(), far As Row = table.Rows.Add(), middle As Row = table.Rows.Add()
        Dim tree As New Belritro.Simplebim.Developer.Core.Runtime.Octree(Box(0, 10), 1, model)
        tree.AddNode(Box(1, 2), near)
        tree.AddNode(Box(8, 9), far)
        tree.AddNode(Box(4, 6), middle)

        tree.RemoveNode(Box(4, 6), middle)

        Dim rows = tree.GetRows(Box(0, 10))
        Assert.Equal(2, rows.Count)
        Assert.False(rows.Contains(middle))
    End Sub

    ' Two rows close together, more than a node holds, in a tree with a minimum node size of 5:
    ' the 10-wide root and its 5-wide octant split, the 2.5-wide octants below them do not.
    <Fact>
    Public Sub SplittingStopsAtTheMinimumNodeSize()
        Dim cube As New Cube()
        Dim model As Model = cube.Models.Add()
        Dim table As Table = model.Tables.Add(cube.Identities.Add("IfcWall", "Wall"))
        Dim first As Row = table.Rows.Add(), second As Row = table.Rows.Add()
        Dim tree As New Belritro.Simplebim.Developer.Core.Runtime.Octree(Box(0, 10), 1, 5, model)
        tree.AddNode(Box(1, 1.2), first)
        tree.AddNode(Box(1.5, 1.7), second)

        Assert.Equal(15, tree.GetChildren().Count)
        Dim rows = tree.GetRows(Box(0, 10))
        Assert.True(rows.Contains(first) AndAlso rows.Contains(second))
    End Sub

End Class
