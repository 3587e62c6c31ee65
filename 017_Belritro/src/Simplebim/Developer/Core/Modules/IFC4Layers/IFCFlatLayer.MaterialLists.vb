' Adds material-related list columns to the model's tables. CreateIFC4SimpleList scans every table
' and gives each qualifying row a merged list of references in an "Is associated with property
' set" column. On property-set tables, that list is extended with materials reached through
' material-profile rows, via GetReferencesToMatProfileMaterials. It then adds a referenced-by
' materials column to property-set-classified tables and refreshes containment.
' CreateSimpleMaterialLists writes each table's natural-language name into a materials string
' column. Both do nothing once NoMoreMembersAreAllowed is set.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Layers
Imports Belritro.simplebim.Developer.Core.Progress

Namespace simplebim.Developer.Core.Modules.IFC4Layers

Partial Public NotInheritable Class IFCFlatLayer
    Implements ILayerModule
    Implements IWithProgressReporting, IWithModuleConfiguration

    ''' <summary>
    ''' Read by GetReferencesToMatProfileMaterials to recognise material-profile tables, so it must
    ''' be assigned before CreateIFC4SimpleList reaches a property-set table, because its Key is
    ''' dereferenced there.
    ''' </summary>
    Private MaterialProfileIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity

    Private Sub CreateIFC4SimpleList(ByVal o As Model)

        ' The whole pass is skipped when no more members may be added, so no columns or cells are
        ' created.
        If Not NoMoreMembersAreAllowed Then

            ' These three keys are resolved against the cube's identities below, and their Keys
            ' then select source columns in each table.
            Dim ReferringEntities As String = Libraries.IFC4.Identities.GetAttributeIdentityKey("IfcRelDeclares", "relating_context")
            Dim ReferringEntityJumpNamesAsKey As String = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(
                "IfcRelDefines", "related_objects")
            Dim ReferringEntityJumpEntityNamesAsKey As String = Libraries.IFC4.Identities.GetJumpAttributeIdentityKey(
                "IfcRelDefinesByProperties", "IfcPropertySet")

            Dim PropertySetsClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcPropertySet")
            Dim MaterialsClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcMaterial")

            ' Only tables carrying this identity get the extra material-profile lookup per row.
            Dim PropertySet As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = CType(o.Cube.Identities.Item("IfcPropertySet"), SemanticIdentity)

            Dim ReferencingEntitiesColumn As ReferenceListColumn
            Dim ReferencingEntityNamesColumn As ReferenceListColumn
            Dim MatProfileMaterialNamesColumn As ReferenceListColumn

            Dim ColumnIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity

            Dim ConnectingProperty As Belritro.simplebim.Developer.Core.DataCube.Identification.IdentityBase = o.Cube.Identities.Item("")

            Dim EntityIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = CType(o.Cube.Identities.Item(ReferringEntities), SemanticIdentity)
            Dim JumpNameIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = CType(o.Cube.Identities.Item(ReferringEntityJumpNamesAsKey), SemanticIdentity)
            Dim MatProfileMaterialNamesIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity = CType(o.Cube.Identities.Item(ReferringEntityJumpEntityNamesAsKey), SemanticIdentity)

            Dim ReferringEntityPropertySetNamesColumnIdentity As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity

            ' The first identity names the per-row list column created here. The second names the
            ' referenced-by column that points back through it.
            ReferringEntityPropertySetNamesColumnIdentity = Libraries.DC.Identities.GetIdentity("Is associated with property set", o)
            ColumnIdentity = Libraries.DC.Identities.GetIdentity("Material profiles (IFC4F)", o)

            Dim ReferencingEntityClassification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationBase

            ReferencingEntityClassification =
                o.Cube.Classifications(
                    PropertySetsClassificationKey)

            Dim MaterialsClassification As Belritro.simplebim.Developer.Core.DataCube.Identification.ClassificationBase

            MaterialsClassification = o.Cube.Classifications(MaterialsClassificationKey)

            ' Each table goes through two independent steps: filling the list column, then
            ' possibly adding the referenced-by column.
            For Each Table As Table In o.Tables

                ' Any of these three source columns may be absent from a given table, and the
                ' steps below test each one for Nothing before reading it.
                ReferencingEntitiesColumn = CType(Table.Columns(EntityIdentity.Key), ReferenceListColumn)

                ReferencingEntityNamesColumn = CType(Table.Columns(JumpNameIdentity.Key), ReferenceListColumn)

                MatProfileMaterialNamesColumn = CType(Table.Columns(MatProfileMaterialNamesIdentity.Key), ReferenceListColumn)

                ' A table qualifies only if it has at least one of the first two source columns.
                ' It must also be classified as a property set or carry the connecting identity.
                ' The material-profile names column alone never qualifies a table.
                If (Not ReferencingEntitiesColumn Is Nothing _
                    Or Not ReferencingEntityNamesColumn Is Nothing) AndAlso
                    (Table.Classifications.Contains(ReferencingEntityClassification.Key) Or
                    Table.Identities.Contains(ConnectingProperty.Key)) Then

                    Dim IfcPropertySetNamesColumn As ReferenceListColumn
                    ' The column is added once per qualifying table, before any row is visited, so
                    ' every row below writes into the same column.
                    IfcPropertySetNamesColumn = CType(Table.Columns.Add(ReferringEntityPropertySetNamesColumnIdentity, ColumnType.Reference, AggregationType.List), ReferenceListColumn)

                    For Each row As Row In Table.Rows

                        Dim RefList As New ReferenceValueList(True)

                        ' Lists are merged in a fixed order: entities, jump names, then
                        ' material-profile names. A row with entities {A} and names {B} ends with
                        ' a list holding A and B.
                        If Not ReferencingEntitiesColumn Is Nothing Then
                            RefList.Merge(CType(row.Cells(ReferencingEntitiesColumn.Key).Value, ReferenceValueList))
                        End If

                        If Not ReferencingEntityNamesColumn Is Nothing Then
                            RefList.Merge(CType(row.Cells(ReferencingEntityNamesColumn.Key).Value, ReferenceValueList))
                        End If

                        If Not MatProfileMaterialNamesColumn Is Nothing Then
                            RefList.Merge(CType(row.Cells(MatProfileMaterialNamesColumn.Key).Value, ReferenceValueList))
                        End If

                        ' Rows whose merged list is empty get no cell, so the new column stays
                        ' empty for them.
                        If RefList.Count > 0 Then

                            ' On property-set tables, references that lead to material-profile
                            ' rows contribute those rows' materials. For example, a reference to
                            ' profile P, whose materials cell holds {M1}, adds M1.
                            If Table.Identities.Contains(PropertySet) Then

                                Dim References As ReferenceValueList = GetReferencesToMatProfileMaterials(row, RefList)

                                If References.Count > 0 Then
                                    RefList.Merge(References)
                                End If

                            End If

                            row.Cells.Add(IfcPropertySetNamesColumn.Key, RefList)
                        End If

                    Next

                End If

                ' This runs even for tables that did not qualify above. In that case the
                ' referenced-by column points through a column that was never added to them.
                If Table.Classifications.Contains(ReferencingEntityClassification.Key) Then

                    Dim IfcPropertySetsColumn As ReferencedByColumn

                    IfcPropertySetsColumn = Table.Columns.Add(
                        ColumnIdentity, MaterialsClassification,
                        ReferringEntityPropertySetNamesColumnIdentity)

                    ' The freshly added referenced-by column is passed to FlatAspect for further
                    ' processing.
                    FlatAspect(IfcPropertySetsColumn)

                End If

            Next

            ' Called once, after all tables have their new columns, so containment data reflects
            ' every addition.
            Libraries.DC.ContainmentHelper.UpdateContainedByInformation(o)

        End If

    End Sub

    ''' <summary>
    ''' Resolves each reference to its row through the model helper. References that resolve to
    ''' nothing, or to a table without the material-profile identity, are skipped. An empty input
    ''' list yields an empty result.
    ''' </summary>
    Private Function GetReferencesToMatProfileMaterials(ByVal SourceRow As Row, ByVal References As ReferenceValueList) As ReferenceValueList

        Dim ReferencedRow As Row
        Dim MaterialsColumn As ColumnBase
        Dim Result As New ReferenceValueList

        For Each Reference As ReferenceValue In References

            ReferencedRow = SourceRow.Table.Model.Helper.GetTableRow(Reference)

            If Not ReferencedRow Is Nothing AndAlso ReferencedRow.Table.Identities.Contains(MaterialProfileIdentity.Key) Then

                MaterialsColumn = ReferencedRow.Table.Columns("")

                If Not MaterialsColumn Is Nothing Then

                    Dim MaterialsCell As Cell = ReferencedRow.Cells(MaterialsColumn.Key)

                    ' Cells without a value are skipped, so only populated material lists are cast
                    ' and merged.
                    If MaterialsCell.Status = CellStatus.HasValue Then
                        Result.Merge(CType(MaterialsCell.Value, ReferenceValueList))
                    End If

                End If

            End If

        Next

        Return Result

    End Function

    Private Sub CreateSimpleMaterialLists(ByVal o As Model)

        ' Same guard as the property-set pass: nothing is added when members are no longer
        ' allowed.
        If Not NoMoreMembersAreAllowed Then

            Dim PropertySetsClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcPropertySet")
            Dim MaterialsClassificationKey As String = Libraries.IFC4.Classifications.GetInheritanceHierarchyKey("IfcMaterial")

            ' A table carrying this identity key qualifies even if it has neither classification
            ' checked below.
            Dim MaterialsNaturalLanguageRKey As String = "IfcMaterials (N)"
            Dim MaterialsClassification As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticClassification = Libraries.DC.Classifications.GetClassificationIdentity("IfcMaterial", o)

            Dim MaterialsId As Belritro.simplebim.Developer.Core.DataCube.Identification.SemanticIdentity
            MaterialsId = Libraries.IFC4.Identities.GetNaturalLanguageEntityIdentity("", o.Cube)
            MaterialsId.Metadata.SetItem("")

            For Each Table As Table In o.Tables
                ' Any one of the three conditions is enough: a property-set classification, a
                ' material classification, or the natural-language materials identity.
                If Table.Classifications.Contains(PropertySetsClassificationKey) OrElse
                       Table.Classifications.Contains(MaterialsClassificationKey) OrElse
                               Table.Identities.Contains(MaterialsNaturalLanguageRKey) Then

                    Dim IfcMaterialNamesColumn As Belritro.simplebim.Developer.Core.DataCube.DataModel.ColumnBase

                    ' An existing column with this name is reused instead of adding a second one.
                    ' Only a newly created column gets the materials classification attached.
                    If Not Table.Columns.Contains("Materials (internal)") Then

                        IfcMaterialNamesColumn = Table.Columns.Add(MaterialsId, Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns.ColumnType.String)
                        IfcMaterialNamesColumn.Classifications.Add(MaterialsClassification)

                    Else

                        IfcMaterialNamesColumn = Table.Columns("")

                    End If

                    For Each row As Row In Table.Rows
                        ' Every row of a table receives the same string, the table's
                        ' natural-language name, so all rows of one table share one value.
                        row.Cells.Add(IfcMaterialNamesColumn.Key, Libraries.IFC4.Identities.GetNaturalLanguageName(Table.Name, True))
                    Next

                End If
            Next

        End If

    End Sub

End Class

End Namespace
