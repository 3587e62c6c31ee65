Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Units
Imports Xunit

Public Class DataModelTests

    ' Rows added at the same time to tables on several threads each get a key of their own.
    ' (The clash needs threads that truly run together, so a single-core run cannot show it.)
    <Fact>
    Public Sub RowsAddedTogetherGetDistinctKeys()
        Dim tables As New List(Of Table)
        For i As Integer = 1 To 8
            Dim cube As New Cube()
            tables.Add(cube.Models.Add().Tables.Add(cube.Identities.Add("IfcWall", "Wall")))
        Next
        Dim keys As New System.Collections.Concurrent.ConcurrentBag(Of Integer)

        System.Threading.Tasks.Parallel.ForEach(tables,
            Sub(table)
                For i As Integer = 1 To 20000
                    keys.Add(table.Rows.Add().KeyValue)
                Next
            End Sub)

        Assert.Equal(keys.Count, keys.Distinct().Count())
    End Sub

    ' The lookup by unit type answers sound pressure and force as their own properties do.
    <Fact>
    Public Sub LookupByTypeResolvesSoundPressureAndForce()
        Dim units As ModelUserUnits = New Cube().Models.Add().UserUnits

        Assert.Equal(units.UserSoundPressureUnitResolved, units.GetUserUnitResolved(UnitType.SoundPressure))
        Assert.Equal(units.UserForceUnitResolved, units.GetUserUnitResolved(UnitType.Force))
    End Sub

End Class
