Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

' The steps Process runs, which no piece declares, each joined to the helpers of the other
' FlatLayer pieces that do its work (by their names and summaries).
Partial Public NotInheritable Class FlatLayer

    ' The project's units: CreateMeasureColumns rebuilds m_UnitRelationships, which
    ' ApplyColumnUnit reads next, and sets the model's units.
    Private Sub MapUnits(ByVal model As Model)
        CreateMeasureColumns(model)
    End Sub

    ' A flat value column shows its values in the project's unit of its kind.
    Private Sub ApplyColumnUnit(ByVal column As ColumnBase)
        Dim unit As Units.UnitDefinitionBase = Nothing
        If TypeOf column Is Columns.MeasureValueColumnBase AndAlso
            m_UnitRelationships.TryGetValue(DirectCast(column, Columns.MeasureValueColumnBase).UnitType, unit) Then
            DirectCast(column, Columns.MeasureValueColumnBase).SetUnitOverride(unit)
        End If
    End Sub

    ' No piece holds a building step or a per-entity pass of its own.
    Private Sub Building(ByVal model As Model)
    End Sub

    Private Sub ProcessEntities(ByVal model As Model)
    End Sub

    ' After the entities: the traceability columns of the groups.
    Private Sub CompleteEntities()
        AddTraceabilityColumns()
    End Sub

    ' The parent references of each row, then the row groups across related tables.
    Private Sub ProcessRelationships(ByVal model As Model)
        AddParentReferenceColumns(model)
        BuildRowGroups(model)
    End Sub

    ' The aggregation groups (ComposeLayer, FlatLayer.Decomposition.OtherVersion.vb) rest on
    ' helpers declared nowhere (AreNotConnected, TrySelectFromMainClassification): no piece
    ' left does this step's work.
    Private Sub ProcessAggregates(ByVal model As Model)
    End Sub

    ' No piece removes parents.
    Private Sub RemoveUnneededParents(ByVal model As Model)
    End Sub

End Class
