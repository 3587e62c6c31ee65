' Turns geometry items into 3D and 2D actors inside the shared reference geometry, reusing
' existing nodes where it can. TryAddBranchActor either points a new actor at an identical branch
' that already exists, moving row keys and appearances onto that branch's leaves, or attaches the
' new branch and caches it for later reuse. CreateMappedItemActor and its 2D counterpart look up
' cached mapped-item nodes by key and wrap them in new actors, adding a group node when the
' mapping transformation differs. The static caches and geometry fields are shared by every call.
' CreateMappedItemActor finds a cached entry only after TryAddBranchActor has stored one under the
' same mapped-item key.
Imports GeometryPipeline
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
Imports System.Collections.Concurrent
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports GeometryItems
Imports ShapeCollections
Imports Contexts
Namespace GeometryPipeline

Partial Friend Class GeometryCubifier


    ''' <summary>
    ''' Keyed by mapped-item key. For 3D, entries are added only by TryAddBranchActor and read by
    ''' both CreateMappedItemActor methods; TryAdd keeps the first entry stored for a key.
    ''' </summary>
    Private Shared MappedItemCache As ConcurrentDictionary(Of Long, MappedItemInfo)
    ''' <summary>
    ''' Maps a branch KeyValue to the appearance override recorded when that branch was first
    ''' attached. Later branches with the same key never replace it.
    ''' </summary>
    Private Shared AppearanceOverrideCache As ConcurrentDictionary(Of Long, Appearance3DNodeOverride)
    ''' <summary>
    ''' Added to the mapped-item key to form the row key that CreateMappedItemActor passes to
    ''' SetRowMapping.
    ''' </summary>
    Private Shared ExportFlags2 As Long
    ''' <summary>
    ''' Target geometry containers that every method here dereferences, so they must be assigned
    ''' before any call.
    ''' </summary>
    Private Shared Geometry3D As ReferenceGeometry3D, Geometry2D As ReferenceGeometry2D

    ''' <summary>
    ''' Returns False only for a null or empty branch, leaving actor unset. Otherwise it creates an
    ''' actor, assigns it to actor and returns True.
    ''' </summary>
    Private Shared Function TryAddBranchActor(item As GeometryItem, appearances As Dictionary(Of Geometry3DNodeKey, Appearance3D),
                                              nodeOverride As Appearance3DNodeOverride, branch As Geometry3DBranchNode, replaceOverride As Boolean,
                                              ByRef actor As Actor3D) As Boolean

        Dim result As Boolean
        Dim identicalNode As Geometry3DNodeBase = Nothing


        If branch Is Nothing OrElse branch.Count = 0 Then
            result = False
            Return result
        End If
        ' The hash is refreshed before the lookup so the identical-node search compares the
        ' branch's current content.
        branch.UpdateIsIdenticalHash()

        ' When an identical branch already exists, the new actor shares it and the new branch is
        ' not attached to the geometry at all.
        If Geometry3D.Nodes.TryGetIdenticalNode(branch, identicalNode) AndAlso
           TypeOf identicalNode Is Geometry3DBranchNode Then
            actor = Geometry3D.Actors.CreateActor()
            DirectCast(actor.TopNode, Geometry3DBranchNode).AddChildNode(identicalNode)
            ' Bounds and transformation go on the actor's own top node, so one shared child can be
            ' placed differently by each actor.
            DirectCast(actor.TopNode, Geometry3DBranchNode).AABBTransformed = item.GetAABBTransformed()
            DirectCast(actor.TopNode, Geometry3DBranchNode).AABBRotated = item.GetAABBRotated()
            DirectCast(actor.TopNode, Geometry3DBranchNode).Transformation = item.GetTransformation().Get()
            Dim cachedOverride As Appearance3DNodeOverride = Nothing
            Dim rowMap As GeometryNodeToRowMap = Nothing

            ' Row keys and overrides are remapped only when an override was cached for the shared
            ' node. Otherwise the actor shares it and nothing else changes.
            If AppearanceOverrideCache.TryGetValue(identicalNode.KeyValue, cachedOverride) Then
                If replaceOverride Then
                    nodeOverride.Clear()
                    nodeOverride.CopyFrom(cachedOverride)
                    rowMap = item.GetRow().GeometryNodeToRowMap
                    If rowMap IsNot Nothing Then

                        ' For each leaf of the shared node, the first identical node in the new
                        ' branch hands its row key over to the leaf, because the new branch's keys
                        ' will not exist in the geometry. For example, node key 12 mapped to row 5
                        ' with matching leaf key 7 leaves 7→5 in the map and drops 12. A node
                        ' without a row key ends the search for that leaf.
                        For Each leaf As Geometry3DLeafNode In identicalNode.GetLeafNodes()
                            For Each node As Geometry3DNodeBase In branch
                                If CType(leaf, Geometry3DNodeBase).IsIdentical(node) Then
                                    Dim rowKey As Integer = 0
                                    If Not rowMap.TryGetRowKeyValue(node.KeyValue, rowKey) Then Exit For
                                    rowMap.AddOrReplace(leaf.Key.Value, rowKey)
                                    rowMap.Remove(node.KeyValue)
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                Else
                    ' Equal overrides take the same path as replaceOverride: the item's override
                    ' becomes a copy of the cached one, and row keys move to the shared leaves.
                    If nodeOverride.Equals(cachedOverride) Then
                        nodeOverride.Clear()
                        nodeOverride.CopyFrom(cachedOverride)
                        rowMap = item.GetRow().GeometryNodeToRowMap
                        If rowMap IsNot Nothing Then

                            For Each leaf As Geometry3DLeafNode In identicalNode.GetLeafNodes()
                                For Each node As Geometry3DNodeBase In branch
                                    If CType(leaf, Geometry3DNodeBase).IsIdentical(node) Then
                                        Dim rowKey As Integer = 0
                                        If Not rowMap.TryGetRowKeyValue(node.KeyValue, rowKey) Then Exit For
                                        rowMap.AddOrReplace(leaf.Key.Value, rowKey)
                                        rowMap.Remove(node.KeyValue)
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    Else
                        ' Overrides differ, so the item keeps its own override and gains entries
                        ' under the shared leaf keys. These are collected first and applied once
                        ' all matching is done.
                        Dim pending As New HashSet(Of Tuple(Of Geometry3DNodeKey, Appearance3D))
                        Dim leafNodes As ObjectModel.ReadOnlyCollection(Of Geometry3DLeafNode) = identicalNode.GetLeafNodes()
                        rowMap = item.GetRow().GeometryNodeToRowMap
                        For Each leaf As Geometry3DLeafNode In leafNodes
                            For Each node As Geometry3DNodeBase In branch
                                If CType(leaf, Geometry3DNodeBase).IsIdentical(node) Then
                                    Dim rowKey As Integer = 0
                                    If rowMap IsNot Nothing AndAlso
                                       rowMap.TryGetRowKeyValue(node.KeyValue, rowKey) Then
                                        rowMap.AddOrReplace(leaf.Key.Value, rowKey)
                                        rowMap.Remove(node.KeyValue)
                                    End If
                                    Dim appearance As Appearance3D = Nothing
                                    ' A matched node with no appearance in the item's override
                                    ' adds nothing, but its row key has already been moved above.
                                    If Not nodeOverride.TryGetValue(node.Key, appearance) Then Exit For
                                    pending.Add(New Tuple(Of Geometry3DNodeKey, Appearance3D)(CType(leaf, Geometry3DNodeBase).Key, appearance))
                                    Exit For
                                End If
                            Next
                        Next
                        If pending.Count > 0 Then
                            For Each entry As Tuple(Of Geometry3DNodeKey, Appearance3D) In pending
                                nodeOverride.AddOrReplace(entry.Item1, entry.Item2)
                            Next
                        End If
                    End If
                End If

            End If
        Else
            ' No identical branch exists, so this branch is attached and becomes the candidate
            ' that later identical branches will share.
            actor = Geometry3D.Actors.CreateActor()
            DirectCast(actor.TopNode, Geometry3DBranchNode).AddChildNode(branch)
            DirectCast(actor.TopNode, Geometry3DBranchNode).AABBTransformed = item.GetAABBTransformed()
            DirectCast(actor.TopNode, Geometry3DBranchNode).AABBRotated = item.GetAABBRotated()
            DirectCast(actor.TopNode, Geometry3DBranchNode).Transformation = item.GetTransformation().Get()
            ' Caching the branch with its row lets later instances of the same mapped item go
            ' through CreateMappedItemActor instead of being rebuilt.
            If item.IsMappedItem() Then
                Dim mappedItem As New MappedItemInfo(branch, item.GetRow())
                MappedItemCache.TryAdd(item.GetMappedItemKey(), mappedItem)
            End If
            If Not AppearanceOverrideCache.ContainsKey(branch.KeyValue) Then
                AppearanceOverrideCache.TryAdd(branch.KeyValue, nodeOverride)
            End If
        End If
        result = True
        Return result
    End Function

    ''' <summary>
    ''' Passes each of the item's actor nodes to AddGeometry3DLeaf with the same branch, override,
    ''' flag and appearances, so the leaves accumulate in one branch. It always returns True.
    ''' </summary>
    Private Shared Function ApplyOverridesToItems(item As GeometryItem, nodeOverride As Appearance3DNodeOverride,
                                                  appearances As Dictionary(Of Geometry3DNodeKey, Appearance3D), branch As Geometry3DBranchNode,
                                                  ByRef replaceOverride As Boolean) As Boolean
        For Each actorNode As ActorNode In item.GetActorNodes()
            AddGeometry3DLeaf(item.GetRow().Model.Cube, item.GetRow(),
                              branch, DirectCast(CObj(actorNode), GeometryContext), nodeOverride,
                              replaceOverride, appearances)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns False when the item is not a mapped item or nothing is cached for its key. Otherwise
    ''' it builds, registers and returns an actor around the cached node.
    ''' </summary>
    Private Shared Function CreateMappedItemActor(item As GeometryItem, nodeOverride As Appearance3DNodeOverride) As Boolean
        If Not item.IsMappedItem() Then
            Return False
        End If

        Dim mappedItem As MappedItemInfo = Nothing
        If Not MappedItemCache.TryGetValue(item.GetMappedItemKey(), mappedItem) Then
            Return False
        End If

        Dim actor As Actor3D = Nothing
        actor = DirectCast(GetActors3D(Geometry3D), Actor3DCollection).CreateActor()

        ' Both transformations null counts as the same, exactly one null as different, and
        ' otherwise the arrays are compared element by element.
        Dim sameTransformation As Boolean = True
        If mappedItem.Node.Transformation Is Nothing Then
            If item.GetMappingTransformation() Is Nothing Then
                sameTransformation = True
            Else
                sameTransformation = False
            End If
        ElseIf item.GetMappingTransformation() Is Nothing Then
            sameTransformation = False
        Else
            Dim nodeMatrix() As Double = mappedItem.Node.Transformation
            Dim itemMatrix() As Double = item.GetMappingTransformation().Get()
            ' The comparison is exact, so values that differ only by rounding count as different
            ' transformations and produce a group node.
            Dim lastIndex As Integer = nodeMatrix.Length - 1
            For i As Integer = 0 To lastIndex
                If nodeMatrix(i) <> itemMatrix(i) Then
                    sameTransformation = False
                    Exit For
                End If
            Next
        End If

        ' The cached node's children are added under a new group that carries the item's mapping
        ' transformation, so the cached node's own transformation is left unchanged.
        If Not sameTransformation Then
            Dim group As New Geometry3DBranchNode(Geometry3D)
            For Each child As Geometry3DNodeBase In mappedItem.Node
                group.AddChildNode(child)
            Next
            If item.GetMappingTransformation() IsNot Nothing Then
                group.Transformation = item.GetMappingTransformation().Get()
            End If
            DirectCast(actor.TopNode, Geometry3DBranchNode).AddChildNode(group)
        Else
            DirectCast(actor.TopNode, Geometry3DBranchNode).AddChildNode(mappedItem.Node)
        End If
        ' The item's placement is set on the top node, outside any mapping group.
        DirectCast(actor.TopNode, Geometry3DBranchNode).Transformation = item.GetTransformation().Get()

        Dim cachedOverride As Appearance3DNodeOverride = Nothing
        ' If no override was recorded for the cached node, cachedOverride stays Nothing.
        AppearanceOverrideCache.TryGetValue(mappedItem.Node.KeyValue, cachedOverride)
        Dim appearance As Appearance3D = Nothing
        ' When a style resolves for this item, every key in the cached override gets that single
        ' appearance in the row's override. The node is then mapped to row key ExportFlags2 +
        ' mapped-item key; for example, 1000 + 42 gives 1042, narrowed to Integer by CInt.
        If ResolveAppearance3D(item.GetRow().Model.Cube, item.GetStyleSource(), appearance) Then
            Dim rowOverride As Appearance3DNodeOverride = item.GetRow().Appearance3DNodeOverride
            For Each key As Geometry3DNodeKey In cachedOverride
                rowOverride.AddOrReplace(key, appearance)
            Next
            SetRowMapping(item.GetRow().GeometryNodeToRowMap, mappedItem.Node.KeyValue,
                          CInt(ExportFlags2 + item.GetMappedItemKey()))
        Else
            ' With no resolved style, the item reuses the cached appearances. The first row's
            ' node-to-row entries are copied into the row returned by ReadNodeValue(item).
            If cachedOverride IsNot Nothing Then
                nodeOverride.CopyFrom(cachedOverride)
            End If
            Dim rowMap As GeometryNodeToRowMap = Nothing
            If mappedItem.FirstRow.TryGetGeometryNodeToRowMap(rowMap) Then
                For Each entry As KeyValuePair(Of Integer, Integer) In rowMap
                    DirectCast(ReadNodeValue(item), Row).GeometryNodeToRowMap.AddOrReplace(entry.Key, entry.Value)
                Next
            End If
        End If

        ' The actor is added to the geometry, and its key is registered on the item's row so that
        ' the row references it.
        Geometry3D.Actors.Add(actor)
        item.GetRow().ReferenceGeometry3D.AddActor(GetActor3DKey(actor))
        Return True
    End Function

    ''' <summary>
    ''' Mirrors the 3D version using the 2D mapped-item key, node and transformations, but with no
    ''' appearance or row-map handling.
    ''' </summary>
    Private Shared Function CreateMappedItemActor2D(item As GeometryItem, nodeOverride As Appearance2DNodeOverride) As Boolean
        If Not item.IsMappedItem2D() Then
            Return False
        End If

        Dim mappedItem As MappedItemInfo = Nothing
        If Not MappedItemCache.TryGetValue(item.GetMappedItemKey2D(), mappedItem) Then
            Return False
        End If

        Dim actor As Actor2D = Nothing
        actor = DirectCast(CreateActor2D(Geometry2D.Actors), Actor2D)

        Dim sameTransformation As Boolean = True
        If mappedItem.Node2D.Transformation Is Nothing Then
            If item.GetMappingTransformation2D() Is Nothing Then
                sameTransformation = True
            Else
                sameTransformation = False
            End If
        ElseIf item.GetMappingTransformation2D() Is Nothing Then
            sameTransformation = False
        Else
            Dim nodeMatrix() As Double = mappedItem.Node2D.Transformation
            Dim itemMatrix() As Double = item.GetMappingTransformation2D().Get()
            Dim lastIndex As Integer = nodeMatrix.Length - 1
            For i As Integer = 0 To lastIndex
                If nodeMatrix(i) <> itemMatrix(i) Then
                    sameTransformation = False
                    Exit For
                End If
            Next
        End If

        If Not sameTransformation Then
            Dim group As New Geometry2DBranchNode(Geometry2D)
            ' Each child of the cached 2D node is enumerated explicitly and added to the new
            ' group.
            Using children As IEnumerator(Of Geometry2DNodeBase) = mappedItem.Node2D.GetEnumerator()
                While AdvanceEnumerator(children)
                    group.AddChildNode(children.Current)
                End While
            End Using
            If item.GetMappingTransformation2D() IsNot Nothing Then
                group.Transformation = item.GetMappingTransformation2D().Get()
            End If
            DirectCast(actor.TopNode, Geometry2DBranchNode).AddChildNode(group)
        Else
            DirectCast(actor.TopNode, Geometry2DBranchNode).AddChildNode(mappedItem.Node2D)
        End If
        ' The top node's transformation comes from GetCurrentNode(item) cast to Matrix4 rather
        ' than from item.GetTransformation.
        DirectCast(actor.TopNode, Geometry2DBranchNode).Transformation = DirectCast(GetCurrentNode(item), Matrix4).Get()
        ' The actor is added to the 2D collection, and its key is recorded on the item's row.
        AddActorToCollection(GetActors2D(Geometry2D), actor)
        item.GetRow().ReferenceGeometry2D.AddActor(actor.Key)
        Return True
    End Function

End Class

End Namespace
