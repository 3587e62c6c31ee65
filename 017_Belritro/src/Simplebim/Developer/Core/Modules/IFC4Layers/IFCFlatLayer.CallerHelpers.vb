Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ' Helpers the other IFCFlatLayer pieces call and no piece declares, written from their callers.
    Partial Public NotInheritable Class IFCFlatLayer

        ' SetProjectUnits: the three unit kinds it hands to a helper instead of assigning them.
        Private Shared Sub SetSIBaseUnitsInModelCubeVolumeUnit(ByVal o As Model, ByVal unit As VolumeUnit)
            o.Units.VolumeUnit = unit
        End Sub

        Private Shared Sub SetSIBaseUnitsInModelCubeVolumetricFlowrateUnit(ByVal o As Model, ByVal unit As VolumetricFlowrateUnit)
            o.Units.VolumetricFlowrateUnit = unit
        End Sub

        Private Shared Sub SetSIBaseUnitsInModelCubeThermalTransmittanceUnit(ByVal o As Model, ByVal unit As ThermalTransmittanceUnit)
            o.Units.ThermalTransmittanceUnit = unit
        End Sub

        ' SetDefinitionClasses: whether a type table is classified under the given hierarchy key.
        Private Shared Function TypeClassifiedAs(ByVal classifications As TableClassificationCollection, ByVal hierarchyKey As String) As Boolean
            Return classifications.Contains(hierarchyKey)
        End Function

        ' GetFlatUnitTypeColumn: a service relation unit column keeps the values as given, without a
        ' unit override of its own.
        Private Shared Sub CleanServiceRelationUnitColumn(ByVal column As ColumnBase)
            If TypeOf column Is MeasureValueColumnBase Then DirectCast(column, MeasureValueColumnBase).RemoveUnitOverride()
        End Sub

        ' ProcessGroupCategories: the group classification of one type under the target table's
        ' classification, keyed as part 013 keys group category types.
        Private Shared Function CreateSkirtingGroupCategoryClassification(ByVal parent As ClassificationBase, ByVal typeName As String, ByVal instanceName As String, ByVal targetName As String, ByVal model As Model) As ClassificationBase
            Dim key As String = Libraries.IFC4.Classifications.GetGroupCategoryTypeKey(instanceName, typeName)
            Dim classification As ClassificationBase = Nothing
            If model.Cube.Classifications.TryGetValue(key, classification) Then Return classification
            Return model.Cube.Classifications.Add(key, typeName, targetName, parent)
        End Function

        ' ProcessGroupCategories: a measure group property carries the column's unit.
        Private Shared Sub AddMeasureGroupProperty(ByVal properties As RowGroupPropertyCollection, ByVal identity As IdentityBase, ByVal unit As UnitDefinitionBase, ByVal aggregationType As AggregationType)
            properties.Add(identity, unit, aggregationType)
        End Sub

    End Class

End Namespace
