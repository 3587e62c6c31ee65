' Turns the filtered-in, classified groups of the model view into IFC group instances, then links
' them to their members, their layers and their parent groups. ExportGroups sorts each group into
' one of nine kinds by testing its classification against a fixed sequence of named
' classifications through IsClassifiedAs. It then hands the group to ExportRowGroupToIfc with a
' per-kind entity name and flag pair. Groups where none of the rows has an entry in _instanceIds
' are skipped through HasKeyedRows. Member and layer relations are built per kind only after every
' group instance exists, and nesting links come last because they look up child instances in the
' completed map.
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex

Namespace IfcExport
Partial Friend NotInheritable Class IfcExporter

#Region "Fields"
#End Region

#Region "Groups"
    Friend Sub ExportGroups()
        ' Holds one dictionary per kind, keyed 0 to 8 and filled from view groups, so the member
        ' and layer passes can treat each kind's groups together.
        Dim groupsByKind As New Dictionary(Of Integer, Dictionary(Of RowViewGroup, Long))()
        ' Maps each exported model group to its IFC instance; the nesting pass uses this map for
        ' both parent and child lookups.
        Dim groupInstances As New Dictionary(Of RowGroupBase, Long)()
        ' Passed to every ExportRowGroupToIfc call; the nesting pass reuses any aggregate found
        ' here for a parent instead of creating a new relation.
        Dim groupAggregates As New Dictionary(Of RowGroupBase, Long)()
        For kind As Integer = 0 To 8
            groupsByKind.Add(kind, New Dictionary(Of RowViewGroup, Long)())
        Next

        For Each viewGroup As RowViewGroup In _modelView.FilteredInGroups
            Dim groupInstance As Long = 0L
            Dim modelGroup As RowGroupBase = viewGroup.ModelGroup
            ' An unclassified group cannot match any kind, so it is dropped before its rows are
            ' examined.
            If Not modelGroup.HasClassification Then Continue For

            Dim groupRows As New RowCollection(modelGroup.Rows)
            ' Skips groups where no row already has an exported instance, so no group is written
            ' without members to relate.
            If groupRows Is Nothing OrElse Not HasKeyedRows(groupRows) Then Continue For

            Dim metadata As MetadataReadonlyCollection = modelGroup.Classification.GetInheritedMetadata()

            ' The branches are tested in order and the first match wins. Because IsClassifiedAs
            ' also accepts descendants, a classification under two of the named ones lands in the
            ' earlier branch. A group that matches no branch gets no instance.
            If IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26134)) Then
                ' Both the group's local rows and its full row set are handed over, together with
                ' the inherited metadata and the flags for this kind.
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26170), False, metadata, False, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                ' Dictionary.Add throws if the same model group is reached through two view
                ' groups.
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(0).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26190)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26226), False, metadata, False, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(1).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26246)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26312), True, metadata, False, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(2).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26356)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26400), False, metadata, True, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(3).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26428)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26466), True, metadata, False, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(4).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26488)) Then
                ' For this kind, the entity name and the first flag depend on _ifcVersion. For any
                ' other version value, groupInstance stays 0 and that 0 is still recorded below.
                If _ifcVersion = IfcVersion.IFC2x3 Then
                    groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26522), False, metadata, False, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                ElseIf _ifcVersion = IfcVersion.IFC4 Then
                    groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26540), True, metadata, False, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                End If
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(5).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26558)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26612), True, metadata, True, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(6).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26650)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26712), True, metadata, True, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(7).Add(viewGroup, groupInstance)
            ElseIf IsClassifiedAs(modelGroup, StringLookup.StringTable.GetString(26758)) Then
                groupInstance = ExportRowGroupToIfc(modelGroup, StringLookup.StringTable.GetString(26822), True, metadata, True, New RowCollection(modelGroup.LocalRows), groupRows, groupAggregates)
                groupInstances.Add(modelGroup, groupInstance)
                groupsByKind(8).Add(viewGroup, groupInstance)
            End If
        Next

        ' Runs after the loop above, so every group instance exists before any member relation
        ' refers to it.
        For Each kindGroups As Dictionary(Of RowViewGroup, Long) In groupsByKind.Values
            ExportGroupMembers(kindGroups)
        Next

        For Each kindGroups As Dictionary(Of RowViewGroup, Long) In groupsByKind.Values
            ' Layer assignments are made in a separate pass, after all kinds have had their
            ' members exported.
            createLayerAssignments(kindGroups)
        Next

        ' Link nested groups to their parent groups
        For Each viewGroup As RowViewGroup In _modelView.FilteredInGroups
            Dim parentGroup As RowGroupBase = viewGroup.ModelGroup
            Dim parentInstance As Long = 0L
            ' Only parents that were exported in the first pass and that have at least one child
            ' group are considered.
            If groupInstances.TryGetValue(parentGroup, parentInstance) AndAlso parentGroup.HasChildGroups AndAlso parentGroup.ChildGroups.Count > 0 Then
                ' Pre-scans the children so that a relation is created only when at least one
                ' child actually has an instance.
                Dim hasExportedChild As Boolean = False
                For Each childGroup As RowGroupBase In parentGroup.ChildGroups
                    If groupInstances.ContainsKey(childGroup) Then
                        hasExportedChild = True
                        Exit For
                    End If
                Next

                If hasExportedChild Then
                    Dim relatedObjectsAggr As Long
                    ' If the parent already has an aggregate in groupAggregates, children are
                    ' appended to it. Otherwise a new relation is built with its own global id,
                    ' its related-objects aggregate and the parent set as the relating instance.
                    If Not groupAggregates.TryGetValue(parentGroup, relatedObjectsAggr) Then
                        Dim relationInstance As Long = 0L
                        relationInstance = IfcEngine.sdaiCreateInstanceBN(_modelHandle, StringLookup.StringTable.GetString(26870))
                        AssignGlobalId(relationInstance)
                        relatedObjectsAggr = IfcEngine.sdaiCreateAggrBN(relationInstance, StringLookup.StringTable.GetString(26914))
                        IfcEngine.sdaiPutAttrBN(relationInstance, StringLookup.StringTable.GetString(26946), IfcEngine.sdaiINSTANCE, parentInstance)
                    End If

                    ' Appends only children that were exported; unexported children are skipped
                    ' without error.
                    For Each childGroup As RowGroupBase In parentGroup.ChildGroups
                        Dim childInstance As Long = 0L
                        If groupInstances.TryGetValue(childGroup, childInstance) Then
                            IfcEngine.sdaiAppend(relatedObjectsAggr, IfcEngine.sdaiINSTANCE, childInstance)
                        End If
                    Next
                End If
            End If
        Next
    End Sub
#End Region

#Region "Utilities"

    ''' <summary>
    ''' Returns True when the group's classification is the named one or descends from it. For
    ''' example, a group classified under a subclassification of the named one still matches.
    ''' </summary>
    Private Function IsClassifiedAs(modelGroup As RowGroupBase, classificationName As String) As Boolean
        ' An unknown name yields Nothing here, which makes the test False rather than an error.
        Dim classification As ClassificationBase = _model.Cube.Classifications(classificationName)
        If classification Is Nothing Then
            Return False
        End If
        If Not modelGroup.HasClassification Then
            Return False
        End If
        If modelGroup.Classification = classification Then
            Return True
        End If
        If modelGroup.Classification.IsDescendantOf(classification) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stops at the first row whose key is already in _instanceIds. An empty sequence, or one with
    ''' no known keys, returns False.
    ''' </summary>
    Private Function HasKeyedRows(rows As IEnumerable(Of DataModel.Row)) As Boolean
        For Each row As DataModel.Row In rows
            If _instanceIds.ContainsKey(row.KeyValue) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
End Namespace
