Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Simplebim.Developer.Core.Modules.IFC4Layers

    ' The steps Process runs, each joined to the helpers of the other IFCFlatLayer pieces that do
    ' its work.
    Partial Public NotInheritable Class IFCFlatLayer

        ''' <summary>
        ''' Reads the module configuration into the flags. With no configuration, or an empty one,
        ''' storey names, spatial elements, associations and layer assignment are on; once any entry
        ''' exists, each option is on only when the configuration contains its resource string.
        ''' </summary>
        Private Sub ReadConfiguration()
            Dim c As Boolean = _configuration Is Nothing OrElse _configuration.Count = 0
            ' The other pieces work on the model under these names.
            _model = mModel
            _flatModel = mModel
            ApplyModuleConfiguration()
            _doBuildingStoreyName = c OrElse _configuration.Contains(My.Resources.ConfigurationIncludeBuildingsStoreys)
            _doSpatialElements = c OrElse _configuration.Contains(My.Resources.ConfigurationIncludeSpatialDecomposition)
            _doAssociations = c OrElse _configuration.Contains(My.Resources.ConfigurationIncludeBuildingsFillings)
            _doLayerAssignment = c OrElse _configuration.Contains(My.Resources.ConfigurationIncludeLayerAssignmentsColors)
            _doStandaloneFills = Not c AndAlso _configuration.Contains(My.Resources.ConfigurationIncludeStandaloneFills)
            _doElementsWithParts = Not c AndAlso _configuration.Contains(My.Resources.ConfigurationIncludeWallAssemblies)
            _doGeometryTypes = Not c AndAlso _configuration.Contains(My.Resources.ConfigurationAddCoordinatePoints)
            _assignCoordinatesToGridAxes = _doGeometryTypes
        End Sub

        ' CleanServiceRelationColumns (IFCFlatLayer.RowMigrations.OtherVersion.vb) reads a classification field
        ' that no piece sets, so it is not a part of this step.
        Private Sub buildTypeObjectTable(o As Model)
            SetDefinitionClasses(o)
        End Sub

        ' AddAtributIdentities (IFCFlatLayer.AttributeIdentities.OtherVersion.vb) reads a classification field that no
        ' piece sets, so it is not a part of this step.
        Private Sub buildAttributes(o As Model)
            FillInheritanceIdentities(o)
            AddUnits(o)
            SetProjectUnits(o)
            TrimPrefixedIdentityValue(o)
            CreateIFC4SimpleList(o)
            CreateSimpleMaterialLists(o)
        End Sub

        Private Sub buildGridAxisDefinitions(o As Model)
            GetReferenceToSpatialRefToOther(o)
        End Sub

        Private Sub assignCoordinatesToGridAxes_(o As Model)
            Call New IFCGridAssignAxisGeometry().Apply(o)
        End Sub

        Private Sub buildGroupsandGrids(o As Model)
            HandleTables(o)
            CreateFlatLayerGroups(o)
            ProcessGroupCategories(o)
        End Sub

        Private Sub buildGridinventoryandAssignGridAxes2ElementTable()
            CreateFlatWiseTables()
            FillCategoriesClassification()
        End Sub

        Private Sub buildNonSpatialElements2(c As ClassificationBase, o As Model)
            FillClassificationTables(c, o)
        End Sub

        Private Sub buildStorey_NonSpatialComponent(o As Model)
            performMoveItemsWithKnownContainer(o)
            addLayerTableSourceAttribute(o)
        End Sub

        Private Sub addSpatialStructureElementCode(o As Model)
            GetOrImportPredefinedClassificationReferences(o)
        End Sub

        Private Sub addSpatialStructureElementCode2(o As Model)
            GetOrImportIfc4PredefinedClassificationReferences(o)
            Load4IfcClassificationHierarchy(o)
        End Sub

        ' No piece holds this step's work: ProcessInheritanceHierarchyTables hands each table to a
        ' worker declared nowhere (IFCFlatLayer.InheritanceHierarchy.OtherVersion.vb). The spatial decomposition is
        ' SpatialElementsTemplate's, which Process runs next under its option.
        Private Sub buildSpatialDecomposition2_(o As Model)
        End Sub

        Private Sub copyJointGeometry_()
            For Each t As Table In mModel.Tables
                AssignReferencedGeometry(t)
            Next
        End Sub

        Private Sub relatingType2StandardCase_(o As Model)
            If _ifcVersion = IfcVersion.IFC2X3 Then
                ConvertIfc2X3TypeObjectsClassificationsToIfcObjects(o)
            Else
                ConvertIfc4TypeObjectsClassificationsToIfcObjects(o)
            End If
        End Sub

        ''' <summary>
        ''' Copies a measure quantity to a flat row (called as CopyMeasure too), creating its measure
        ''' column of the given unit type when needed; written as CopyIntegerValue does it for integers.
        ''' </summary>
        Private Sub AddMeasureValue(flatTable As Table, flatRow As Row, quantitySetName As String, quantityName As String, unitName As String, value As MeasureValue, unit As UnitType, definedPerType As Boolean, flatModel As Model)
            Dim sourceName As String = flatTable.Identities.SourceIdentity.Name
            Dim columnKey As String = If(definedPerType, Identities.GetFlatQuantityIdentityKeyForType(quantitySetName, quantityName), Identities.GetFlatQuantityIdentityKey(quantitySetName, quantityName))
            If Not flatTable.Columns.Contains(columnKey) Then
                Dim identity As SemanticIdentity = If(definedPerType, Identities.GetFlatQuantityIdentityForType(sourceName, quantitySetName, quantityName, unitName, flatModel.Cube), Identities.GetFlatQuantityIdentity(sourceName, quantitySetName, quantityName, unitName, flatModel.Cube))
                FlatAspect(flatTable.Columns.Add(identity, unit))
            End If
            Dim column As ColumnBase = flatTable.Columns(columnKey)
            If column IsNot Nothing Then flatRow.Cells.Add(column.Key, value)
        End Sub

    End Class

End Namespace
