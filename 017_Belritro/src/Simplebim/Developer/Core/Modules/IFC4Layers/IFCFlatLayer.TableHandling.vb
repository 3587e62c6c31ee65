' Turns the rows of group-like tables into manual row groups that carry properties and a
' classification, and links those groups into a parent hierarchy. HandleTables resolves the
' classification keys and tables, then calls HandleGroupHierarchyHelper once per table in a fixed
' order. All calls share two dictionaries: one maps each processed row's reference to its new
' group, the other maps each reached spatial row to the row that reached it. After every table is
' done, HandleTables joins child groups to parent groups through these dictionaries.
' IsSpatialTable and IsGroupTable read fields that HandleTables sets, so HandleTables must run
' first.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Progress

Namespace Simplebim.Developer.Core.Modules.IFC4Layers
Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule, IWithProgressReporting, IWithModuleConfiguration

#Region "Members"

    ''' <summary>
    ''' HandleGroupHierarchyHelper reads this field's Cube to resolve its jump identities. The Model
    ''' parameter of HandleTables shadows it and does not assign it.
    ''' </summary>
    Private Model As DataModel.Model

    ''' <summary>
    ''' HandleGroupHierarchyHelper reads a group's name from this identity first. Columns carrying
    ''' it are never copied into group properties.
    ''' </summary>
    Private SpatialTargetIdentity As IdentityBase
    ''' <summary>
    ''' Fallback source for the group name, used only when the row has no string under
    ''' SpatialTargetIdentity.
    ''' </summary>
    Private ParentRelationIdentity As IdentityBase
    ''' <summary>
    ''' Set by HandleTables. IsGroupTable uses it to recognise tables in the spatial decomposition
    ''' classification.
    ''' </summary>
    Private SpatialDecompositionClassificationKey As ClassificationKey

    'location refactoring
    Private SpaceLocationAttributesTable As Table
    ''' <summary>
    ''' Set by HandleTables before any helper call, because IsSpatialTable reads it for every target
    ''' row.
    ''' </summary>
    Private SpaceClassificationKey As ClassificationKey

    ''' <summary>
    ''' Version of Ifc model that is pulled into Simplebim.
    ''' </summary>
    ''' <remarks>The other pushes and pull modules are version dependent also on version.</remarks>
    Private IfcVersion As Libraries.IFC4.IfcVersion

#End Region

#Region "Methods"
    ''' <summary>
    ''' Method to process the group tables of the model.
    ''' </summary>
    ''' <param name="[Model]">The document model.</param>
    ''' <remarks></remarks>
    Private Sub HandleTables(Model As DataModel.Model)
        'some initialisations
        Dim Cube As Cube
        ' Stays Nothing for the first helper calls. This is harmless only because those calls pass
        ' HierarchyFilter False, which keeps the helper from dereferencing it.
        Dim PredefinedTypeIdentity As IdentityBase
        Dim ObjectTypeIdentity As IdentityBase
        ' Keyed by the reference of the table row each group was created from. Every helper call
        ' adds to it with Dictionary.Add, so passing the same table twice would throw on the
        ' duplicate key.
        Dim rowGroups As Dictionary(Of ReferenceValue, RowGroupBase)
        ' Maps a spatial row's reference to the reference of the row whose jump columns reached
        ' it. When several rows reach the same spatial row, the row processed last overwrites the
        ' earlier ones.
        Dim rowReferenceMtable As Dictionary(Of ReferenceValue, ReferenceValue)

        PredefinedTypeIdentity = Nothing
        ObjectTypeIdentity = Nothing

        Cube = Model.Cube

        'different method from Dc layer
        Libraries.DC.Classifications.AddGroupCategoryClassification(Model)

        rowGroups = New Dictionary(Of ReferenceValue, RowGroupBase)
        rowReferenceMtable = New Dictionary(Of ReferenceValue, ReferenceValue)

        ' every element is classified with SpatialDecomposition, so for classification hierarchy either this should be used.
        SpatialDecompositionClassificationKey = Cube.Classifications.Item(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(My.Resources.classificationSpatialDecomposition)).Key

        ' Must be assigned before the first HandleGroupHierarchyHelper call below, since
        ' IsSpatialTable depends on it.
        SpaceClassificationKey = Cube.Classifications.Item(Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(My.Resources.classificationSpace)).Key

        'distinguishing between openings and substraction
        Dim OpeningsTable As Table = Model.Tables.Item(My.Resources.tableOpenings)
        Dim DirectionSenseColumn As ColumnBase = OpeningsTable.Columns(My.Resources.columnDirectionSense)
        Dim VoidsPostPercentageColumn As ColumnBase = OpeningsTable.Columns(My.Resources.columnVoidsPostPercentage)

        'initialise tables to integrate rows with
        SpaceLocationAttributesTable = Model.Tables.Item(My.Resources.tableSpaceAttributes)
        ' The following tables are looked up by fixed names; three of them use literal strings
        ' instead of resources.
        Dim GroupedSurfacesTable As Table = Model.Tables.Item(My.Resources.tableGroupedSurfaces)
        Dim SpaceBoundaryAlternativeTable As Table = Model.Tables.Item(My.Resources.tableSpaceBoundaryAlternative)
        Dim SpaceBoundariesTable As Table = Model.Tables.Item(My.Resources.tableSpaceBoundaries)
        Dim SurfaceAttributesSpaceTable As Table = Model.Tables.Item("Surface Attributes Space Table")
        Dim ShadingDevicesTable As Table = Model.Tables.Item(My.Resources.tableShadingDevices)
        Dim SpaceBoundaryGroupingTable As Table = Model.Tables.Item("Space Boundary Grouping Table")
        Dim SupplementsTable As Table = Model.Tables.Item("Supplement Table")

        'function call
        Libraries.IFC4.Classifications.AddToGroupCategoryClassification(Model)

        ' One object type identity serves every table. It is only consulted for tables processed
        ' with HierarchyFilter True.
        ObjectTypeIdentity = Cube.Identities.Item(My.Resources.identityObjectType)

        'function call
        HandleGroupHierarchyHelper(SpaceLocationAttributesTable, Cube.Classifications.Item(My.Resources.classificationGroupSpaceAttributes), False, False, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        ' The two Boolean arguments are InclusionClassification (store the assigned-to reference
        ' list) and HierarchyFilter (refine the classification by predefined or object type).
        HandleGroupHierarchyHelper(GroupedSurfacesTable, Cube.Classifications.Item(My.Resources.classificationGroupGroupedSurfaces), False, False, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        ' The predefined type identity is reassigned only before some calls and otherwise carries
        ' over. For example, the space boundary grouping table reuses the shading devices identity
        ' set before it.
        PredefinedTypeIdentity = Cube.Identities.Item(My.Resources.identityPredefinedTypeSpaceBoundaryAlternative)

        HandleGroupHierarchyHelper(SpaceBoundaryAlternativeTable, Cube.Classifications.Item(My.Resources.classificationGroupSpaceBoundaryAlternative), False, True, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        HandleGroupHierarchyHelper(SpaceBoundariesTable, Cube.Classifications.Item(My.Resources.classificationGroupSpaceBoundaries), True, False, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        PredefinedTypeIdentity = Cube.Identities.Item(My.Resources.identityPredefinedTypeSurfaceAttributesSpace)

        HandleGroupHierarchyHelper(SurfaceAttributesSpaceTable, Cube.Classifications.Item(My.Resources.classificationGroupSurfaceAttributesSpace), True, True, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        PredefinedTypeIdentity = Cube.Identities.Item(My.Resources.identityPredefinedTypeShadingDevices)

        HandleGroupHierarchyHelper(ShadingDevicesTable, Cube.Classifications.Item(My.Resources.classificationGroupShadingDevices), True, True, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        HandleGroupHierarchyHelper(SpaceBoundaryGroupingTable, Cube.Classifications.Item(My.Resources.classificationGroupSpaceBoundaryGrouping), True, True, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        ' Supplements are grouped with inclusion for IFC4 and without it for IFC2x3. For any other
        ' IfcVersion the table is not processed at all, so its rows get no groups and cannot take
        ' part in parent linking.
        If Me.IfcVersion = Libraries.IFC4.IfcVersion.Ifc2x3 Then

            HandleGroupHierarchyHelper(SupplementsTable, Cube.Classifications.Item(My.Resources.classificationGroupSupplements), False, False, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        ElseIf Me.IfcVersion = Libraries.IFC4.IfcVersion.Ifc4 Then

            HandleGroupHierarchyHelper(SupplementsTable, Cube.Classifications.Item(My.Resources.classificationGroupSupplements), True, False, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        End If

        Dim SubstitutionsTable As Table = Model.Tables.Item(My.Resources.tableSubstitutions)

        'function call
        HandleGroupHierarchyHelper(SubstitutionsTable, Cube.Classifications.Item(My.Resources.classificationGroupSubstitutions), True, False, PredefinedTypeIdentity, ObjectTypeIdentity, rowGroups, rowReferenceMtable)

        'link every row group to its parent row group
        For Each ParentLink As KeyValuePair(Of ReferenceValue, ReferenceValue) In rowReferenceMtable
            ' Parents are linked only after every table has been processed, because a row's parent
            ' group may come from a table handled later. A link is made only when both references
            ' were registered by HandleGroupHierarchyHelper; spatial rows of tables not passed to
            ' it have no group and are skipped.
            Dim ChildGroup As RowGroupBase = Nothing
            Dim ParentGroup As RowGroupBase = Nothing
            If rowGroups.TryGetValue(ParentLink.Key, ChildGroup) AndAlso rowGroups.TryGetValue(ParentLink.Value, ParentGroup) Then
                ' Only the child's ParentGroup is set, so one parent group can collect any number
                ' of children.
                ChildGroup.ParentGroup = ParentGroup
            End If
        Next

    End Sub

    ''' <summary>
    ''' For each row, creates one ManualRowGroup whose members are the non-spatial rows the row
    ''' reaches through up to three jump columns. Spatial targets are instead recorded in
    ''' rowReferenceMtable as children of the row. The method also picks the group's classification,
    ''' copies column values into group properties and, when requested, stores the assignment
    ''' reference list.
    ''' </summary>
    Private Sub HandleGroupHierarchyHelper(Table As Table, GroupClassification As ClassificationBase, InclusionClassification As Boolean, HierarchyFilter As Boolean, PredefinedTypeIdentity As IdentityBase, ObjectTypeIdentity As IdentityBase, rowGroups As Dictionary(Of ReferenceValue, RowGroupBase), rowReferenceMtable As Dictionary(Of ReferenceValue, ReferenceValue))

        'some initialisations
        Dim RowGroup As ManualRowGroup
        Dim JumpIdentity, ReferenceListIdentity As IdentityBase
        Dim FirstTargetColumn, SecondTargetColumn, ThirdTargetColumn, ReferenceListColumn As ColumnBase
        Dim TargetRows As RowCollection = Nothing
        Dim AllTargetRows, MemberRows As RowCollection
        Dim GroupName As String = String.Empty
        Dim PropertyIdentity As SemanticIdentity = Nothing
        Dim ReferenceList As New ReferenceValueList
        Dim TypeValue As String = Nothing
        Dim IsTypeFound As Boolean
        Dim MetadataValue As String = Nothing

        ' With a Nothing classification the whole table is skipped. None of its rows get groups,
        ' so parent links through them are dropped.
        If GroupClassification IsNot Nothing Then

            ' Tags the table itself with the group category classification once per call, before
            ' any row is handled.
            Table.Classifications.Add(CType(Libraries.DC.Classifications.GetClassificationIdentity(My.Resources.classificationGroupCategory, CType(Table, ModelItemBase).Cube), ClassificationBase))

            ' Tries the IFC4 jump identity first and falls back to the IFC2x3 one only when the
            ' table has no column with the IFC4 key.
            JumpIdentity = Libraries.IFC4.Identities.GetJumpAttributeIdentity(My.Resources.classificationSpace, My.Resources.attributeParentAttributesOf, My.Resources.attributeParentGlobalIdOf, Model.Cube)
            FirstTargetColumn = Table.Columns(JumpIdentity.Key)
            If FirstTargetColumn Is Nothing Then
                JumpIdentity = Libraries.IFC4.Identities.GetIfc2x3JumpAttributeIdentity(My.Resources.classificationSpace, My.Resources.attributeParentAttributesOf, My.Resources.attributeParentGlobalIdOf, CType(Table, ModelItemBase).Model.Cube)
                FirstTargetColumn = Table.Columns(JumpIdentity.Key)
            End If

            JumpIdentity = Libraries.IFC4.Identities.GetJumpAttributeIdentity(My.Resources.classificationObjectDefinition, My.Resources.attributeHasAssignments, My.Resources.attributeRelatingGroup, Model.Cube)
            SecondTargetColumn = Table.Columns(JumpIdentity.Key)
            If SecondTargetColumn Is Nothing Then
                JumpIdentity = Libraries.IFC4.Identities.GetIfc2x3JumpAttributeIdentity(My.Resources.classificationObjectDefinition, My.Resources.attributeHasAssignments, My.Resources.attributeRelatingGroupIfc2x3, CType(Table, ModelItemBase).Model.Cube)
                SecondTargetColumn = Table.Columns(JumpIdentity.Key)
            End If

            ' Unlike the first two columns, the third has no IFC2x3 fallback and is skipped per
            ' row when absent.
            JumpIdentity = Libraries.IFC4.Identities.GetJumpAttributeIdentity(My.Resources.classificationObjectDefinition, My.Resources.attributeReferencedBy, My.Resources.attributeRelatingObject, Model.Cube)
            ThirdTargetColumn = Table.Columns(JumpIdentity.Key)

            ' Resolved once here, while the matching column is looked up per row only for tables
            ' with InclusionClassification.
            ReferenceListIdentity = Libraries.IFC4.Identities.GetJumpAttributeIdentity(My.Resources.classificationAssignment, My.Resources.attributeAssignedTo, My.Resources.attributeRelatedObjects, Model.Cube)

            For Each CurrentRow As Row In Table.Rows

                Dim PredefinedKey As String
                Dim RowClassification As ClassificationBase = GroupClassification

                ' The name comes from the spatial target string if present, else from the parent
                ' relation string. Otherwise it is reset to empty so the previous row's name is
                ' not reused.
                If Not CurrentRow.Helper.TryGetString(SpatialTargetIdentity, GroupName) AndAlso Not CurrentRow.Helper.TryGetString(ParentRelationIdentity, GroupName) Then
                    GroupName = String.Empty
                End If

                'Generate Target Collection
                AllTargetRows = New RowCollection()

                ' Each present jump column adds the rows it references to the collection; a
                ' missing column contributes nothing.
                If FirstTargetColumn IsNot Nothing AndAlso CurrentRow.Helper.TryGetReferencedRows(FirstTargetColumn, TargetRows) Then
                    AllTargetRows.Merge(TargetRows)
                End If

                If SecondTargetColumn IsNot Nothing AndAlso CurrentRow.Helper.TryGetReferencedRows(SecondTargetColumn, TargetRows) Then
                    AllTargetRows.Merge(TargetRows)
                End If

                If ThirdTargetColumn IsNot Nothing AndAlso CurrentRow.Helper.TryGetReferencedRows(ThirdTargetColumn, TargetRows) Then
                    AllTargetRows.Merge(TargetRows)
                End If

                MemberRows = New RowCollection()

                ' Spatial targets become hierarchy links rather than members. For example, a space
                ' row reached by this group row is recorded as this row's child and is not added
                ' to the group.
                For Each TargetRow As Row In AllTargetRows
                    If IsSpatialTable(TargetRow.Table) Then
                        If rowReferenceMtable.ContainsKey(TargetRow.Reference) Then
                            rowReferenceMtable(TargetRow.Reference) = CurrentRow.Reference
                        Else
                            rowReferenceMtable.Add(TargetRow.Reference, CurrentRow.Reference)
                        End If
                    Else
                        MemberRows.Add(TargetRow)
                    End If
                Next

                ' Refines the table's classification to one of its direct children, trying the
                ' predefined type first and the object type second.
                If HierarchyFilter Then

                    IsTypeFound = False

                    ' The comparison is case-insensitive via ToUpper, so "userdefined" matches
                    ' metadata "USERDEFINED", and the first matching child wins. A missing
                    ' predefined type string falls through to the object type test.
                    If CurrentRow.Helper.TryGetString(PredefinedTypeIdentity.Key, TypeValue) Then
                        For Each ChildClassification As ClassificationBase In RowClassification.Children
                            If ChildClassification.Metadata.TryGetValue(My.Resources.metadataPredefinedType, MetadataValue) AndAlso TypeValue.ToUpper() = MetadataValue.ToUpper() Then
                                RowClassification = ChildClassification
                                IsTypeFound = True
                                Exit For
                            End If
                        Next
                    End If

                    If Not IsTypeFound Then

                        ' The object type is matched against the children of the classification
                        ' chosen so far, which is still the table's classification because no
                        ' predefined match was found.
                        If CurrentRow.Helper.TryGetString(ObjectTypeIdentity.Key, TypeValue) Then

                            For Each ChildClassification As ClassificationBase In RowClassification.Children
                                If ChildClassification.Metadata.TryGetValue(My.Resources.metadataObjectType, MetadataValue) AndAlso TypeValue.ToUpper() = MetadataValue.ToUpper() Then
                                    RowClassification = ChildClassification
                                    IsTypeFound = True
                                    Exit For
                                End If
                            Next

                            If Not IsTypeFound Then
                                ' When no child matches, a new child is created under the key
                                ' built from the parent's SourceKey and the upper-cased type. Its
                                ' ObjectType metadata is set so a later row with type "foo"
                                ' matches it above instead of adding it again. For example, the
                                ' first row with type "Foo" creates the child and a later "foo"
                                ' row reuses it.
                                PredefinedKey = Libraries.IFC4.Classifications.GetGroupCategoryPredefinedKey(RowClassification.SourceKey, TypeValue.ToUpper())
                                RowClassification = CType(Table, ModelItemBase).Cube.Classifications.Add(PredefinedKey, String.Format(My.Resources.formatGroupTypeName, TypeValue), String.Format(My.Resources.formatGroupTypeDescription, TypeValue), Libraries.DC.Identities.GetBsiIdentificationSource(CType(Table, ModelItemBase).Model.Cube), CType(RowClassification, SemanticClassification))
                                RowClassification.Metadata.SetItem(My.Resources.metadataObjectType, TypeValue)
                            End If

                        Else

                            ' With neither type string present, the row falls into the existing
                            ' NotDefined child, looked up by key rather than created.
                            RowClassification = CType(Table, ModelItemBase).Cube.Classifications.Item(Libraries.IFC4.Classifications.GetGroupCategoryPredefinedKey(RowClassification.SourceKey, My.Resources.valueNotDefined))

                        End If

                    End If

                End If

                ' The group is created on the table's model, then registered under the row's
                ' reference so HandleTables can link parents later.
                RowGroup = CType(CType(Table, ModelItemBase).Model.Groups.Add(GroupName, RowGroupType.Manual, RowClassification), ManualRowGroup)
                rowGroups.Add(CurrentRow.Reference, RowGroup)
                RowGroup.AddRows(MemberRows)

                ' Indexes the new group's property-set properties by column name metadata; on
                ' duplicate names the first one is kept. The Double/Sum branch below uses this
                ' index.
                Dim GroupPropertiesByName As New Dictionary(Of String, RowGroupProperty)
                Dim PropertyName As String = String.Empty

                For Each GroupProperty As RowGroupProperty In CType(RowGroup, RowGroupBase).GroupProperties
                    If GroupProperty.Definition.Identity.Metadata.Contains(My.Resources.metadataPropertySet) AndAlso GroupProperty.Definition.Identity.Metadata.TryGetValue(My.Resources.metadataColumnName, PropertyName) AndAlso Not GroupPropertiesByName.ContainsKey(PropertyName) Then
                        GroupPropertiesByName.Add(PropertyName, GroupProperty)
                    End If
                Next

                ' Copies each column of the row into a group property, skipping the spatial target
                ' column. Under HierarchyFilter the type columns are also skipped, since the type
                ' is already expressed by the classification.
                For Each CurrentColumn As ColumnBase In Table.Columns

                    If Not CType(CurrentColumn.Identities, ItemIdentityCollection).Contains(SpatialTargetIdentity) Then

                        If Not HierarchyFilter OrElse (Not CType(CurrentColumn.Identities, ItemIdentityCollection).Contains(ObjectTypeIdentity) AndAlso Not CType(CurrentColumn.Identities, ItemIdentityCollection).Contains(PredefinedTypeIdentity)) Then

                            PropertyIdentity = Nothing

                            ' Tries an IFC4 flat identity first, then IFC2x3; PropertyIdentity
                            ' stays Nothing if neither is found.
                            If Not TryGetFlatIdentity(CurrentColumn, Libraries.IFC4.IfcVersion.Ifc4, PropertyIdentity) Then
                                TryGetFlatIdentity(CurrentColumn, Libraries.IFC4.IfcVersion.Ifc2x3, PropertyIdentity)
                            End If

                            If PropertyIdentity IsNot Nothing Then

                                ' If the property cannot be set because the group lacks it, it is
                                ' added with the column's unit (measure columns) or column type
                                ' and aggregation, then set again.
                                If Not CType(RowGroup, RowGroupBase).GroupProperties.TrySetValue(PropertyIdentity, CurrentRow.Cells(CurrentColumn).Value) Then

                                    If CurrentColumn.ColumnType = ColumnType.MeasureValue Then
                                        CType(RowGroup, RowGroupBase).GroupProperties.Add(PropertyIdentity, DirectCast(CurrentColumn, MeasureValueColumnBase).Unit, CurrentColumn.AggregationType)
                                    Else
                                        CType(RowGroup, RowGroupBase).GroupProperties.Add(PropertyIdentity, CurrentColumn.ColumnType, CurrentColumn.AggregationType)
                                    End If

                                    CType(RowGroup, RowGroupBase).GroupProperties.TrySetValue(PropertyIdentity, CurrentRow.Cells(CurrentColumn).Value)

                                End If

                            ElseIf CurrentColumn.ColumnType = ColumnType.Double AndAlso CurrentColumn.AggregationType = AggregationType.Sum Then

                                ' Summed Double columns without a flat identity are matched by
                                ' column name to an existing property-set property. Otherwise a
                                ' new property keyed by the column's source identity is added and
                                ' set.
                                If GroupPropertiesByName.ContainsKey(CurrentColumn.Name) Then
                                    CType(RowGroup, RowGroupBase).GroupProperties.TrySetValue(GroupPropertiesByName(CurrentColumn.Name).Definition.Identity, CurrentRow.Cells(CurrentColumn).Value)
                                Else
                                    CType(RowGroup, RowGroupBase).GroupProperties.Add(CurrentColumn.SourceIdentity, CurrentColumn.ColumnType, CurrentColumn.AggregationType)
                                    CType(RowGroup, RowGroupBase).GroupProperties.TrySetValue(CurrentColumn.SourceIdentity, CurrentRow.Cells(CurrentColumn).Value)
                                End If

                            End If

                        End If

                    End If

                Next

                ' The reference list is stored only when the table has the assigned-to column and
                ' the row's list is non-empty. The TrySetValue result is ignored, so nothing
                ' happens when the group has no such property.
                If InclusionClassification Then
                    ReferenceListColumn = Table.Columns(ReferenceListIdentity.Key)
                    If ReferenceListColumn IsNot Nothing AndAlso CurrentRow.Helper.TryGetReferenceValueList(ReferenceListColumn, ReferenceList) AndAlso ReferenceList.Count > 0 Then
                        CType(RowGroup, RowGroupBase).GroupProperties.TrySetValue(ReferenceListIdentity, CType(ReferenceList, CellValueBase))
                    End If
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' True when the table is in the spatial decomposition classification or carries the group
    ''' table identity, unless it also carries the excluded group table identity. It relies on
    ''' HandleTables having set SpatialDecompositionClassificationKey.
    ''' </summary>
    Private Function IsGroupTable(Table As Table) As Boolean

        Dim Result As Boolean

        If (Table.Classifications.Contains(SpatialDecompositionClassificationKey) OrElse CType(Table.Identities, ItemIdentityCollection).Contains(My.Resources.identityGroupTable)) AndAlso Not CType(Table.Identities, ItemIdentityCollection).Contains(My.Resources.identityExcludedGroupTable) Then
            Result = True
        Else
            Result = False
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Matches the space location attributes table by reference identity, or any table classified
    ''' under the space classification.
    ''' </summary>
    Private Function IsSpatialTable(Table As Table) As Boolean
        Return Table Is SpaceLocationAttributesTable OrElse Table.Classifications.Contains(SpaceClassificationKey)
    End Function
#End Region

End Class
End Namespace
