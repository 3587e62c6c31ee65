' Runs a threaded geometry export over model rows, using shared static queues, caches and flags
' that StartExport creates and ReleaseResources clears. StartExport must run before ProcessRow. It
' builds three bounded queues and a countdown signal, starts three long-running tasks, and
' arranges for InputQueue to close when the first task ends and OutputItems when the second ends.
' ProcessRow walks each row's instance tree with CollectNodes to learn which kinds of items it
' holds. It then either puts an item straight into OutputItems or saves the instance tree as byte
' chunks and hands a pending item to a worker task, adding to PendingLoadSignal first.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Security
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Lorrevan.Developer.Core.Math.[Double]
Imports Belritro.Lorrevan.Developer.Core.Modules.IFC4Dravarex

Namespace GeometryPipeline
Partial Friend Class GeometryExporter

    ''' <summary>
    ''' Class codes and attribute keys that CollectNodes, HasAnyGeometry and TryReadItemData compare
    ''' against and read with. StartExport does not assign them, so they must hold their values
    ''' before ProcessRow runs.
    ''' </summary>
    Friend Shared ProductTypeCode, MappedTypeCode, LeafTypeCode, ChildCountKey, ChildrenKey, ChildIdsKey, PropertyCodeBH As Long

    ''' <summary>
    ''' Bounded queues, each holding up to 10000 items, so Add blocks while a queue is full.
    ''' PendingGeometryQueue is closed by CompleteNodeQueue, InputQueue when tasks(0) ends, and
    ''' OutputItems when tasks(1) ends.
    ''' </summary>
    Friend Shared PendingGeometryQueue, InputQueue, OutputItems As BlockingCollection(Of GeometryItems.GeometryItem)

    Private Shared GeometryCacheByModel As Dictionary(Of Long, ConcurrentDictionary(Of SimilarReferenceGeometry, GeometryItems.GeometryItem))()
    Private Shared CoordinateBuffer, ColorBuffer As Double()

    ''' <summary>
    ''' Concurrent lookups, because several tasks run at once. StartExport replaces them with new
    ''' instances on each start, and ReleaseResources clears them and sets them to Nothing.
    ''' </summary>
    Private Shared GeometryKeyByItem As ConcurrentDictionary(Of [Handles].ItemId, Geometry3DItemKey)
    Private Shared ItemKeyByGeometry As ConcurrentDictionary(Of SimilarReferenceGeometry, Geometry3DItemKey)

    ''' <summary>
    ''' Keyed by the value TryReadItemData reads from PropertyCodeBH. CollectNodes only reads it,
    ''' and a miss leaves both mapped flags False, which sends ProcessRow to the chunk path.
    ''' </summary>
    Private Shared MappedItemCache As ConcurrentDictionary(Of Long, MappedItemInfo)
    Private Shared AppearanceOverrideCache As ConcurrentDictionary(Of Long, Appearance3DNodeOverride)
    ''' <summary>
    ''' Copied from the StartExport arguments.
    ''' </summary>
    Private Shared IsSurfaceEnabled, IsMeshEnabled, IsDetailEnabled, IsOptimizationEnabled As Boolean
    Private Shared ExportFlags2 As Long
    Private Shared PolygonCruncher As PolygonCruncherWrapper.MyPolygonCruncher
    Private Shared Geometry3D As ReferenceGeometry3D
    Private Shared Geometry2D As ReferenceGeometry2D
    Private Shared DataTable, PropertyTable As Table
    ''' <summary>
    ''' Starts at 1 in StartExport. ProcessRow adds one for each row it hands to an ExportWorker.
    ''' </summary>
    Friend Shared PendingLoadSignal As Threading.CountdownEvent

    ''' <summary>
    ''' ProcessRow replaces this list before each SaveInstanceTree call, and CopyChunk appends to
    ''' it. The list is then attached to that row's pending item, so each item keeps its own list.
    ''' </summary>
    Private Shared ChunkBuffers As List(Of Byte())

    Private Shared RootNode As GeometryItems.GeometryItem

    ''' <summary>
    ''' Returns the three started tasks, which the caller later passes to ReleaseResources. The
    ''' queues and the signal are created before any task starts, but the flags, caches and buffers
    ''' are assigned afterwards.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Friend Shared Function StartExport(dataModel As Model, _
                                       surfaceEnabled As Boolean, _
                                       detailEnabled As Boolean, _
                                       meshEnabled As Boolean, _
                                       optimizationEnabled As Boolean, _
                                       exportFlags As Long, _
                                       typeFilter As Dictionary(Of Long, Boolean), _
                                       reserved1 As Long, reserved2 As Long, reserved3 As Long) As Task()

        ' The two tables are looked up by resource-string name. ProcessRow compares tables against
        ' them by reference, not by name.
        DataTable = dataModel.Tables(ResourceStrings.StringTable.GetString(2428))
        PropertyTable = dataModel.Tables(ResourceStrings.StringTable.GetString(2464))
        PendingGeometryQueue = New BlockingCollection(Of GeometryItems.GeometryItem)(10000)
        InputQueue = New BlockingCollection(Of GeometryItems.GeometryItem)(10000)
        OutputItems = New BlockingCollection(Of GeometryItems.GeometryItem)(10000)

        ' The count starts at 1, so AddCount calls in ProcessRow succeed until something signals
        ' it down to zero.
        PendingLoadSignal = New Threading.CountdownEvent(1)
        Dim tasks As Task() = New Task(2) {}

        tasks(0) = Task.Factory.StartNew(AddressOf ProcessPendingItems, TaskCreationOptions.LongRunning)

        tasks(1) = Task.Factory.StartNew(AddressOf OptimizePolygons, TaskCreationOptions.LongRunning)

        tasks(2) = Task.Factory.StartNew(AddressOf ExportCallbacks.ResetState, TaskCreationOptions.LongRunning)

        ' ContinueWith with no options runs whether the task finished, faulted or was cancelled.
        ' The queue is therefore marked complete in every case, and consumers stop once it is
        ' drained.
        tasks(0).ContinueWith( _
                Sub(previous As Task)
                    InputQueue.CompleteAdding()
                End Sub)
        tasks(1).ContinueWith( _
                Sub(previous As Task)
                    OutputItems.CompleteAdding()
                End Sub)

        IsSurfaceEnabled = surfaceEnabled
        IsDetailEnabled = detailEnabled
        IsMeshEnabled = meshEnabled
        IsOptimizationEnabled = optimizationEnabled
        ExportFlags2 = exportFlags

        PolygonCruncher = New PolygonCruncherWrapper.MyPolygonCruncher

        Geometry3D = dataModel.ReferenceGeometry3D
        Geometry2D = dataModel.ReferenceGeometry2D

        GeometryKeyByItem = New ConcurrentDictionary(Of [Handles].ItemId, Geometry3DItemKey)
        ItemKeyByGeometry = New ConcurrentDictionary(Of SimilarReferenceGeometry, Geometry3DItemKey)

        MappedItemCache = New ConcurrentDictionary(Of Long, MappedItemInfo)
        AppearanceOverrideCache = New ConcurrentDictionary(Of Long, Appearance3DNodeOverride)

        ' CoordinateBuffer holds four 1.0 values, while ColorBuffer holds four zeros.
        Dim ones(0 To 3) As Double
        ones(0) = 1.0
        ones(1) = 1.0
        ones(2) = 1.0
        ones(3) = 1.0
        CoordinateBuffer = ones
        ColorBuffer = New Double(0 To 3) {}

        Return tasks
    End Function

    ''' <summary>
    ''' Once marked complete, any further Add on PendingGeometryQueue throws
    ''' InvalidOperationException. Consumers end after taking the items that remain.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Friend Shared Sub CompleteNodeQueue()
        PendingGeometryQueue.CompleteAdding()
    End Sub

    ''' <summary>
    ''' Call only after all the returned tasks have finished, because Task.Dispose throws for an
    ''' unfinished task and the Catch would then skip the rest of the cleanup. Each field is
    ''' null-checked and set to Nothing, so a second call skips the parts already released.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Friend Shared Sub ReleaseResources(tasks As Task())
        Try
            If PendingGeometryQueue IsNot Nothing Then
                DisposeBlockingCollection(PendingGeometryQueue)
                PendingGeometryQueue = Nothing
            End If
            If InputQueue IsNot Nothing Then
                InputQueue.Dispose()
                InputQueue = Nothing
            End If
            If OutputItems IsNot Nothing Then
                OutputItems.Dispose()
                OutputItems = Nothing
            End If
            If PendingLoadSignal IsNot Nothing Then
                PendingLoadSignal.Dispose()
                PendingLoadSignal = Nothing
            End If

            If PolygonCruncher IsNot Nothing Then
                PolygonCruncher.Dispose()
                PolygonCruncher = Nothing
            End If

            Geometry3D = Nothing
            Geometry2D = Nothing

            For i = 0 To tasks.Length - 1
                tasks(i).Dispose()
                tasks(i) = Nothing
            Next

            GeometryCacheByModel = Nothing

            If GeometryKeyByItem IsNot Nothing Then
                GeometryKeyByItem.Clear()
                GeometryKeyByItem = Nothing
            End If

            If ItemKeyByGeometry IsNot Nothing Then
                ClearGeometryDictionary(ItemKeyByGeometry)
                ItemKeyByGeometry = Nothing
            End If

            If MappedItemCache IsNot Nothing Then
                MappedItemCache.Clear()
                MappedItemCache = Nothing
            End If

            If AppearanceOverrideCache IsNot Nothing Then
                AppearanceOverrideCache.Clear()
                AppearanceOverrideCache = Nothing
            End If

            RootNode = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Passed to SaveInstanceTree as a ChunkCallback and copies size bytes from native memory into
    ''' a new managed array. A size of 0 gives an empty array, and a size above Int32.MaxValue makes
    ''' CInt throw OverflowException.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> <SuppressUnmanagedCodeSecurity()> _
    Private Shared Sub CopyChunk(pointer As IntPtr, size As Long)
        Dim buffer As Byte() = New Byte(CInt(size - 1)) {}
        Marshal.Copy(pointer, buffer, 0, CInt(size))
        ChunkBuffers.Add(buffer)
    End Sub

    ''' <summary>
    ''' Returns False only for a template row whose flag TryReadFlag reports as invalid. Every other
    ''' row returns True after one of three outcomes: an item with mapped nodes goes to OutputItems,
    ''' a plain item goes to OutputItems, or a pending item goes to a worker task.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> <SuppressUnmanagedCodeSecurity()> _
    Friend Shared Function ProcessRow( _
        instanceId As Long, _
        sourceRow As Row, _
        sourceTable As Table, _
        parentId As Long, _
        dataModel As Model, _
        modelHandle As Long, _
        rowIndex As Int32, _
        reserved As Long, _
        isTemplate As Boolean, _
        identityIndex As Int32 _
        ) As Boolean

        Dim transform As Matrix4 = New Matrix4()
        Dim state As Options.ExportState = Nothing

        Dim ProductName As String = String.Empty
        Dim IsProduct As Boolean = False
        Dim IsTypeProduct As Boolean = False

        ' The first test checks the row's own table and the second checks the passed sourceTable.
        ' Only DataTable rows get a product name, and only PropertyTable rows are marked as type
        ' products.
        If sourceRow.Table Is DataTable Then
            Interop.ListAccessor.cn8tkuVTXK(modelHandle, 1, 1)
            IsProduct = True
            ProductName = ArrayInterop.ArrayMarshal.eBcvykNJgD(instanceId, ResourceStrings.StringTable.GetString(2492), False)
        ElseIf sourceTable Is PropertyTable Then
            Interop.ListAccessor.cn8tkuVTXK(modelHandle, 1, 1)
            IsTypeProduct = True
        ElseIf DirectCast(GetTableIdentities(sourceTable), ItemIdentityCollection).Contains(DirectCast(GetStringResource(2510), String)) Then
            Interop.ListAccessor.cn8tkuVTXK(modelHandle, 1, 1)
        Else
            Interop.ListAccessor.cn8tkuVTXK(modelHandle, 2, 2)
        End If

        ApplyTableIdentity(sourceTable, identityIndex)

        Dim isValid As Boolean = False
        ' A template row goes no further unless its flag reads as valid. An early return here also
        ' skips the zPNvk7OaEO call at the end.
        If isTemplate Then
            TryReadFlag(instanceId, state, isValid)
            If Not isValid Then
                Return False
            End If
        End If

        Dim instance As Long = 0
        BuildInstance(modelHandle, instanceId, instance)

        Dim item As New GeometryItems.GeometryItem(sourceRow, Nothing)
        Dim hasMapped3D As Boolean = False
        Dim hasMapped2D As Boolean = False
        Dim hasOther As Boolean = False
        Dim hasLeaf As Boolean = False

        transform = Nothing
        CollectNodes(instance, 0, item, 0, transform, hasMapped2D, hasMapped3D, hasLeaf, hasOther)

        ' CollectNodes never assigns transform, so the value used below is either what
        ' TryReadTransform gives or a new Matrix4.
        If TryReadTransform(modelHandle, instanceId, transform) = False Then
            transform = New Matrix4()
        End If

        ' Example: hasOther True and hasLeaf False needs only hasMapped3D, but with both True it
        ' needs hasMapped3D and hasMapped2D together. With only hasLeaf it needs hasMapped2D. A
        ' tree with neither yields a plain item that carries just the row and transform.
        If hasOther OrElse hasLeaf Then
            Dim worker As New ExportWorker()
            Dim allMapped As Boolean = False

            If hasOther Then
                If hasLeaf Then
                    allMapped = hasMapped3D And hasMapped2D
                Else
                    allMapped = hasMapped3D
                End If
            ElseIf hasLeaf Then
                allMapped = hasMapped2D
            End If

            ' Template items go out without ApplyMatrixToNode, so their nodes keep their
            ' untransformed placement.
            If allMapped Then
                If isTemplate = False Then
                    ApplyMatrixToNode(item, transform)
                End If
                OutputItems.Add(item)
            Else
                ' Because the list is replaced first, this row's chunks are not mixed with those
                ' of an earlier row.
                Dim callback As New ChunkCallback(AddressOf CopyChunk)
                ChunkBuffers = New List(Of Byte())()
                SaveInstanceTree(instance, callback, 65535)

                ' A template pending item gets a new Matrix4 instead of the row transform, and is
                ' also passed True through siIlnbiINF.
                If isTemplate Then
                    worker._pendingItem = New GeometryItems.GeometryItem(sourceRow, New Matrix4())
                    worker._pendingItem.siIlnbiINF(True)
                Else
                    worker._pendingItem = New GeometryItems.GeometryItem(sourceRow, transform)
                End If

                worker._pendingItem.Dsyh5PhCf7(ChunkBuffers)
                worker._pendingItem.JLfhoXGZAx(ProductName)
                worker._pendingItem.MOLhDUqYEl(IsProduct)
                worker._pendingItem.UQbh6HaMxi(IsTypeProduct)

                ' The count is raised before the worker starts, so it already includes this item
                ' when the worker runs. AddCount throws if the count has already reached zero.
                PendingLoadSignal.AddCount(1)
                StartTask(Task.Factory, New Action(AddressOf worker.EnqueueAndSignal))
            End If
        Else
            Dim simpleItem As New GeometryItems.GeometryItem(sourceRow, transform)
            OutputItems.Add(simpleItem)
        End If

        ArrayInterop.ArrayMarshal.zPNvk7OaEO(modelHandle)

        Return True
    End Function

    ''' <summary>
    ''' Recursive walk that sets flags for the node kinds it finds. Product nodes recurse through
    ''' ChildrenKey and mapped nodes through ChildIdsKey. A leaf node sets hasLeaf, and any other
    ''' node sets hasOther, but only below the root. There is no depth limit on the recursion
    ''' itself, since depth only gates the item-data branch.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Sub CollectNodes(instance As Long, _
                                    siblingCount As Long, _
                                    item As GeometryItems.GeometryItem, _
                                    depth As Long, _
                                    ByRef transform As Matrix4, _
                                    ByRef hasMapped2D As Boolean, _
                                    ByRef hasMapped3D As Boolean, _
                                    ByRef hasLeaf As Boolean, _
                                    ByRef hasOther As Boolean)

        If Ifc2.Engine.GetInstanceClass(instance) = ProductTypeCode Then
            Dim childCount As Long = 0

            ' AndAlso stops at the first failed test. The root call passes siblingCount 0, so only
            ' a product node that is the sole child of its parent, at depth 1 to 3 and with a
            ' child count of 1, reads item data.
            If TryReadLong(instance, ChildCountKey, childCount) AndAlso depth < 4 AndAlso childCount = 1 Then
                If siblingCount = 1 Then
                    Dim mappedKey As Long = 0
                    Dim color As ColorMath.ColorChannels = Nothing
                    Dim representationId As Long = 0
                    Dim placement As Matrix4 = Nothing

                    ' The split on hasGeometry picks both the set of setters and the mapped flag.
                    ' With geometry the node uses Node2D and sets hasMapped2D, and without it the
                    ' node uses Node and sets hasMapped3D.
                    If TryReadItemData(instance, mappedKey, color, representationId, placement) Then
                        Dim hasGeometry As Boolean = HasAnyGeometry(instance)

                        If hasGeometry Then
                            item.uF7hu2hjut(True)
                            ApplyLongValue(item, mappedKey)
                            item.lU3lhVkkkf(representationId)
                            item.wMwlWIORgZ(placement)
                            item.THKlSgumtn(True)
                            If color Is Nothing Then
                                item.j8fl9Z7cvP(Nothing)
                            Else
                                ProcessNodeEntry(item, color)
                            End If
                        Else
                            item.pi1hpSfWNU(True)
                            item.xXGhIVjOGa(mappedKey)
                            item.WdYh7pfoJI(representationId)
                            item.QyxhrexTkU(placement)
                            item.iptly17Mjl(True)
                            If color IsNot Nothing Then
                                RemoveNodeEntry(item, color)
                            Else
                                item.Ce8hX5kJoe(Nothing)
                            End If
                        End If

                        Dim mappedInfo As MappedItemInfo = Nothing
                        If MappedItemCache.TryGetValue(mappedKey, mappedInfo) Then
                            If hasGeometry Then
                                item.U23lwD9uAX(mappedInfo.Node2D)
                                hasMapped2D = True
                            Else
                                item.ksKhbVb5Tx(mappedInfo.Node)
                                hasMapped3D = True
                            End If
                        End If
                    End If
                End If
            End If

            Dim childIds As Long() = Nothing
            Dim NumChildren As Long = 0
            ' An unreadable child list ends the walk at this node but keeps any flags set so far.
            If TryReadLongArray(instance, ChildrenKey, childIds, NumChildren) = False Then
                Return
            End If

            For i = 0 To NumChildren - 1
                CollectNodes(childIds(i), NumChildren, item, depth + 1, transform, hasMapped2D, hasMapped3D, hasLeaf, hasOther)
            Next

        ElseIf Ifc2.Engine.GetInstanceClass(instance) = MappedTypeCode Then
            Dim IfcItemIds As Long() = Nothing
            Dim NumItems As Long = 0
            If TryReadLongArray(instance, ChildIdsKey, IfcItemIds, NumItems) = False Then
                Return
            End If

            For i = 0 To NumItems - 1
                CollectNodes(IfcItemIds(i), NumItems, item, depth + 1, transform, hasMapped2D, hasMapped3D, hasLeaf, hasOther)
            Next

        ElseIf Ifc2.Engine.GetInstanceClass(instance) = LeafTypeCode Then
            hasLeaf = True

        ElseIf depth > 0 Then
            hasOther = True
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search that returns True as soon as any node reached through ChildrenKey or
    ''' ChildIdsKey has class LeafTypeCode. Any other class, or a node with no readable children,
    ''' gives False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Function HasAnyGeometry(instance As Long) As Boolean
        Dim result As Boolean

        If Ifc2.Engine.GetInstanceClass(instance) = ProductTypeCode Then
            Dim childIds As Long() = Nothing
            Dim childCount As Long = 0
            If TryReadLongArray(instance, ChildrenKey, childIds, childCount) Then
                ' Children are followed until one has geometry. An empty or unreadable child list,
                ' or one without geometry, gives False.
                For i = 0 To childCount - 1
                    result = HasAnyGeometry(childIds(i))
                    If result Then Return result
                Next
            End If
            result = False

        ElseIf Ifc2.Engine.GetInstanceClass(instance) = MappedTypeCode Then
            Dim itemIds As Long() = Nothing
            Dim itemCount As Long = 0
            If TryReadLongArray(instance, ChildIdsKey, itemIds, itemCount) Then
                For i = 0 To itemCount - 1
                    result = HasAnyGeometry(itemIds(i))
                    If result Then Return result
                Next
            End If
            result = False

        ElseIf Ifc2.Engine.GetInstanceClass(instance) = LeafTypeCode Then
            result = True

        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns True only when PropertyCodeBH reads as a nonzero value, and only then is mappedKey
    ''' set. placement is always overwritten with whatever TryReadPlacement leaves in a new Matrix4,
    ''' even if that read fails. color changes only when TryReadItemGeometry succeeds, and
    ''' representationId changes only when the id it reads is nonzero, so the caller's 0 can remain.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)> _
    Private Shared Function TryReadItemData(instance As Long, ByRef mappedKey As Long, ByRef color As ColorMath.ColorChannels, ByRef representationId As Long, ByRef placement As Matrix4) As Boolean
        Dim found As Boolean

        Dim localPlacement As New Matrix4()
        TryReadPlacement(instance, localPlacement)
        placement = localPlacement

        Dim readColor As ColorMath.ColorChannels = Nothing
        Dim readId As Long = 0
        If TryReadItemGeometry(instance, readColor, readId) = True Then
            color = readColor
            If readId <> 0 Then
                representationId = readId
            End If
        End If

        Dim key As Long = 0
        If TryReadLong(instance, PropertyCodeBH, key) = False OrElse key = 0 Then
            found = False
        Else
            mappedKey = key
            found = True
        End If

        Return found
    End Function

End Class
End Namespace
