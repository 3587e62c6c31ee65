' Adds derived columns and row groups to a data model that is read through the IFC2x3 and DC
' library helpers. AddParentReferenceColumns scans every table and, for qualifying tables, merges
' parent references from up to three jump columns into a new reference-list column per row,
' extended with references that CollectChildReferences gathers from the referenced rows.
' AddTableNameColumns writes a plain form of the table name into a string column on matching
' tables, reusing the column when it already exists. BuildRowGroups stores two classification keys
' and one table in fields, passes six tables through ProcessGroups with two shared dictionaries,
' and only then links groups to their parents.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public NotInheritable Class FlatLayer
    Implements DataCube.Layers.ILayerModule, Progress.IWithProgressReporting, IWithModuleConfiguration

    ''' <summary>
    ''' Read by CollectChildReferences, which only follows referenced rows whose table carries this
    ''' identity.
    ''' </summary>
    Private ic4jSVQhg As SemanticIdentity
    Private wk4U5Pv1k As Model
    ''' <summary>
    ''' Set by BuildRowGroups from the property-enumeration hierarchy, so it holds a key only after
    ''' that method has run.
    ''' </summary>
    Private _propertyEnumerationKey As ClassificationKey
    ''' <summary>
    ''' Assigned in BuildRowGroups and passed as the first table to ProcessGroups.
    ''' </summary>
    Private sH1O6xfRKB As Table
    ''' <summary>
    ''' Set by BuildRowGroups from the layer-set-enum hierarchy alongside _propertyEnumerationKey.
    ''' </summary>
    Private _layerSetEnumKey As ClassificationKey

    ''' <summary>
    ''' Runs two independent blocks per table: the first adds a parent-reference column to
    ''' qualifying tables and fills it row by row, and the second adds a referenced-by column and
    ''' two string columns to tables under the containment hierarchy.
    ''' </summary>
    Private Sub AddParentReferenceColumns(dataModel As Model)
        Dim elementIdentity As SemanticIdentity
        Dim relationElementContainedIdentityA As SemanticIdentity
        Dim relationJumpIdentityA As SemanticIdentity
        Dim relationJumpIdentityB As SemanticIdentity
        Dim elementAggregatingJumpColumnIdentity As SemanticIdentity
        Dim elementContainedJumpColumnIdentity As SemanticIdentity
        Dim elementContainsJumpColumnIdentity As SemanticIdentity
        Dim flatLayerIdentity As SemanticIdentity
        Dim identitySemantic As SemanticClassification
        Dim openingClassifications As ClassificationBase
        Dim containsClassifications As ClassificationBase
        Dim containedClassification As IdentityBase
        Dim parentRowCellValueList As ReferenceValueList
        Dim childRowCellValueList As ReferenceValueList
        Dim elementAggregationJumpColumn As ReferenceListColumn
        Dim elementContainedJumpColumn As ReferenceListColumn
        Dim elementContainsJumpColumn As ReferenceListColumn
        Dim relationIdentityColumnA As ReferenceListColumn
        Dim relationIdentityColumnB As ReferencedByColumn
        Dim identityColumn As ColumnBase

        ' Despite its type, this value is only used for its key, to test whether a table holds the
        ' rooting entity identity.
        containedClassification = dataModel.Cube.Identities.Item(Libraries.IFC2x3.Identities.GetEntityIdentityKey("rooting"))

        ' Each DirectCast throws InvalidCastException if the cube returns an identity of a
        ' different type, so these keys must resolve to semantic identities.
        elementAggregatingJumpColumnIdentity =
            DirectCast(
                dataModel.Cube.Identities.Item(
                    Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("relationaggregates", "relatingobject")),
                SemanticIdentity)
        elementContainedJumpColumnIdentity =
            DirectCast(
                dataModel.Cube.Identities.Item(
                    Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("relationcontainedinspacestructure",
                                                                            "relatingstructure")), SemanticIdentity)
        elementContainsJumpColumnIdentity =
            DirectCast(
                dataModel.Cube.Identities.Item(
                    Libraries.IFC2x3.Identities.GetJumpAttributeIdentityKey("relationfillselement", "relatingopeningelement")),
                SemanticIdentity)

        ' The same identity keys the new reference-list column and is also passed when the
        ' referenced-by column is created, which ties the two columns together.
        flatLayerIdentity = Libraries.DC.Identities.GetIdentity("withFlatLayer", dataModel)
        relationElementContainedIdentityA = Libraries.DC.Identities.GetIdentity("", dataModel)
        relationJumpIdentityA = Libraries.DC.Identities.GetIdentity("", dataModel)
        relationJumpIdentityB = Libraries.DC.Identities.GetIdentity("", dataModel)

        containsClassifications = dataModel.Cube.Classifications.Item(
            Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("relationcontainedinspacestructure"))
        openingClassifications = dataModel.Cube.Classifications.Item(
            Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("relationfillselement"))

        identitySemantic = Libraries.DC.Classifications.GetClassificationIdentity("", dataModel)
        elementIdentity = DirectCast(
            dataModel.Cube.Identities.Item(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")),
            SemanticIdentity)

        'search tables with aggregation-columns
        For Each t As Table In dataModel.Tables
            ' The Nothing checks below treat a table without one of these jump columns as not
            ' having that relation.
            elementAggregationJumpColumn = DirectCast(
                t.Columns(DirectCast(elementAggregatingJumpColumnIdentity, IdentityBase).Key),
                ReferenceListColumn)
            elementContainedJumpColumn = DirectCast(
                t.Columns(DirectCast(elementContainedJumpColumnIdentity, IdentityBase).Key),
                ReferenceListColumn)
            elementContainsJumpColumn = DirectCast(
                t.Columns(DirectCast(elementContainsJumpColumnIdentity, IdentityBase).Key),
                ReferenceListColumn)

            ' A table qualifies only if it has the aggregation or the containment jump column and
            ' is either in the containment hierarchy or holds the rooting identity. For example, a
            ' table with only the fills column gets no new column, even though that column is
            ' merged when present.
            If (elementAggregationJumpColumn IsNot Nothing Or
                elementContainedJumpColumn IsNot Nothing) AndAlso
               (t.Classifications.Contains(containsClassifications.Key) Or
                t.Identities.Contains(containedClassification.Key)) Then

                ' Added once per qualifying table, before the row loop, so every row can add its
                ' cell under this column's key.
                relationIdentityColumnA = DirectCast(
                    t.Columns.Add(flatLayerIdentity, ColumnType.Reference, AggregationType.List),
                    ReferenceListColumn)

                ' Classify is called on each column this method creates.
                Classify(relationIdentityColumnA)

                For Each currentRow As Row In t.Rows
                    ' A fresh list per row keeps references from leaking between rows.
                    parentRowCellValueList = New ReferenceValueList(True)
                    If elementAggregationJumpColumn IsNot Nothing Then _
                        parentRowCellValueList.Merge(DirectCast(currentRow.Cells.Item(DirectCast(elementAggregationJumpColumn, ColumnBase).Key).Value, ReferenceValueList))
                    If elementContainedJumpColumn IsNot Nothing Then _
                        parentRowCellValueList.Merge(DirectCast(currentRow.Cells.Item(DirectCast(elementContainedJumpColumn, ColumnBase).Key).Value, ReferenceValueList))
                    If elementContainsJumpColumn IsNot Nothing Then _
                        parentRowCellValueList.Merge(DirectCast(currentRow.Cells.Item(DirectCast(elementContainsJumpColumn, ColumnBase).Key).Value, ReferenceValueList))
                    ' Rows with no parent references get no cell in the new column.
                    If parentRowCellValueList.Count > 0 Then

                        'When Key is in table
                        If t.Identities.Contains(elementIdentity) Then
                            ' The merge waits until CollectChildReferences returns because that function
                            ' enumerates parentRowCellValueList, so merging into it during the
                            ' call would change the list while it is being enumerated.
                            childRowCellValueList = CollectChildReferences(currentRow, parentRowCellValueList)
                            ' Merging only a non-empty result avoids needless work on the parent
                            ' list.
                            If childRowCellValueList.Count > 0 Then parentRowCellValueList.Merge(childRowCellValueList)
                        End If
                        ' The stored list holds direct parents plus any references gathered from
                        ' those parents' rows.
                        currentRow.Cells.Add(relationIdentityColumnA.Key, parentRowCellValueList)
                    End If
                Next
            End If
            ' This block runs whether or not the first block added a column, so a
            ' containment-classified table without jump columns still gets these three columns.
            If t.Classifications.Contains(containsClassifications.Key) Then
                'add Column
                relationIdentityColumnB = t.Columns.Add(relationElementContainedIdentityA, openingClassifications,
                                                        flatLayerIdentity)
                Classify(relationIdentityColumnB)
                ' Both string columns carry the same classification.
                identityColumn = t.Columns.Add(relationJumpIdentityA, ColumnType.String)
                identityColumn.Classifications.Add(identitySemantic)
                identityColumn = t.Columns.Add(relationJumpIdentityB, ColumnType.String)
                identityColumn.Classifications.Add(identitySemantic)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves each reference to its row through the model helper and skips unresolved rows and
    ''' rows whose table lacks ic4jSVQhg. From each remaining row it merges the reference list held
    ''' in one named column. It returns a new list and leaves the input untouched, so the caller can
    ''' merge the result afterwards; when nothing matches, the result is empty.
    ''' </summary>
    Private Function CollectChildReferences(parentRow As Row, parentRowCellValueList As ReferenceValueList) As ReferenceValueList
        Dim childCell As Cell
        Dim childRowCellValueList As ReferenceValueList = New ReferenceValueList()
        Dim childRow As Row
        Dim childColumn As ColumnBase

        For Each childRowCellValue As ReferenceValue In parentRowCellValueList
            childRow = DirectCast(parentRow.Table, ModelItemBase).Model.Helper.GetTableRow(childRowCellValue)
            If childRow IsNot Nothing AndAlso
               childRow.Table.Identities.Contains(DirectCast(ic4jSVQhg, IdentityBase).Key) Then
                ' Rows whose table lacks this column add nothing.
                childColumn = childRow.Table.Columns("")
                If childColumn IsNot Nothing Then
                    childCell = childRow.Cells.Item(childColumn.Key)
                    ' Only cells with Valid status are read, so the cast to ReferenceValueList is
                    ' only applied to valid values.
                    If childCell.Status = CellStatus.Valid Then
                        childRowCellValueList.Merge(DirectCast(childCell.Value, ReferenceValueList))
                    End If
                End If
            End If
        Next
        Return childRowCellValueList
    End Function

    ''' <summary>
    ''' Adds or reuses a string name column on tables that match either of two inheritance
    ''' hierarchies or one identity, and fills every row.
    ''' </summary>
    Private Sub AddTableNameColumns(dataModel As Model)
        Dim nameIdentity As SemanticIdentity
        Dim elementClassification As SemanticClassification
        Dim nameColumn As ColumnBase

        elementClassification = Libraries.DC.Classifications.GetClassificationIdentity("", dataModel)
        nameIdentity = Libraries.DC.Identities.GetIdentity("", dataModel)

        ' Metadata is set on the identity before any column is created from it.
        DirectCast(nameIdentity, IdentityBase).Metadata.SetItem("")

        For Each currentTable As Table In dataModel.Tables
            If currentTable.Classifications.Contains(Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("")) OrElse
               currentTable.Classifications.Contains(Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("")) OrElse
               currentTable.Identities.Contains("") Then

                ' Reusing an existing column keeps a repeated run from adding a second name column
                ' to the same table.
                If Not currentTable.Columns.Contains("") Then
                    nameColumn = currentTable.Columns.Add(nameIdentity, ColumnType.String)
                    nameColumn.Classifications.Add(elementClassification)
                Else
                    nameColumn = currentTable.Columns("")
                End If

                For Each currentRow As Row In currentTable.Rows
                    ' Every row of a table receives the same value, derived only from the table
                    ' name.
                    currentRow.Cells.Add(nameColumn.Key, Libraries.IFC2x3.Identities.GetPlainName(currentTable.Name, True))
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works in two passes: ProcessGroups fills groupList with groups keyed by reference and
    ''' groupVerschachtelungList with child-to-parent reference pairs, then the final loop sets
    ''' ParentGroup on each group.
    ''' </summary>
    Private Sub BuildRowGroups(dataModel As Model)
        Dim beamLayerSetTable As Table
        Dim beamLayerTable As Table
        Dim beamFrameTable As Table
        Dim beamOpeningTable As Table
        Dim ReferenceReferenceTable As Table

        'input for group Tree
        Dim groupList As Dictionary(Of ReferenceValue, RowGroupBase)
        Dim groupVerschachtelungList As Dictionary(Of ReferenceValue, ReferenceValue)
        Dim groupItem1 As RowGroupBase
        Dim groupItem2 As RowGroupBase

        ' Kept in fields so the keys remain available after this method returns.
        _propertyEnumerationKey = dataModel.Cube.Classifications.Item(
            Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("propertyenumeration")).Key
        _layerSetEnumKey = dataModel.Cube.Classifications.Item(
            Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("layersetenum")).Key

        'Select Tabellen
        Dim elementAggregateTable As Table = dataModel.Tables.Item("")
        Dim StepPlaneColumn As ColumnBase = elementAggregateTable.Columns("")
        Dim SweepAreaColumn As ColumnBase = elementAggregateTable.Columns("")

        sH1O6xfRKB = dataModel.Tables.Item("")
        beamLayerSetTable = dataModel.Tables.Item("")
        beamLayerTable = dataModel.Tables.Item("")
        beamFrameTable = dataModel.Tables.Item("")
        beamOpeningTable = dataModel.Tables.Item("")
        ReferenceReferenceTable = dataModel.Tables.Item("")

        ' Group category classifications are registered before any table is processed into groups.
        Libraries.DC.Classifications.AddGroupCategoryClassification(dataModel)
        Libraries.IFC2x3.Classifications.AddToGroupCategoryClassification(dataModel)

        groupList = New Dictionary(Of ReferenceValue, RowGroupBase)
        groupVerschachtelungList = New Dictionary(Of ReferenceValue, ReferenceValue)

        ' All six calls share the two dictionaries, so a pair recorded for one table can point at
        ' a group that was created from another table.
        ProcessGroups(sH1O6xfRKB, dataModel.Cube.Classifications.Item(""), False, False, groupList, groupVerschachtelungList)
        ProcessGroups(beamLayerSetTable, dataModel.Cube.Classifications.Item(""), False, False, groupList, groupVerschachtelungList)
        ' The Boolean flags differ per table and decide how ProcessGroups treats each one.
        ProcessGroups(beamLayerTable, dataModel.Cube.Classifications.Item(""), False, True, groupList, groupVerschachtelungList)
        ProcessGroups(beamFrameTable, dataModel.Cube.Classifications.Item(""), True, False, groupList, groupVerschachtelungList)
        ProcessGroups(beamOpeningTable, dataModel.Cube.Classifications.Item(""), True, False, groupList, groupVerschachtelungList)
        ProcessGroups(ReferenceReferenceTable, dataModel.Cube.Classifications.Item(""), False, False, groupList, groupVerschachtelungList)

        ' Linking waits until every table has been processed, so parents created in a later call
        ' are already present. Each lookup uses the dictionary indexer, which throws
        ' KeyNotFoundException if either reference in a pair has no registered group.
        For Each groupItem0 As KeyValuePair(Of ReferenceValue, ReferenceValue) In groupVerschachtelungList
            groupItem1 = groupList(groupItem0.Key)
            groupItem2 = groupList(groupItem0.Value)
            groupItem1.ParentGroup = groupItem2
        Next
    End Sub

End Class
