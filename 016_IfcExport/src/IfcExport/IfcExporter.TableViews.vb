Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.Application
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter
    '' <summary>
    '' Extracts ifcClassificationReference entities from the DataModel-side Cube.
    '' </summary>

    Friend Sub ExportTableView(tableView As TableView)
        Dim classificationColumns As Dictionary(Of String, List(Of ColumnView))
        Dim groupRows As ChainedBigDictionary(Of CellGroups.CellGroup, List(Of ReferenceValue))
        Dim itemInstances As ChainedBigDictionary(Of CellItems.CellItem, Int64)

        '' nothing to return.
        If (StringLookup.StringTable.IsSkipped(164) = True) Then Return

        Dim identity As IdentityBase = Nothing
        Dim groupKey As String
        Dim column As ColumnView

        '' (1) Preprocessing
        classificationColumns = New Dictionary(Of String, List(Of ColumnView))()
        ' Starting capacities only. The dictionaries grow past them as needed.
        groupRows = New ChainedBigDictionary(Of CellGroups.CellGroup, List(Of ReferenceValue))(1000)
        itemInstances = New ChainedBigDictionary(Of CellItems.CellItem, Int64)(200)

        '' (1) create a list of all referenced ClassificationReferences.
        '' (1.1) create the groups.
        For Each column In tableView.InScopeColumns
            If (HasColumnClassification(column) = True) Then
                If (TryGetViewColumnIdentity(column, identity) = True) Then
                    If (identity.Metadata.Contains(StringLookup.StringTable.GetString(22114)) = True) Then
                        ' Only columns whose metadata value matches this single case are grouped.
                        ' Every other value falls through and the column is ignored.
                        Select Case identity.Metadata(StringLookup.StringTable.GetString(22130)).Value
                            Case StringLookup.StringTable.GetString(22146)
                                ' Columns that carry this metadata entry are left out of this
                                ' pass.
                                If (identity.Metadata.Contains(StringLookup.StringTable.GetString(22180)) = False) Then
                                    groupKey = identity.Metadata(StringLookup.StringTable.GetString(22208)).Value
                                    If (classificationColumns.ContainsKey(groupKey) = True) Then
                                        classificationColumns(groupKey).Add(column)
                                    Else
                                        Dim columnList As New List(Of ColumnView)
                                        columnList.Add(column)
                                        classificationColumns.Add(groupKey, columnList)
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        Next


        '' (1.2) search all groups and create two separate cube dictionaries
        '' (1.2.a) declare and remember the group dictionaries and the quantity arrays.
        Dim row As RowView
        Dim identitySet As IdentitySet
        Dim groupName As String
        For Each row In tableView.InScopeRows
            ' Rows with no exported instance are skipped, because there is no element to link a
            ' classification to.
            If (Me._instanceIds.ContainsKey(row.KeyValue) = True) Then

                '' ---------------------------------------------------------
                '' Get the related SpaceGuid:
                '' this code is now using the purely in-sync references 
                '' from the rows to the StructureElement. Though that
                '' information is in theory already in the Dictionary 
                '' structure it is not always available and can
                '' also have a poor performance. Hence this is now
                '' supposed to be a much faster approach.
                identitySet = Nothing
                ' When locked, identitySet stays Nothing. Every valid classified cell is then
                ' treated as belonging directly to the row, and nothing is skipped as covered by
                ' the owner.
                If (Me.IsLocked = False) Then
                    Me._rowStates.TryGetValue(row, identitySet)
                End If

                '' ---------------------------------------------------------
                '' Get available Classifications and create _ifcClsification_ rows.
                For Each groupName In classificationColumns.Keys
                    If (classificationColumns(groupName).Count > 0) Then
                        ' A new group is built for every row and group name. Rows only merge
                        ' through the hash comparison below.
                        Dim group As New CellGroups.CellGroup(groupName)
                        Dim sourceId As String = String.Empty
                        Dim referenceId As String = String.Empty
                        For Each memberColumn As ColumnView In classificationColumns(groupName)
                            If (row.Cells(memberColumn.Key).Status = CellStatus.Valid) Then
                                ' A column whose identity is already in the row's identity set
                                ' comes through the owner. It is discarded here, so the same
                                ' classification is not linked twice.
                                If (TryGetViewColumnIdentity(memberColumn, identity) = True) Then

                                    ''
                                    '' We have found a Classification Source (but it is not a specific item).
                                    ''
                                    '' We ignore all columns that hold classification references
                                    '' that come through properties OR definitions
                                    ''
                                    If (identitySet Is Nothing) OrElse (identitySet.Identities.ContainsKey(identity) = False) Then
                                        '' with no owner it is always the direct owner.
                                        '' using the identification (for the moment) instead
                                        '' of the name. Even if this might break in future
                                        '' when a certain classification refers to different
                                        '' Classification Libraries.
                                        sourceId = identity.Metadata(StringLookup.StringTable.GetString(22250)).Value
                                        '' add an entry into the classificaiton reference table
                                        referenceId = identity.Metadata(StringLookup.StringTable.GetString(22278)).Value
                                        Dim item As New CellItems.CellItem(row.Cells(memberColumn.Key), sourceId, referenceId)
                                        ' Items are deduplicated by cell, sourceId and
                                        ' referenceId, so the same item across many rows creates
                                        ' one instance. On failure the item is not stored, so a
                                        ' later row with the same item tries again and warns
                                        ' again.
                                        If (itemInstances.ContainsKey(item) = False) Then
                                            Dim instanceId As Int64
                                            If (TryCreateQuantityInstance(item, instanceId) = True) Then
                                                itemInstances.Add(item, instanceId)
                                            Else
                                                ReportWarning(StringLookup.StringTable.GetString(22306))
                                            End If
                                        End If
                                        '' add the entry into the group dictionary
                                        group.AddEntry(item)
                                    End If
                                    '' else discard our find.
                                End If
                            End If
                        Next memberColumn
                        ' UpdateHash runs after the last AddEntry and before the group is used as
                        ' a dictionary key. Rows whose groups hold the same entries therefore
                        ' share one list, and so share one relationship later.
                        If (group.HasEntries() = True) Then
                            group.UpdateHash()
                            '' We did only add the row if there are any
                            '' valid classifications defined.
                            If (groupRows.ContainsKey(group) = False) Then
                                Dim references As New List(Of ReferenceValue)()
                                references.Add(row.Reference)
                                groupRows.Add(group, references)
                            Else
                                groupRows(group).Add(row.Reference)
                            End If
                        End If
                    End If
                Next groupName

            End If
        Next row


        '' (4) Commit the instances into the relationship cubes.
        For Each entryGroup As CellGroups.CellGroup In groupRows.Keys
            '' pass the relevant information to the Fill procedure to extract the 
            '' data from the DataModel::Row items. 
            WriteQuantityGroup(entryGroup, groupRows(entryGroup), itemInstances)
        Next

        '' (n) clean up.
        classificationColumns.Clear()
        ' The dictionaries are emptied and released here because they can hold one entry per row
        ' and per distinct item.
        groupRows.Clear()
        itemInstances.Clear()
        classificationColumns = Nothing
        groupRows = Nothing
        itemInstances = Nothing

        '' <---
        Return
    End Sub

#Region "   Instancing"
    ''' <summary>
    ''' Returns True only when the item has a cell and the engine returned a non-zero handle. On
    ''' False, instanceId is left unchanged.
    ''' </summary>
    Friend Function TryCreateQuantityInstance(item As CellItems.CellItem, ByRef instanceId As Int64) As Boolean
        '' --->
        Dim attributeName As String
        Dim instance As Int64

        If (item.HasCell() = True) Then

            '' --------------------
            '' Each IfcClassificationReference represents a distinct resource.
            '' --------------------
            attributeName = DirectCast(GetValueHolderValue(item), String)

            ' The entity type is taken from the item, so items of different units create different
            ' IFC entities.
            instance = IfcEngine.sdaiCreateInstanceBN(Me._modelHandle, item.Unit())

            '' set a specific name for this entitiy which helps to identify them
            '' in the resourcefile 
            PutStringAttribute(instance, StringLookup.StringTable.GetString(22376), item.Label())

            Dim measure As Double = ConvertCellMeasure(item.Cell())
            ' For sdaiREAL the engine reads the value through an address, so the measure is passed
            ' by its address rather than by value.
            IfcEngine.sdaiPutAttrBN(instance, attributeName, IfcEngine.sdaiREAL, GetPinnedAddress(measure))
            If (instance <> 0) Then instanceId = instance : Return True
        End If
        '' <---
        Return False
    End Function
#End Region

#Region "   Exstracting Classifications from the IfcDefinition"
    ''' <summary>
    ''' Creates one relationship and one classification reference per group. Both point to the same
    ''' owner handle.
    ''' </summary>
    Friend Sub WriteQuantityGroup(group As CellGroups.CellGroup, rows As List(Of ReferenceValue), quantityInstancies As ChainedBigDictionary(Of CellItems.CellItem, Int64))
        '' --->
        '' nothing to return.
        If (StringLookup.StringTable.IsSkipped(168) = True) Then Return

        '' The Relationship points to the Quantity Instancies
        Dim referenceList As Int64,
            objectList As Int64,
            referenceInstance As Int64,
            relationInstance As Int64

        '' create the relevant instances information.
        relationInstance = IfcEngine.sdaiCreateInstanceBN(Me._modelHandle, StringLookup.StringTable.GetString(22388))
        AssignGlobalId(relationInstance)
        '' Each IfcRelAssociatesClassification represents a group of ReferenceValues for the actual
        '' version that are assigned to the Definition Object

        '' ---------------------------------------------------------
        '' This is for the classification reference isntances.
        referenceInstance = IfcEngine.sdaiCreateInstanceBN(Me._modelHandle, StringLookup.StringTable.GetString(22442))
        AssignGlobalId(referenceInstance)
        '' additionally the related classification entry is assigned as name.
        PutStringAttribute(referenceInstance, StringLookup.StringTable.GetString(22482), group.Name())
        ' The reference and the relationship below both use _ownerHandle, so every group written
        ' by this exporter shares one owner.
        IfcEngine.sdaiPutAttrBN(referenceInstance, StringLookup.StringTable.GetString(22494), IfcEngine.sdaiINSTANCE, Me._ownerHandle)
        '' this is the array of classification references of the anchor classification
        referenceList = IfcEngine.sdaiCreateAggrBN(referenceInstance, StringLookup.StringTable.GetString(22522))
        '' add from the definition all classifications information until the top parent.
        For Each item As CellItems.CellItem In group.Entries
            ' Entries with no created instance are reported and left out. The reference list then
            ' holds fewer items than the group.
            If (quantityInstancies.ContainsKey(item) = True) Then
                IfcEngine.sdaiAppend(referenceList, IfcEngine.sdaiINSTANCE, quantityInstancies(item))
            Else
                ReportWarning(StringLookup.StringTable.GetString(22546))
            End If
        Next item
        '' ---------------------------------------------------------

        IfcEngine.sdaiPutAttrBN(relationInstance, StringLookup.StringTable.GetString(22644), IfcEngine.sdaiINSTANCE, Me._ownerHandle)
        objectList = IfcEngine.sdaiCreateAggrBN(relationInstance, StringLookup.StringTable.GetString(22672))
        Dim reference As ReferenceValue
        For Each reference In rows
            ' Rows whose key is no longer in _instanceIds are silently omitted. If none remain,
            ' the relationship is written with an empty object list.
            If (Me._instanceIds.ContainsKey(reference.RowKey.Value) = True) Then
                IfcEngine.sdaiAppend(objectList, IfcEngine.sdaiINSTANCE, Me._instanceIds(reference.RowKey.Value))
            End If
        Next reference

        '' Create a link to the ClassificationReference...
        IfcEngine.sdaiPutAttrBN(relationInstance, StringLookup.StringTable.GetString(22704), IfcEngine.sdaiINSTANCE, referenceInstance)

        '' <---
        Return
    End Sub

#End Region

#Region "   Exstracting Classifications from the IfcPropertyValue"
    ''' <summary>
    ''' Second pass. It groups rows by the text of their classification reference instead of by cell
    ''' items. One instance is created per distinct text.
    ''' </summary>
    Friend Sub ExportGroupedTable(tableView As TableView)
        '' --->
        '' nothing to return.
        If (StringLookup.StringTable.IsSkipped(172) = True) Then Return

        '' (1) Preprocessing
        Dim identity As IdentityBase = Nothing,
            classificationColumns As Dictionary(Of String, List(Of ColumnView)),
            groupInstances As Dictionary(Of ReferenceGroups.ReferenceGroup, Int64),
            groupRows As Dictionary(Of ReferenceGroups.ReferenceGroup, List(Of ReferenceValue)),
            groupKey As String
        Dim referencedRow As Row = Nothing

        groupRows = New Dictionary(Of ReferenceGroups.ReferenceGroup, List(Of ReferenceValue))()
        classificationColumns = New Dictionary(Of String, List(Of ColumnView))()
        groupInstances = New Dictionary(Of ReferenceGroups.ReferenceGroup, Int64)()

        '' (1) create a list of all referenced ClassificationReferences.
        '' (1.1) create the groups.
        Dim column As ColumnView
        ' Grouping follows the same metadata checks as ExportTableView. The difference is that
        ' owner-based columns are kept under a prefixed key instead of being dropped.
        For Each column In tableView.InScopeColumns
            If (HasColumnClassification(column) = True) Then
                If (TryGetViewColumnIdentity(column, identity) = True) Then
                    If (identity.Metadata.Contains(StringLookup.StringTable.GetString(22760)) = True) Then
                        Select Case identity.Metadata(StringLookup.StringTable.GetString(22776)).Value
                            Case StringLookup.StringTable.GetString(22792)
                                '' we add the group of onwer and classification reference at once.
                                If (identity.Metadata.Contains(StringLookup.StringTable.GetString(22812)) = True) Then
                                    ' The prefix keeps owner-based group keys apart from
                                    ' simple-reference keys that have the same metadata value.
                                    groupKey = StringLookup.StringTable.GetString(22836) + identity.Metadata(StringLookup.StringTable.GetString(22850)).Value
                                Else
                                    '' simple references
                                    groupKey = identity.Metadata(StringLookup.StringTable.GetString(22888)).Value
                                End If
                                If (classificationColumns.ContainsKey(groupKey) = True) Then
                                    classificationColumns(groupKey).Add(column)
                                Else
                                    Dim columnList As New List(Of ColumnView)
                                    columnList.Add(column)
                                    classificationColumns.Add(groupKey, columnList)
                                End If
                        End Select
                    End If
                End If
            End If
        Next

        '' (1.2) search all groups and create ReferenceValues per group from all
        ''       IfcValue items that can be assigned for un-indexed names.
        Dim row As RowView
        Dim isReferenced, found As Boolean
        Dim groupName, referenceText As String
        Dim group As ReferenceGroups.ReferenceGroup
        Dim references As List(Of ReferenceValue)
        For Each row In tableView.InScopeRows
            ' If the row points to another row through this reference, classifications are
            ' attached to that row's instance. The row is skipped when the row it resolves to was
            ' not exported.
            If (row.ModelRow.Helper.TryGetReferencedRow(StringLookup.StringTable.GetString(22926), referencedRow) = True) Then
                If (Me._instanceIds.ContainsKey(referencedRow.KeyValue) = False) Then
                    Continue For
                End If
                isReferenced = True
            Else
                If (Me._instanceIds.ContainsKey(row.KeyValue) = False) Then
                    Continue For
                End If
                isReferenced = False
            End If

            For Each groupName In classificationColumns.Keys
                If (classificationColumns(groupName).Count > 0) Then
                    referenceText = String.Empty
                    found = False
                    ' If several columns of one group give a string, the last one read decides
                    ' referenceText and so the group.
                    For Each column In classificationColumns(groupName)
                        If (TryGetViewColumnIdentity(column, identity) = True) Then
                            If (identity.Metadata.Contains(StringLookup.StringTable.GetString(22958)) = True) Then
                                If (row.Cells(column.Key).Status = CellStatus.Valid) Then
                                    Select Case identity.Metadata(StringLookup.StringTable.GetString(22996)).Value
                                        Case StringLookup.StringTable.GetString(23034)
                                            '' This column adds a text-based classificationreference.
                                            If (row.ModelRow.Helper.TryGetString(column.ModelColumn, referenceText) = True) Then found = True
                                    End Select
                                End If
                            End If
                        End If
                    Next column
                    If (found = True) Then
                        ' Groups are keyed by text alone. The same text found under different
                        ' group names shares one instance and one row list.
                        group = New ReferenceGroups.ReferenceGroup(referenceText)
                        '' create the instance only once.
                        If (groupInstances.ContainsKey(group) = False) Then
                            Dim instanceId As Int64
                            ' On failure a warning is reported but the row is still collected
                            ' below. A later row with the same text tries the creation again.
                            If (TryCreateInstance(group, instanceId) = True) Then
                                groupInstances.Add(group, instanceId)
                            Else
                                ReportWarning(StringLookup.StringTable.GetString(23046))
                            End If
                        End If
                        '' but we need all indizies per classification reference.
                        If (groupRows.ContainsKey(group) = False) Then
                            references = New List(Of ReferenceValue)()
                            If (isReferenced = True) Then
                                references.Add(referencedRow.Reference)
                            Else
                                references.Add(row.Reference)
                            End If
                            groupRows.Add(group, references)
                        Else
                            If (isReferenced = True) Then
                                groupRows(group).Add(referencedRow.Reference)
                            Else
                                groupRows(group).Add(row.Reference)
                            End If
                        End If
                    End If
                End If
            Next groupName
        Next

        '' (4) Commit the instances into the relationship cubes.
        For Each group In groupInstances.Keys
            '' pass the relevant information to the Fill procedure to extract the 
            '' data from the DataModel::Row items. 
            AssignRowInstances(group, groupRows(group), groupInstances)
        Next

        '' <---
        Return
    End Sub


#End Region

End Class
End Namespace
