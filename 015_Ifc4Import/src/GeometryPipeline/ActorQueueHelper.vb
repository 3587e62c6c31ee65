' Runs a two-stage geometry pipeline over shared static state. OptimizePolygons takes
' GeometryItems from InputQueue, reduces very large triangle meshes with the polygon cruncher
' unless mesh mode is on, and passes every item on to OutputItems. BuildActors consumes
' OutputItems and turns each item into 3D and 2D actors whose keys are registered on the item's
' target. Items with geometry get branch nodes built from their appearance bindings and overrides,
' and an identical existing 2D node is reused when one is found. Items without geometry get an
' actor that carries only their transformation. The flags, the cruncher and the geometry
' containers are read but never assigned here, so they must be set before either stage starts.
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.Accessories
Imports System.Collections.Concurrent
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Modules.IFC4Dravarex
Imports GeometryItems
Imports ShapeCollections
Imports Contexts
Imports AppearanceBindings
Imports ResourceStrings

Namespace GeometryPipeline
    ''' <remarks>
    ''' Helper class for collection nodes to actors
    ''' </remarks>   
    Partial Friend Class ActorQueueHelper

        ''' <summary>
        ''' Feeds OptimizePolygons; consuming enumeration blocks while the collection is empty and
        ''' ends only after adding has been marked complete and the collection is drained.
        ''' </summary>
        Friend Shared InputQueue As BlockingCollection(Of GeometryItem)
        ''' <summary>
        ''' Links the two stages: OptimizePolygons adds every item it takes (optimized or not), and
        ''' BuildActors consumes them in the same blocking way.
        ''' </summary>
        Friend Shared OutputItems As BlockingCollection(Of GeometryItem)
        ''' <summary>
        ''' Keyed by the item's MappedItemId; AddActor2D stores a new 2D branch node here only when
        ''' it did not reuse an identical node, and TryAdd keeps the first entry for a repeated id.
        ''' </summary>
        Private Shared MappedItemCache As ConcurrentDictionary(Of Long, MappedItemInfo)

        ''' <summary>
        ''' Passed unchanged to the cruncher and to actor creation.
        ''' </summary>
        Private Shared IsSurfaceEnabled As Boolean
        ''' <summary>
        ''' When set, OptimizePolygons forwards items without touching their geometry.
        ''' </summary>
        Private Shared IsMeshEnabled As Boolean
        Private Shared PolygonCruncher As PolygonCruncherWrapper.MyPolygonCruncher
        ''' <summary>
        ''' Receives the 3D actors built by BuildActors, and is consulted by the mapped-item and
        ''' branch helpers.
        ''' </summary>
        Private Shared Geometry3D As ReferenceGeometry3D
        ''' <summary>
        ''' 2D counterpart, searched for identical nodes and given the new 2D actors.
        ''' </summary>
        Private Shared Geometry2D As ReferenceGeometry2D
        ''' <summary>
        ''' Optimization stage, meant to run alongside BuildActors: each item ends up in OutputItems
        ''' whether or not any of its geometries was reduced.
        ''' </summary>
        Private Shared Sub OptimizePolygons()
            Try
                For Each i As GeometryItem In InputQueue.GetConsumingEnumerable
                    If IsMeshEnabled Then OutputItems.Add(i) : Continue For

                    For Each geometry As ActorNode In i.GetGeometries()
                        If TypeOf geometry Is GeometryContext Then
                            ' The triangle count is derived from the index count, three indices
                            ' per triangle; CInt rounds the Double quotient, so 150003 indices
                            ' give 50001 triangles.
                            Dim dataPerTriangle As Integer = CInt((CType(geometry, GeometryContext).TriangleIndexCount() / 3))
                            Dim triangulationTolerance As Double = 0.0
                            ' Only meshes above the threshold are optimized; smaller ones keep
                            ' their arrays exactly as they are.
                            If TryGetTolerance(dataPerTriangle, triangulationTolerance) Then
                                Dim needMoreFace As Boolean = True
                                ' The current point count is handed to the cruncher as the optimal
                                ' face size.
                                Dim dataPerFace As Integer = CInt(CType(geometry, GeometryContext).PointCount) ' Optimal size
                                ' On a successful crunch the geometry's point count and index
                                ' count are replaced with the values held after the call; a false
                                ' result leaves the geometry as it was.
                                Try
                                    'take care the array is modified after this call till it is used
                                    If PolygonCruncher.OptimizeGeometry(CType(GetChildren(CType(geometry, GeometryContext)), Integer()), CType(geometry, GeometryContext).Vertices, dataPerTriangle, dataPerFace, 0, triangulationTolerance, IsSurfaceEnabled, False) Then
                                        ' A triangle count of zero or less leaves the geometry's
                                        ' counts untouched.
                                        If dataPerTriangle <= 0 Then needMoreFace = False : Exit Try
                                        CType(geometry, GeometryContext).SetPointCount(dataPerFace)
                                        ' The stored index count is three per triangle, so 60000
                                        ' triangles are recorded as 180000 indices.
                                        SetActorValue(CType(geometry, GeometryContext), dataPerTriangle * 3)
                                    End If
                                Catch
                                    ' A failing geometry is skipped; the item's remaining
                                    ' geometries are still tried and the item is still forwarded.
                                    Continue For
                                End Try
                            End If
                        End If
                    Next

                    ' Forwarding happens after all geometries of the item have been processed, so
                    ' BuildActors never sees a half-optimized item.
                    OutputItems.Add(i)


                Next
            Catch e As Exception
                ' The first unexpected error ends optimization for everything still queued.
                Belritro.Simplebim.Developer.Core.Application.ReportDebug(StringTable.GetString(2590) & e.Message.ToString())
                ' Items still queued are forwarded without optimization so the actor stage
                ' receives them.
                Try
                    ' Remaining items are passed on unoptimized, so the actor stage still receives
                    ' every item that was added to InputQueue.
                    For Each remaining As GeometryItem In InputQueue.GetConsumingEnumerable
                        OutputItems.Add(remaining)
                    Next
                Catch ex As Exception
                    Belritro.Simplebim.Developer.Core.Application.ReportDebug(StringTable.GetString(2590) & ex.Message.ToString())
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Above 50000 triangles the tolerance is 0.5 and the result is True; at 50000 or below it
        ''' is 0.0 and False. For example, 50001 triangles give True and 0.5, while 40000 give
        ''' False.
        ''' </summary>
        Private Shared Function TryGetTolerance(ByVal dataPerTriangle As Integer, ByRef triangulationTolerance As Double) As Boolean
            If dataPerTriangle <= 50000 Then
                triangulationTolerance = 0.0
                Return False
            End If
            triangulationTolerance = 0.5
            Return True
        End Function

        ''' <summary>
        ''' Actor stage: consumes OutputItems until it is completed and attaches at least one actor
        ''' key to each item's target, except where a mapped-item helper already handled the 3D
        ''' side.
        ''' </summary>
        Private Shared Sub BuildActors()
            Dim useLegacyPath As Boolean = False
            Try
                For Each i As GeometryItem In OutputItems.GetConsumingEnumerable
                    If useLegacyPath Then
                        Dim actor As Actor3D = Nothing
                        If i.HasGeometry Then
                            Dim totalPointCount As Long = 0
                            Dim triangleIndicesCount As Long = 0
                            Dim linePointCount As Long = 0
                            Dim lineIndicesCount As Long = 0

                            'Figure out "memory block" capacity
                            For Each geometry As ActorNode In i.GetGeometries()
                                Dim castedGeometry As GeometryContext = CType(geometry, GeometryContext)
                                If castedGeometry.IsValid Then
                                    totalPointCount += castedGeometry.PointCount
                                    triangleIndicesCount += castedGeometry.TriangleIndexCount
                                    lineIndicesCount += castedGeometry.LineIndexCount
                                    linePointCount += castedGeometry.LinePointCount
                                End If
                            Next

                            Dim vertices(totalPointCount * 6 - 1) As Double
                            Dim lineVertices(linePointCount * 6 - 1) As Double
                            Dim triangleIndices(triangleIndicesCount - 1) As Integer
                            Dim lineIndices(lineIndicesCount - 1) As Integer

                            Dim pointCounter As Integer = 0
                            Dim triangleCounter As Integer = 0
                            Dim lineCounter As Integer = 0
                            Dim lineindicesCounter As Integer = 0

                            For Each geometry As ActorNode In i.GetGeometries()
                                Dim castedGeometry As GeometryContext = CType(geometry, GeometryContext)
                                Dim pointPars As Integer = 0
                                Dim pointParsmax As Integer = CInt(GetActorCount(castedGeometry))
                                Dim offset As Integer = CInt(pointCounter / 6)

                                While pointPars < pointParsmax
                                    triangleIndices(triangleCounter) = castedGeometry.TriangleIndices(pointPars) + offset
                                    pointPars += 1 : triangleCounter += 1
                                End While

                                pointPars = 0
                                pointParsmax = CInt(castedGeometry.LineIndexCount)
                                offset = CInt(lineCounter / 6)
                                While pointPars < pointParsmax
                                    lineIndices(lineindicesCounter) = castedGeometry.LineIndices(pointPars) + offset
                                    pointPars += 1 : lineindicesCounter += 1
                                End While

                                If castedGeometry.Matrix Is Nothing Then
                                    pointPars = 0
                                    pointParsmax = castedGeometry.PointCount * 6 '3 geometryPt, 3 normal
                                    While pointPars < pointParsmax
                                        vertices(pointCounter) = castedGeometry.Vertices(pointPars)
                                        pointPars += 1 : pointCounter += 1
                                    End While

                                    pointPars = 0
                                    pointParsmax = GetRecordLength(castedGeometry) * 6 '6 geometryPt
                                    While pointPars < pointParsmax
                                        lineVertices(lineCounter) = castedGeometry.LineVertices(pointPars)
                                        pointPars += 1 : lineCounter += 1
                                    End While
                                Else
                                    pointPars = 0
                                    pointParsmax = castedGeometry.PointCount * 6 '3 geometryPt, 3 normal
                                    Dim matrix As Matrix4 = castedGeometry.Matrix
                                    Dim rotation As Matrix4 = castedGeometry.Matrix.GetRotationMatrix()
                                    While pointPars < pointParsmax
                                        Dim point As New Vector3(castedGeometry.Vertices(pointPars), castedGeometry.Vertices(pointPars + 1), castedGeometry.Vertices(pointPars + 2))
                                        Dim normal As New Vector3(castedGeometry.Vertices(pointPars + 3), CType(GetCurrentActor(castedGeometry), Double())(pointPars + 4), castedGeometry.Vertices(pointPars + 5))
                                        point *= matrix
                                        normal *= rotation
                                        vertices(pointCounter) = point.mX
                                        vertices(pointCounter + 1) = point.mY
                                        vertices(pointCounter + 2) = point.mZ
                                        vertices(pointCounter + 3) = normal.mX
                                        vertices(pointCounter + 4) = normal.mY
                                        vertices(pointCounter + 5) = normal.mZ
                                        pointPars += 6 : pointCounter += 6
                                    End While

                                    pointPars = 0
                                    pointParsmax = castedGeometry.LinePointCount * 6 '6 geometryPt
                                    While pointPars < pointParsmax
                                        Dim lineStart As New Vector3(castedGeometry.LineVertices(pointPars), castedGeometry.LineVertices(pointPars + 1), castedGeometry.LineVertices(pointPars + 2))
                                        Dim lineEnd As New Vector3(castedGeometry.LineVertices(pointPars + 3), castedGeometry.LineVertices(pointPars + 4), castedGeometry.LineVertices(pointPars + 5))
                                        lineStart = CType(TransformVector(lineStart, matrix), Vector3)
                                        lineEnd *= rotation
                                        lineVertices(lineCounter) = lineStart.mX
                                        lineVertices(lineCounter + 1) = lineStart.mY
                                        lineVertices(lineCounter + 2) = lineStart.mZ
                                        lineVertices(lineCounter + 3) = lineEnd.mX
                                        lineVertices(lineCounter + 4) = lineEnd.mY
                                        lineVertices(lineCounter + 5) = GetVectorZ(lineEnd)
                                        pointPars += 6 : lineCounter += 6
                                    End While
                                End If
                            Next

                            If IsMeshEnabled Then
                                actor = Geometry3D.Actors.Add(vertices, triangleIndices, lineIndices, lineVertices, CInt(totalPointCount), CInt(triangleIndicesCount \ 3), CInt(lineIndicesCount), CInt(linePointCount), IsSurfaceEnabled, i.GetAppearance(), i.GetIdentifier())
                            Else
                                actor = CType(GetActors3D(Geometry3D), Actor3DCollection).Add(vertices, triangleIndices, CInt(totalPointCount), CInt(triangleIndicesCount \ 3), IsSurfaceEnabled, i.GetAppearance(), i.GetIdentifier())
                            End If

                            actor.SetTransformationMatrix(CType(GetMatrixValue(i.Transformation()), Double()))
                        Else
                            actor = CType(AddActor3D(Geometry3D.Actors, i.Transformation().Get()), Actor3D)
                        End If
                        If actor IsNot Nothing Then i.Target().ReferenceGeometry3D.AddActor(actor.Key)
                    ElseIf i.HasGeometry Then
                        ' Both overrides come from the target and are shared by the mapped-item
                        ' helpers and the branch builders.
                        Dim appearanceOverride3D As Appearance3DNodeOverride = i.Target().Appearance3DNodeOverride
                        Dim appearanceOverride2D As Appearance2DNodeOverride = i.Target().Appearance2DNodeOverride
                        Dim isMapped3D As Boolean = False
                        ' A True result marks the item as mapped for that dimension, so no branch
                        ' node is built for it and, in 3D, no fallback actor is added.
                        isMapped3D = CreateMappedItemActor(i, appearanceOverride3D)
                        Dim isMapped2D As Boolean = CreateMappedItemActor2D(i, appearanceOverride2D)
                        Dim actor3D As Actor3D = Nothing
                        ' 3D branch building runs only for unmapped items that actually carry 3D
                        ' items.
                        If Not isMapped3D AndAlso i.Has3DItems Then
                            Dim branchNode As New Geometry3DBranchNode(Geometry3D)
                            Dim identicalNodes As New Dictionary(Of Geometry3DNodeKey, Appearance3D)
                            ' Starts True and is passed on to ApplyOverridesToItems together with
                            ' the dictionary, which may collect nodes with their appearances.
                            Dim isIdentical As Boolean = True
                            If ApplyOverridesToItems(i, appearanceOverride3D, identicalNodes, branchNode, isIdentical) Then
                                ' The item's own 3D transformation goes on the branch node,
                                ' separate from the actor-level transformation.
                                If i.Transformation3D() IsNot Nothing Then
                                    branchNode.Transformation = i.Transformation3D().Get()
                                End If
                                ' A new actor is added to the container and its key is registered
                                ' on the target only when TryAddBranchActor returns True and
                                ' supplies it.
                                If TryAddBranchActor(i, identicalNodes, appearanceOverride3D, branchNode, isIdentical, actor3D) Then
                                    Geometry3D.Actors.Add(actor3D)
                                    i.Target().ReferenceGeometry3D.AddActor(actor3D.Key)
                                End If
                            End If
                        End If
                        ' 2D follows the same pattern as 3D, but an identical existing node may be
                        ' reused inside AddActor2D.
                        If Not isMapped2D AndAlso i.Has2DItems Then
                            Dim actor2D As Actor2D = Nothing
                            Dim branchNode2D As New Geometry2DBranchNode(Geometry2D)
                            Dim identicalNodes2D As New Dictionary(Of Geometry2DNodeKey, Appearance2D)
                            If ApplyAppearances2D(i, identicalNodes2D, branchNode2D) Then
                                ' The 2D transformation is applied to the branch node only when
                                ' present; otherwise the node keeps its default.
                                If i.Transformation2D() IsNot Nothing Then
                                    branchNode2D.Transformation = CType(GetMatrixValue(i.Transformation2D()), Double())
                                End If
                                ' AddActor2D returns False for an empty branch node, and then no
                                ' 2D actor is added or registered.
                                If AddActor2D(i, identicalNodes2D, branchNode2D, actor2D) Then
                                    CType(GetActors2D(Geometry2D), Actor2DCollection).Add(actor2D)
                                    i.Target().ReferenceGeometry2D.AddActor(actor2D.Key)
                                End If
                            End If
                        End If
                        ' Fallback: an unmapped item that produced no 3D actor still gets one with
                        ' just its transformation, so its target always has a 3D actor key.
                        If actor3D Is Nothing AndAlso Not isMapped3D Then
                            actor3D = CType(AddActor3D(Geometry3D.Actors, i.Transformation().Get()), Actor3D)
                            i.Target().ReferenceGeometry3D.AddActor(GetActor3DKey(actor3D))
                        End If
                    Else
                        ' An item without geometry still gets an empty 3D actor holding its
                        ' transformation matrix, keeping it placed in the model.
                        Dim emptyActor As Actor3D = Nothing
                        emptyActor = Geometry3D.Actors.Add(CType(GetMatrixValue(i.Transformation()), Double()))
                        i.Target().ReferenceGeometry3D.AddActor(emptyActor.Key)
                    End If
                Next
            Catch ex As Exception
                ' After the message is reported, consumption of OutputItems stops at the first
                ' exception.
                Belritro.Simplebim.Developer.Core.Application.ReportDebug(StringTable.GetString(2590) & ex.Message.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Adds one 2D leaf per appearance binding to the branch node, using the target model's
        ''' cube and filling the identical-node dictionary as it goes. It returns True in every
        ''' case, so the caller's check never skips the 2D actor.
        ''' </summary>
        Private Shared Function ApplyAppearances2D(ByVal cubifiable As GeometryItem, ByVal targetIdenticalNodes As Dictionary(Of Geometry2DNodeKey, Appearance2D), ByVal geometry2DBranchNode As Geometry2DBranchNode) As Boolean

            For Each i As AppearanceBinding In cubifiable.GetAppearanceBindings()
                AddGeometry2DLeaf(cubifiable.Target().Model.Cube, geometry2DBranchNode, i, targetIdenticalNodes)
            Next
            Return True

        End Function

        ''' <summary>
        ''' Wraps the built 2D branch node in a new actor, either directly or by pointing at an
        ''' existing identical node. It returns the actor through actor2D and reports whether one
        ''' was created.
        ''' </summary>
        Private Shared Function AddActor2D(ByVal cubifiable As GeometryItem, ByVal targetIdenticalNodes As Dictionary(Of Geometry2DNodeKey, Appearance2D), ByVal geometry2DBranchNode As Geometry2DBranchNode, ByRef actor2D As Actor2D) As Boolean
            Dim actorNode As Geometry2DNodeBase = Nothing

            ' A missing or childless branch node yields no actor, so items whose bindings added no
            ' leaves get no 2D actor.
            If geometry2DBranchNode Is Nothing OrElse geometry2DBranchNode.Count = 0 Then Return False

            ' The identical hash is refreshed after all leaves were added and before the
            ' identical-node lookup, so the lookup sees the node's final content.
            geometry2DBranchNode.UpdateIsIdenticalHash()

            'If Identical exist already
            If Geometry2D.Nodes.TryGetIdenticalNode(geometry2DBranchNode, actorNode) AndAlso TypeOf actorNode Is Geometry2DBranchNode Then

                ' Reuse path: the existing branch node becomes the actor's child and the freshly
                ' built node is discarded.
                actor2D = Geometry2D.Actors.CreateActor
                CType(actor2D.TopNode, Geometry2DBranchNode).AddChildNode(CType(actorNode, Geometry2DBranchNode))
                ' The actor's top node carries the item-level transformation, while the child
                ' keeps its own 2D transformation.
                CType(actor2D.TopNode, Geometry2DBranchNode).Transformation = cubifiable.Transformation().Get

            Else

                ''create new actor2D node and set the transformation matrix
                actor2D = Geometry2D.Actors.CreateActor
                ' New path: the freshly built branch node itself becomes the actor's child.
                CType(actor2D.TopNode, Geometry2DBranchNode).AddChildNode(geometry2DBranchNode)
                CType(actor2D.TopNode, Geometry2DBranchNode).Transformation = cubifiable.Transformation().Get

                ' add mapped item info
                If cubifiable.IsMappedItem Then
                    ' For mapped items, the new branch node and its target are cached so later
                    ' items with the same MappedItemId can find them.
                    Dim mapInfo As New MappedItemInfo(geometry2DBranchNode, cubifiable.Target())

                    ' TryAdd leaves an existing entry in place, so the first node cached for an id
                    ' wins.
                    MappedItemCache.TryAdd(cubifiable.MappedItemId, mapInfo)
                End If

            End If

            ' Both paths create an actor, so every non-empty branch node results in True.
            Return True

        End Function

    End Class
End Namespace
