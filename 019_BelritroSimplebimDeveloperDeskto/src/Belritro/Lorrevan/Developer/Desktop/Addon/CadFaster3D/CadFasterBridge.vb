' Exports the model loaded in a model player into a WebStep importer. 3D actors go through three
' passes: placeholder parts with sizes and bounds, then components that point to those parts by
' geometry key, a scene commit, and finally the real triangle data. Qualifying 2D actors become
' grid lines on a grid of the control's document, or point-set parts with components. Shared
' dictionaries are rebuilt on every export and read through the shared properties: node indices,
' leaf-node batches, grid line names and owners, grids, rendered actors, and the shifts of
' far-away actors. Geometry whose bounding-box minimum passes FarDistanceThreshold on an axis is
' read relative to that minimum, and its transformation gets the same translation back. openURL
' runs the export, after initialize has set the importer and ModelPlayer and WebStepControl are
' set; the export clears all of these at the end.
Imports Belritro.Simplebim.Developer.Desktop.Addon.CadFaster3D
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports WebStep
Imports Belritro.Lorrevan.Developer.Core
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModelView
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.Query
Imports Belritro.Lorrevan.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Lorrevan.Developer.Core.Math.Double
Imports Belritro.Lorrevan.Developer.Core.Units
Imports Belritro.Lorrevan.Developer.Core.Libraries
Imports Belritro.Lorrevan.Developer.Desktop.Players

Namespace Global.Belritro.Lorrevan.Developer.Desktop.Addon.CadFaster3D

<ComClass(CadFasterBridge.ClassId, CadFasterBridge.InterfaceId, CadFasterBridge.EventsId)>
Public Class CadFasterBridge
    Implements IWebStepBridgeAddin

    ''' <summary>
    ''' Importer passed in by initialize. It receives every part, component, commit and progress
    ''' call of the export and is set to Nothing when the export ends, so each openURL needs a fresh
    ''' initialize first.
    ''' </summary>
    Private _import As IImport
    ''' <summary>
    ''' The same importer object seen through ISimpleImport. CType throws InvalidCastException in
    ''' initialize if the object does not implement that interface.
    ''' </summary>
    Private _simpleImport As ISimpleImport
    ''' <summary>
    ''' Source of the active model, its model view and the cube whose classifications choose which
    ''' 3D actors are exported. It must be set before openURL and is cleared after each export.
    ''' </summary>
    Private WithEvents _modelPlayer As SingleModelPlayer
    ''' <summary>
    ''' Shared across all bridge instances. ExportActor2D creates its grids in this control's
    ''' document, so it must be set before 2D grid actors are exported.
    ''' </summary>
    Private Shared _webStep As BelritroWepStep

    ''' <summary>
    ''' Actor key value mapped to each leaf node's position in that actor's per-leaf material array,
    ''' filled by CollectActor3DNodes for actors whose geometry is not batched.
    ''' </summary>
    Private Shared partTable As Dictionary(Of Integer, Dictionary(Of Geometry3DNodeBase, Integer))
    ''' <summary>
    ''' Actor key value mapped to batch index mapped to the leaf nodes drawn by that batch.
    ''' BuildBatches fills it, and actors that reuse an already batched geometry get the same inner
    ''' dictionary under their own key.
    ''' </summary>
    Private Shared splittedParts3D As Dictionary(Of Integer, Dictionary(Of Integer, List(Of Geometry3DNodeBase)))
    ''' <summary>
    ''' 2D actor key as a string mapped to the set of grid line names exported for that actor.
    ''' </summary>
    Private Shared attributeTable As Dictionary(Of String, HashSet(Of String))
    ''' <summary>
    ''' Grid line name mapped to the key string of the first actor that produced that name; later
    ''' actors with the same name are not recorded.
    ''' </summary>
    Private Shared gridOrigins As Dictionary(Of String, String)
    ''' <summary>
    ''' 2D actor key value mapped to the grid created for that actor. Dictionary.Add throws if an
    ''' actor gets a second grid within one export.
    ''' </summary>
    Private Shared gridTable As Dictionary(Of Integer, ICF_Grid)

    ''' <summary>
    ''' Every 3D actor that yielded a geometry node and every 2D actor that was exported, in either
    ''' the grid form or the point-set form.
    ''' </summary>
    Public Shared Property RenderedActors As HashSet(Of ActorBase)
    ''' <summary>
    ''' Actor key value mapped to the shift recorded when that actor's geometry was moved toward the
    ''' origin. ExportGridLine and ExportNodes2D store the translation of the resulting
    ''' transformation.
    ''' </summary>
    Public Shared Property FarAwayActorTransformations As Dictionary(Of Integer, Vector3)

    ''' <summary>
    ''' Compared with the absolute value of each bounding-box minimum. A strictly larger value on
    ''' any axis marks the geometry as far away.
    ''' </summary>
    Friend Shared FarDistanceThreshold As Double = 1000000

    Public Const ClassId As String = "3DAEF31C-EE40-4F56-839D-38CD35DD1A6B"
    Public Const InterfaceId As String = "B33A3D53-2FFC-4079-B3ED-E1976BA5895F"
    Public Const EventsId As String = "58E68881-E308-4D27-98F2-C90D26527102"

    Friend Delegate Sub CompletionHandler()

    ''' <summary>
    ''' Raised once near the end of exportModel, also after an exception has been reported. It is
    ''' not raised when the export returns early because the model has no length unit.
    ''' </summary>
    Friend Event ExportCompleted As CompletionHandler

    Private Structure CounterPair
        Public FirstValue As Integer
        Public SecondValue As Integer
    End Structure

    Public Structure feature
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure

    Friend Property ModelPlayer As SingleModelPlayer
        Get
            Return _modelPlayer
        End Get
        Set(value As SingleModelPlayer)
            _modelPlayer = value
        End Set
    End Property

    Friend Property WebStepControl As BelritroWepStep
        Get
            Return _webStep
        End Get
        Set(value As BelritroWepStep)
            _webStep = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the leaf-to-index table built during the last export; it is Nothing before the first
    ''' export.
    ''' </summary>
    Friend ReadOnly Property NodeIndex As Dictionary(Of Integer, Dictionary(Of Geometry3DNodeBase, Integer))
        Get
            Return partTable
        End Get
    End Property

    ''' <summary>
    ''' The setter replaces the shared dictionary outright, and exportModel assigns a new empty one
    ''' at the start of each export.
    ''' </summary>
    Friend Shared Property LeafNodesByActor As Dictionary(Of Integer, Dictionary(Of Integer, List(Of Geometry3DNodeBase)))
        Get
            Return splittedParts3D
        End Get
        Set(value As Dictionary(Of Integer, Dictionary(Of Integer, List(Of Geometry3DNodeBase))))
            splittedParts3D = value
        End Set
    End Property

    Friend Shared ReadOnly Property LayerNameSets As Dictionary(Of String, HashSet(Of String))
        Get
            Return attributeTable
        End Get
    End Property

    Friend Shared ReadOnly Property NameToIdMap As Dictionary(Of String, String)
        Get
            Return gridOrigins
        End Get
    End Property

    Friend Shared ReadOnly Property Grids As Dictionary(Of Integer, ICF_Grid)
        Get
            Return gridTable
        End Get
    End Property

    ''' <summary>
    ''' No version string is given to the host; the interface call always gets Nothing.
    ''' </summary>
    Public Function getVersionString() As String Implements IWebStepBridgeAddin.getVersionString
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the importer for the next export. The cast to ISimpleImport happens here, so an
    ''' importer lacking that interface fails here and not during export.
    ''' </summary>
    Public Sub initialize(iWebStep As IImport) Implements IWebStepBridgeAddin.initialize
        Me._import = iWebStep
        Me._simpleImport = CType(Me._import, ISimpleImport)
    End Sub

    ''' <summary>
    ''' The URL is ignored: the call always exports whatever model the ModelPlayer currently holds.
    ''' </summary>
    Public Sub openURL(fileURL As String) Implements IWebStepBridgeAddin.openURL
        exportModel()
    End Sub

    ''' <summary>
    ''' The order of the passes is required. Placeholders must exist before components name them,
    ''' components are committed before parts are filled, and progress runs from 0 to 40 over the
    ''' first two passes and from 40 to 100 while parts are filled.
    ''' </summary>
    Private Sub exportModel()
        Dim positions3Dto2D = New Double() {0, 0, 1, 0, 0, 1, 0, 0, 1, 0, 1, 0, 0, 0, 0}
        Dim actor2Ds As Actor2DKeyCollection = Nothing
        Dim refGeom2D As ReferenceGeometry2D = Nothing
        Dim countArray As UInteger() = New UInteger(5) {}
        ' Used for actors without a transformation. It is cloned for each use because the
        ' translation slots 12 to 14 of the copy are changed in place below.
        Dim identityMatrix As Double() = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
        ' Keyed by geometry node key, so a geometry shared by several actors gets a single part,
        ' which every actor's component then references.
        Dim placeholderParts As New Dictionary(Of Geometry3DNodeKey, Geometry3DNodeBase)()
        ' The shared tables start empty on every export, so lookups afterwards reflect only the
        ' most recent export.
        partTable = New Dictionary(Of Integer, Dictionary(Of Geometry3DNodeBase, Integer))()
        LeafNodesByActor = New Dictionary(Of Integer, Dictionary(Of Integer, List(Of Geometry3DNodeBase)))()
        Dim batchedLeafNodes As New Dictionary(Of Integer, Dictionary(Of Integer, List(Of Geometry3DNodeBase)))()
        attributeTable = New Dictionary(Of String, HashSet(Of String))()
        gridOrigins = New Dictionary(Of String, String)()
        gridTable = New Dictionary(Of Integer, ICF_Grid)()
        RenderedActors = New HashSet(Of ActorBase)()
        ' Geometry node mapped to (batch count, material array with 15 values per batch, index
        ' count per batch), built by BuildBatches for nodes too large for one group per leaf.
        Dim batchInfos As New Dictionary(Of Geometry3DNodeBase, Tuple(Of UInteger, Double(), UInteger()))()
        Dim vertexTotal As Integer = 0
        Dim triangleTotal As Integer = 0
        Dim progress As Integer = 0
        Dim progressMax As Integer = 0
        _webStep.SetPaintSuppressed(True)

        Dim moveVectorX As Double = 0.0
        Dim moveVectorY As Double = 0.0
        Dim moveVectorZ As Double = 0.0
        ' The model's global geometry offset, which stays zero when the model has none. It is
        ' subtracted from every exported translation.
        defineOffset(Me._modelPlayer.ActiveModel, moveVectorX, moveVectorY, moveVectorZ)
        Dim activeModel As Model = Me._modelPlayer.ActiveModel
        Dim view As ModelView = Me._modelPlayer.ActiveModelView.ModelView

        Dim refGeom3D As ReferenceGeometry3D = Nothing
        ' Without a length unit the method warns and returns before progress starts, so no scene
        ' is committed and ExportCompleted is not raised.
        If activeModel.ReferenceGeometry3D.LengthUnit IsNot Nothing Then
            refGeom3D = activeModel.ReferenceGeometry3D
        Else
            Application.ReportWarning("The model has no 3D reference geometry with a length unit, nothing is exported.")
            Return
        End If

        Dim count2D As Integer = 0
        ' The 2D collections are set only when the model has 2D reference geometry. The 2D section
        ' checks refGeom2D before touching actor2Ds.
        If activeModel.HasReferenceGeometry2D Then
            refGeom2D = activeModel.ReferenceGeometry2D
            actor2Ds = Me._modelPlayer.ActiveModelView.ModelView.InScopeActors2D
            count2D = actor2Ds.Count
        End If

        Dim maxSize As Integer = refGeom3D.LargestTriangleCount * 3

        Dim actor3Ds As Actor3DKeyCollection
        ' When the cube has a classification named "CadFaster3D", only the actors in scope for
        ' that classification are exported; otherwise all in-scope 3D actors are.
        If Me._modelPlayer.Cube.Classifications.Contains("CadFaster3D") Then
            Dim classificationIdentity As ClassificationBase = DC.Classifications.GetClassificationIdentity("CadFaster3D", Me._modelPlayer.ActiveModel)
            actor3Ds = Me._modelPlayer.ActiveModelView.ModelView.InScopeActors3D(classificationIdentity)
        Else
            actor3Ds = Me._modelPlayer.ActiveModelView.ModelView.InScopeActors3D
        End If

        Dim actor3DCount As Integer = actor3Ds.Count
        ' Each actor advances progress once in step 1 and once in step 2. With 10 actors,
        ' progressMax is 20, and after 5 actors in step 1 the bar shows 5 / 20 * 40 = 10.
        progressMax = actor3DCount * 2
        Me._import.startProgress("Exporting model", CUInt(progressMax))
        Dim hasNormals As Boolean = refGeom3D.VerticesHaveNormals
        FarAwayActorTransformations = New Dictionary(Of Integer, Vector3)()
        ' Geometry node keys whose bounding box lies beyond the threshold; only the keys are read
        ' later.
        Dim farAwayNodes As New Dictionary(Of Geometry3DNodeKey, Boolean)()

        Try
            ' With no 3D actors all three 3D passes are skipped, but the 2D actors are still
            ' exported.
            If actor3DCount <> 0 Then
                Application.ReportDebug("3D actors to export: " & actor3Ds.Count.ToString())

                'step 1: create placeholder parts for the geometries of the 3D actors
                For Each actor3DKey As Actor3DKey In actor3Ds
                    Dim currentActor As Actor3D = Nothing
                    ' Actors that are not found or have no geometry are skipped and do not advance
                    ' progress.
                    If refGeom3D.Actors.TryGetActor(actor3DKey, currentActor) AndAlso currentActor.HasGeometry Then
                        Dim geoms3D As List(Of Geometry3DNodeBase) = Nothing
                        ' CollectLeafNodes returns at most one node per actor, so this inner loop
                        ' runs at most once.
                        If CollectLeafNodes(currentActor, geoms3D) Then
                            RenderedActors.Add(currentActor)
                            For Each geomNode As Geometry3DNodeBase In geoms3D
                                Dim leafNodes As ReadOnlyCollection(Of Geometry3DLeafNode) = geomNode.GetLeafNodes()
                                If leafNodes IsNot Nothing AndAlso leafNodes.Count <> 0 Then
                                    Dim partCount As UInteger = 0
                                    ' The first actor that uses a geometry key creates its
                                    ' placeholder. Later actors go to the Else branch and only
                                    ' share an existing batch map.
                                    If Not placeholderParts.ContainsKey(geomNode.Key) Then
                                        Dim triangleCount As Integer = 0
                                        ' A geometry with no triangles gets no placeholder and is
                                        ' not recorded. The next actor using the same key tries
                                        ' again and also creates nothing.
                                        triangleCount = geomNode.ResolvedGeometryStorageInfo.TriangleCount
                                        If triangleCount > 0 Then
                                            Dim vertexCount As Integer = 0
                                            For Each leaf As Geometry3DLeafNode In leafNodes
                                                ' Placeholder sizes are value counts. For example,
                                                ' 1,000 unique vertices and 500 triangles reserve
                                                ' 3,000 vertex values and 1,500 indices.
                                                vertexCount += leaf.UniqueVertexCountWithNormals()
                                            Next
                                            ' Any one limit is enough to trigger batching. For
                                            ' example, 60 leaves with only 10,000 triangles are
                                            ' batched because the leaf count exceeds 50.
                                            If vertexCount > 150000 OrElse triangleCount > 33333 OrElse leafNodes.Count > 50 Then
                                                Dim batchInfo As Tuple(Of UInteger, Double(), UInteger()) = Nothing
                                                Dim batches As Dictionary(Of Integer, List(Of Geometry3DNodeBase)) = Nothing
                                                BuildBatches(view, currentActor, geomNode, leafNodes, batchInfo, batches)
                                                ' BuildBatches leaves batchInfo as Nothing when the
                                                ' actor has no mother row. The placeholder is then
                                                ' created with a part count of 0.
                                                If batchInfo IsNot Nothing Then
                                                    batchInfos.Add(geomNode, batchInfo)
                                                    partCount = batchInfo.Item1
                                                    batchedLeafNodes.Add(geomNode.KeyValue, batches)
                                                End If
                                            Else
                                                ' An unbatched geometry gets one group per leaf,
                                                ' matching the per-leaf material entries that
                                                ' CollectActor3DNodes builds in step 2.
                                                partCount = Convert.ToUInt32(leafNodes.Count)
                                            End If
                                            Dim boundingBox As AxisAlignedBoundingBox = Nothing
                                            ' Transformation nodes have no box here. They get no
                                            ' placeholder and are not added to placeholderParts,
                                            ' so step 3 never fills them.
                                            If TryGetAabb3D(geomNode, boundingBox) Then
                                                Dim isFarAway As Boolean = ExceedsThreshold(boundingBox, FarDistanceThreshold)
                                                If isFarAway Then
                                                    farAwayNodes.Add(geomNode.Key, False)
                                                End If
                                                ' Bounds are ordered as minimum X, Y, Z followed by
                                                ' maximum X, Y, Z.
                                                Dim bounds As Double() = New Double(5) {}
                                                If isFarAway Then
                                                    ' Only axes whose minimum passes the threshold are
                                                    ' rebased to start at 0, keeping their extent. For
                                                    ' example, X from 2,500,000 to 2,500,040 becomes 0
                                                    ' to 40, while a Y range of 10 to 20 stays as it is.
                                                    If System.Math.Abs(boundingBox.XMin) > FarDistanceThreshold Then
                                                        bounds(0) = 0
                                                        bounds(3) = boundingBox.XMax - boundingBox.XMin
                                                    Else
                                                        bounds(0) = boundingBox.XMin
                                                        bounds(3) = boundingBox.XMax
                                                    End If
                                                    If System.Math.Abs(boundingBox.YMin) > FarDistanceThreshold Then
                                                        bounds(1) = 0
                                                        bounds(4) = boundingBox.YMax - boundingBox.YMin
                                                    Else
                                                        bounds(1) = boundingBox.YMin
                                                        bounds(4) = boundingBox.YMax
                                                    End If
                                                    If System.Math.Abs(boundingBox.ZMin) > FarDistanceThreshold Then
                                                        bounds(2) = 0
                                                        bounds(5) = boundingBox.ZMax - boundingBox.ZMin
                                                    Else
                                                        bounds(2) = boundingBox.ZMin
                                                        bounds(5) = boundingBox.ZMax
                                                    End If
                                                Else
                                                    bounds(0) = boundingBox.XMin
                                                    bounds(1) = boundingBox.YMin
                                                    bounds(2) = boundingBox.ZMin
                                                    bounds(3) = boundingBox.XMax
                                                    bounds(4) = boundingBox.YMax
                                                    bounds(5) = boundingBox.ZMax
                                                End If
                                                ' The geometry key string is the part name.
                                                ' Components in step 2 and createNewPart3 in step 3
                                                ' use the same name to refer to this part.
                                                Me._import.createNewPlaceholderPart(geomNode.Key.ToString(), CUInt(vertexCount * 3), CUInt(triangleCount * 3), partCount, bounds)
                                                placeholderParts.Add(geomNode.Key, geomNode)
                                            End If
                                        End If
                                    Else
                                        ' The geometry already has a placeholder from an earlier
                                        ' actor. Its counts are recomputed with the same limits
                                        ' only to decide whether its batch map must also be listed
                                        ' under this actor's key.
                                        Dim sharedTriangleCount As Integer = 0
                                        sharedTriangleCount = geomNode.ResolvedGeometryStorageInfo.TriangleCount
                                        Dim sharedVertexCount As Integer = 0
                                        For Each leaf As Geometry3DLeafNode In leafNodes
                                            sharedVertexCount += leaf.UniqueVertexCountWithNormals()
                                        Next
                                        If sharedVertexCount > 150000 OrElse sharedTriangleCount > 33333 OrElse leafNodes.Count > 50 Then
                                            Dim existingBatches As Dictionary(Of Integer, List(Of Geometry3DNodeBase)) = Nothing
                                            If batchedLeafNodes.TryGetValue(geomNode.KeyValue, existingBatches) Then
                                                LeafNodesByActor.Add(actor3DKey.Value, existingBatches)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            progress += 1
                            ' Progress uses the actor-pass scale, so steps 1 and 2 together fill
                            ' at most the first 40 points.
                            Me._import.stepProgress(CUInt(progress / progressMax * 40))
                        End If
                    End If
                Next

                Application.ReportDebug("Placeholder parts created: " & placeholderParts.Count.ToString())

                'step 2: create the components of the 3D actors
                For Each actor3DKey As Actor3DKey In actor3Ds
                    Dim currentActor As Actor3D = Nothing
                    If refGeom3D.Actors.TryGetActor(actor3DKey, currentActor) AndAlso currentActor.HasGeometry Then
                        Dim geoms3D As List(Of Geometry3DNodeBase) = Nothing
                        If CollectLeafNodes(currentActor, geoms3D) Then
                            For Each geomNode As Geometry3DNodeBase In geoms3D
                                Dim leafNodes As ReadOnlyCollection(Of Geometry3DLeafNode) = geomNode.GetLeafNodes()
                                If leafNodes Is Nothing OrElse leafNodes.Count = 0 Then
                                    Continue For
                                End If
                                ' The actor's matrix is copied element by element so the
                                ' translation edits below do not change the actor itself.
                                Dim transformation As Double() = New Double(15) {}
                                If currentActor.HasTransformation Then
                                    For index As Integer = 0 To 15
                                        transformation(index) = currentActor.TransformationMatrix(index)
                                    Next
                                Else
                                    transformation = CType(identityMatrix.Clone(), Double())
                                End If
                                ' For far-away geometry, ApplyOffsetMatrix multiplies the
                                ' transformation by a translation equal to the box minima on the
                                ' axes beyond the threshold. This gives back the shift that step 3
                                ' removes from the vertices.
                                If farAwayNodes.ContainsKey(geomNode.Key) Then
                                    Dim moveVector As New Vector3()
                                    Dim boundingBox As AxisAlignedBoundingBox = Nothing
                                    ' A node without a box gets no component, just as it got no
                                    ' placeholder.
                                    If Not TryGetAabb3D(geomNode, boundingBox) Then
                                        Continue For
                                    End If
                                    transformation = ApplyOffsetMatrix(transformation, moveVector, boundingBox, FarDistanceThreshold)
                                    FarAwayActorTransformations.Add(actor3DKey.Value, moveVector)
                                End If
                                ' The global model offset is taken off the translation. For
                                ' example, a translation X of 100 with an offset X of 40 becomes
                                ' 60.
                                transformation(12) = transformation(12) - moveVectorX
                                transformation(13) = transformation(13) - moveVectorY
                                transformation(14) = transformation(14) - moveVectorZ
                                Dim materialArray As Double() = Nothing
                                Dim materialCount As UInteger = 0
                                Dim appearance As Double() = New Double(14) {}
                                Dim batchInfo As Tuple(Of UInteger, Double(), UInteger()) = Nothing
                                ' Batched geometry uses its batch materials. The component's
                                ' appearance is the first batch's material without its leading
                                ' index slot, and the material count is the batch count.
                                If batchInfos.TryGetValue(geomNode, batchInfo) Then
                                    materialArray = batchInfo.Item2
                                    materialCount = batchInfo.Item1
                                    Array.Copy(batchInfo.Item2, 1, appearance, 0, 14)
                                ElseIf Not CollectActor3DNodes(view, partTable, actor3DKey, geomNode, leafNodes, appearance, materialCount, materialArray) Then
                                    Continue For
                                End If
                                ' The component is named after the actor and references the part
                                ' by geometry key, so actors that share geometry produce several
                                ' components over one part.
                                Me._import.createNewComponent(geomNode.Key.ToString(), currentActor.Key.ToString(), "call", String.Empty, transformation, appearance, 1, materialArray, materialCount, Nothing)
                            Next
                            progress += 1
                            Me._import.stepProgress(CUInt(progress / progressMax * 40))
                        End If
                    End If
                Next

                ' All components are committed before any part receives real geometry.
                Me._import.commitScene()
                ' Step 3 restarts progress with one step per placeholder and maps it onto the
                ' range 40 to 100.
                progressMax = placeholderParts.Count
                progress = 0

                'step 3: fill the placeholder parts with their geometry
                For Each geomNode As Geometry3DNodeBase In placeholderParts.Values
                    Dim offsetX As Double = 0.0
                    Dim offsetY As Double = 0.0
                    Dim offsetZ As Double = 0.0
                    Dim aABB As AxisAlignedBoundingBox = Nothing
                    If Not TryGetAabb3D(geomNode, aABB) Then
                        Continue For
                    End If
                    ' The offsets repeat the rebasing used for the placeholder bounds: each far
                    ' axis is read relative to its minimum, and near axes keep an offset of 0.
                    If farAwayNodes.ContainsKey(geomNode.Key) Then
                        If System.Math.Abs(aABB.XMin) > FarDistanceThreshold Then
                            offsetX = aABB.XMin
                        End If
                        If System.Math.Abs(aABB.YMin) > FarDistanceThreshold Then
                            offsetY = aABB.YMin
                        End If
                        If System.Math.Abs(aABB.ZMin) > FarDistanceThreshold Then
                            offsetZ = aABB.ZMin
                        End If
                    End If
                    Dim vertices As Single() = Nothing
                    Dim normals As Single() = Nothing
                    Dim indices As UInteger() = Nothing
                    Dim edgeIndices As UInteger() = Nothing
                    Dim vertexValueCount As UInteger = 0
                    Dim indexCount As UInteger = 0
                    Dim edgeIndexCount As UInteger = 0
                    Convert.ToInt32(indexCount / 3)
                    Dim groupSizes As UInteger() = Nothing
                    Dim groupCount As UInteger = 0
                    If TryGetGeometryArrays(geomNode, offsetX, offsetY, offsetZ, vertices, normals, indices, edgeIndices, groupSizes, vertexValueCount, indexCount, edgeIndexCount, groupCount) Then
                        Dim batchInfo As Tuple(Of UInteger, Double(), UInteger()) = Nothing
                        ' For batched parts, the group sizes become the per-batch index counts and
                        ' the group count becomes the batch count, matching the part count given
                        ' to the placeholder.
                        If batchInfos.TryGetValue(geomNode, batchInfo) Then
                            groupSizes = batchInfo.Item3
                            groupCount = batchInfo.Item1
                        End If
                        ' Vertex and index arrays hold values, so dividing by 3 gives the vertex
                        ' and triangle counts for the debug summary; CInt rounds any fraction.
                        vertexTotal += CInt(vertexValueCount / 3)
                        triangleTotal += CInt(indexCount / 3)
                        Me._import.createNewPart3(geomNode.Key.ToString(), vertices, normals, Nothing, vertexValueCount, indices, indexCount, groupSizes, groupCount, Nothing, 0UI, edgeIndices, edgeIndexCount, WSGeometryType.triangleSet)
                        ' The arrays are released after each part so large geometry is not held
                        ' while the next part is read.
                        vertices = Nothing
                        normals = Nothing
                        indices = Nothing
                        edgeIndices = Nothing
                    End If
                    progress += 1
                    Me._import.stepProgress(CUInt(40 + progress / progressMax * 60))
                Next
            End If

            'add 2D actors and their grids
            If refGeom2D IsNot Nothing AndAlso count2D > 0 Then
                For Each actor2DKey As Actor2DKey In actor2Ds
                    Dim currentActor2D As Actor2D = Nothing
                    Dim motherRow As RowView = Nothing
                    motherRow = view.GetActor2DMotherRow(actor2DKey)
                    ' A 2D actor is exported only when it has a mother row, that row has no 3D
                    ' reference geometry, its model row references no row with 2D or 3D geometry,
                    ' and the actor exists.
                    If motherRow IsNot Nothing AndAlso Not motherRow.HasReferenceGeometry3D AndAlso Not HasReferencedGeometry(motherRow.ModelRow) AndAlso refGeom2D.Actors.TryGetActor(actor2DKey, currentActor2D) Then
                        Dim geoms2D As List(Of Geometry2DNodeBase) = Nothing
                        If CollectLeafNodes2D(currentActor2D, geoms2D) Then
                            For Each geom2D As Geometry2DNodeBase In geoms2D
                                Dim leafNodes2D As ReadOnlyCollection(Of Geometry2DLeafNode) = geom2D.GetLeafNoddes()
                                If leafNodes2D Is Nothing OrElse leafNodes2D.Count = 0 Then
                                    Continue For
                                End If
                                ' A single grid-line leaf makes the whole node export as a grid.
                                ' Otherwise the node becomes point-set parts.
                                If HasGridLineLeaves(leafNodes2D) Then
                                    Dim gridMaterial As Double() = Nothing
                                    ' When the view has no material for the actor, grids fall back
                                    ' to black. The color channels sit in positions 3 to 5 as
                                    ' fractions of 255.
                                    If Not ActorHelper.TryGetMaterialFor2D(view, currentActor2D.Key, leafNodes2D, gridMaterial) Then
                                        Dim black As Color = Color.Black
                                        gridMaterial = New Double() {0, 0, 0, Convert.ToSingle(black.R / 255), Convert.ToSingle(black.G / 255), Convert.ToSingle(black.B / 255), 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, -1044736.0, 0.5}
                                    End If
                                    ' The model's global offset is passed on so grid translations
                                    ' are reduced by it just as 3D translations are.
                                    ExportActor2D(Me._import, _webStep.getDocument(), currentActor2D, gridMaterial, New Vector3(moveVectorX, moveVectorY, moveVectorZ))
                                    RenderedActors.Add(currentActor2D)
                                Else
                                    Dim material As Double() = Nothing
                                    ' The fallback for non-grid nodes is red, so red.R / 255 puts
                                    ' 1 in the first color slot and 0 in the other two.
                                    If Not ActorHelper.TryGetMaterialFor2D(view, currentActor2D.Key, leafNodes2D, material) Then
                                        Dim red As Color = Color.Red
                                        Dim maxValue As UInteger = UInteger.MaxValue
                                        material = New Double() {0, 0, 0, Convert.ToSingle(red.R / 255), Convert.ToSingle(red.G / 255), Convert.ToSingle(red.B / 255), 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, Convert.ToDouble(maxValue), 5}
                                    End If
                                    ExportNodes2D(Me._import, currentActor2D, material, New Vector3(moveVectorX, moveVectorY, moveVectorZ))
                                    RenderedActors.Add(currentActor2D)
                                End If
                            Next
                        End If
                    End If
                Next
                Me._import.commitScene()
            End If
        Catch ex As Exception
            Application.ReportError("exportModel", ex)
        End Try

        Me._import.stopProgress()

        RaiseEvent ExportCompleted()

        Application.ReportDebug(String.Format("Overall exported model counts: {0} vertices, {1} triangles, {2} of 3000 Actor3Ds with {3} Geom3Ds", vertexTotal.ToString(), triangleTotal.ToString(), actor3Ds.Count.ToString(), placeholderParts.Count.ToString()))

        ' Instance references and the control are cleared after every export, while the shared
        ' result tables stay available through the shared properties until the next export.
        Me._import = Nothing
        Me._simpleImport = Nothing
        Me._modelPlayer = Nothing
        _webStep = Nothing
        batchedLeafNodes.Clear()
        batchedLeafNodes = Nothing
    End Sub

    ''' <summary>
    ''' Returns True as soon as any leaf carries a grid line; an empty collection gives False.
    ''' </summary>
    Friend Shared Function HasGridLineLeaves(leafNodes As ReadOnlyCollection(Of Geometry2DLeafNode)) As Boolean
        For Each leafNode As Geometry2DLeafNode In leafNodes
            If TypeOf leafNode.GeometryItem Is Geometry2DGridLine Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Creates one grid per actor in the given document and registers it in the grid table. The
    ''' actor's top transformation, or identity when it has none, is combined with each node's
    ''' non-identity transformation. Each leaf gets its own copy with the move vector taken off its
    ''' translation, and every grid-line leaf is exported into the grid. The collected line names
    ''' are then recorded per actor and per name.
    ''' </summary>
    Friend Shared Sub ExportActor2D(importer As IImport, document As ICF_3dDocument, actor As Actor2D, material As Double(), moveVector As Vector3)
        Dim geoms2D As List(Of Geometry2DNodeBase) = Nothing
        Dim defaultMatrix As Double() = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
        Dim dimension2Dname As String = String.Empty
        Dim topTransformation As Double() = actor.TopNode.Transformation
        Dim attributeSet As New HashSet(Of String)()
        Dim proxyGrid As ICF_Grid = document.createGrid()
        gridTable.Add(actor.Key.Value, proxyGrid)
        ' The returned id is not stored.
        proxyGrid.getId()
        Dim matrix42 As Double() = New Double(15) {}
        If topTransformation Is Nothing Then
            matrix42 = defaultMatrix
        Else
            For n As Integer = 0 To 15
                matrix42(n) = topTransformation(n)
            Next
        End If

        Dim actor2DTransformationMatrix As New Matrix4(matrix42)

        If CollectLeafNodes2D(actor, geoms2D) Then
            For Each geom2D As Geometry2DNodeBase In geoms2D
                Dim leafNodes As ReadOnlyCollection(Of Geometry2DLeafNode) = geom2D.GetLeafNoddes()

                If leafNodes Is Nothing OrElse leafNodes.Count = 0 Then
                    Continue For
                End If

                Dim nodeMatrix As Matrix4 = Nothing
                If geom2D.Transformation IsNot Nothing AndAlso Not ActorHelper.IsIdentityMatrix(geom2D.Transformation) Then
                    ' The actor matrix is multiplied by the node matrix. An identity or missing
                    ' node transformation leaves a copy of the actor matrix.
                    nodeMatrix = actor2DTransformationMatrix * New Matrix4(geom2D.Transformation)
                Else
                    nodeMatrix = New Matrix4(actor2DTransformationMatrix.[Get]())
                End If

                For Each leafNode As Geometry2DLeafNode In leafNodes
                    Dim geometryItem As Geometry2DItemBase = leafNode.GeometryItem
                    Dim newMatrix As Matrix4 = Nothing
                    ' A fresh copy for each leaf keeps one leaf's translation edits, including the
                    ' far-away shift added in ExportGridLine, from reaching the next leaf.
                    newMatrix = New Matrix4(nodeMatrix.[Get]())
                    newMatrix.[Get]()(12) = nodeMatrix.[Get]()(12) - moveVector.mX
                    newMatrix.[Get]()(13) = nodeMatrix.[Get]()(13) - moveVector.mY
                    newMatrix.[Get]()(14) = nodeMatrix.[Get]()(14) - moveVector.mZ

                    If TypeOf geometryItem Is Geometry2DGridLine Then
                        Dim lineName As String = String.Empty
                        ' lineName is passed by reference down to createGridLine, and whatever
                        ' value comes back is stored in the set; identical names collapse into one
                        ' entry.
                        ExportGridLine(importer, actor, proxyGrid, leafNode, DirectCast(geometryItem, Geometry2DGridLine), newMatrix.[Get](), material, lineName)
                        attributeSet.Add(lineName)
                    End If
                Next

                ' The set object is registered once per actor, so names added for later nodes of
                ' the same actor also appear in that registered set.
                If attributeSet.Count > 0 Then
                    If Not LayerNameSets.ContainsKey(actor.Key.Value.ToString()) Then
                        LayerNameSets.Add(actor.Key.Value.ToString(), attributeSet)
                    End If

                    For Each attribute As String In attributeSet
                        ' The first actor to produce a line name keeps it; later actors with that
                        ' name are ignored.
                        If Not NameToIdMap.ContainsKey(attribute) Then
                            NameToIdMap.Add(attribute, actor.Key.Value.ToString())
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds one grid line from a leaf. When its box is far away, each far axis minimum is added
    ''' to the translation and also passed as the offset for reading the line points, so the line is
    ''' stored near the origin and placed back by its transformation. The point-set part is created
    ''' once per leaf key. The grid line's start and end points are the first and last three values
    ''' of the line array, so that array must hold at least one point.
    ''' </summary>
    Private Shared Sub ExportGridLine(importer As IImport, actor As Actor2D, grid As ICF_Grid, leafNode As Geometry2DLeafNode, gridLine As Geometry2DGridLine, transformation As Double(), material As Double(), ByRef name As String)
        Dim lineArrays As Single() = Nothing
        Dim identifiers As UInteger() = Nothing
        Dim aABB As AxisAlignedBoundingBox = Nothing
        ' The result is not checked; TryGetAabb2D always returns True.
        TryGetAabb2D(leafNode, aABB)

        Dim isFarAway As Boolean = ExceedsThreshold(aABB, FarDistanceThreshold)

        Dim movVecX As Double = 0
        Dim movVecY As Double = 0
        Dim movVecZ As Double = 0

        If isFarAway Then
            If System.Math.Abs(aABB.XMin) > FarDistanceThreshold Then
                movVecX = aABB.XMin
                transformation(12) = transformation(12) + movVecX
            End If
            If System.Math.Abs(aABB.YMin) > FarDistanceThreshold Then
                movVecY = aABB.YMin
                transformation(13) = transformation(13) + movVecY
            End If
            If System.Math.Abs(aABB.ZMin) > FarDistanceThreshold Then
                movVecZ = aABB.ZMin
                transformation(14) = transformation(14) + movVecZ
            End If
            ' The indexer overwrites any earlier entry for the actor, so a later far-away leaf
            ' replaces what an earlier one stored.
            FarAwayActorTransformations(actor.Key.Value) = New Vector3(transformation(12), transformation(13), transformation(14))
        End If

        'relocate the grid line to match the 0 coordinate point
        Dim moveVector3 As New Vector3(movVecX, movVecY, movVecZ)
        ' The same shift that was added to the translation is passed as the offset for reading
        ' this leaf's line points.
        leafNode.GetLineArrays(moveVector3, lineArrays, identifiers)

        ' A zero result means no part with this name exists yet, so a leaf shared by several grid
        ' lines is uploaded only once.
        If importer.partExists(leafNode.KeyValue.ToString()) = 0 Then
            importer.createNewPart3(leafNode.KeyValue.ToString(), lineArrays, Nothing, Nothing, Convert.ToUInt32(lineArrays.Length), Nothing, 0UI, identifiers, Convert.ToUInt32(identifiers.Length), Nothing, 0UI, Nothing, 0UI, WSGeometryType.pointSet)
        End If

        Dim startPoint = New Single(2) {}
        Dim endPoint = New Single(2) {}

        startPoint(0) = lineArrays(0)
        startPoint(1) = lineArrays(1)
        startPoint(2) = lineArrays(2)

        ' With a six-value array, for example, the start is values 0 to 2 and the end is values 3
        ' to 5.
        endPoint(0) = lineArrays(lineArrays.Length - 3)
        endPoint(1) = lineArrays(lineArrays.Length - 2)
        endPoint(2) = lineArrays(lineArrays.Length - 1)

        ' The color arguments are black's channels as fractions of 255, which are all 0.
        grid.createGridLine(name, leafNode.KeyValue.ToString(), transformation, material, gridLine.Label, "call", 0UI, 8, &H10, 100, 150, 80, Convert.ToSingle(Color.Black.R / 255.0), Convert.ToSingle(Color.Black.G / 255.0), Convert.ToSingle(Color.Black.B / 255.0), startPoint, endPoint)
    End Sub

    ''' <summary>
    ''' Exports a non-grid 2D actor as point-set parts and components. The transformation starts
    ''' from the actor's top node, or identity when it has none, and is modified in place for each
    ''' node. CollectLeafNodes2D yields at most one node, so at most one far-away shift and one
    ''' offset subtraction are applied.
    ''' </summary>
    Friend Shared Sub ExportNodes2D(importer As IImport, actor As Actor2D, material As Double(), moveVector As Vector3)
        Dim geoms2D As List(Of Geometry2DNodeBase) = Nothing
        Dim defaultMatrix As Double() = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
        Dim topTransformation As Double() = actor.TopNode.Transformation
        Dim transformation As Double() = New Double(15) {}

        If topTransformation Is Nothing Then
            transformation = defaultMatrix
        Else
            For index As Integer = 0 To 15
                transformation(index) = topTransformation(index)
            Next
        End If

        If CollectLeafNodes2D(actor, geoms2D) Then
            For Each geom2D As Geometry2DNodeBase In geoms2D
                Dim leafNodes As ReadOnlyCollection(Of Geometry2DLeafNode) = geom2D.GetLeafNoddes()
                If leafNodes Is Nothing OrElse leafNodes.Count = 0 Then
                    Continue For
                End If

                Dim aABB As AxisAlignedBoundingBox = Nothing
                ' TryGetAabb2D always succeeds, so this Continue is never taken.
                If Not TryGetAabb2D(geom2D, aABB) Then
                    Continue For
                End If

                Dim isFarAway As Boolean = ExceedsThreshold(aABB, FarDistanceThreshold)
                Dim offsetX As Double = 0
                Dim offsetY As Double = 0
                Dim offsetZ As Double = 0

                ' Each far axis minimum moves from the point data into the translation. For
                ' example, an XMin of 3,000,000 adds 3,000,000 to translation X while the points
                ' are read with 3,000,000 taken off.
                If isFarAway Then
                    If System.Math.Abs(aABB.XMin) > FarDistanceThreshold Then
                        offsetX = aABB.XMin
                        transformation(12) = transformation(12) + offsetX
                    End If
                    If System.Math.Abs(aABB.YMin) > FarDistanceThreshold Then
                        offsetY = aABB.YMin
                        transformation(13) = transformation(13) + offsetY
                    End If
                    If System.Math.Abs(aABB.ZMin) > FarDistanceThreshold Then
                        offsetZ = aABB.ZMin
                        transformation(14) = transformation(14) + offsetZ
                    End If
                    ' Dictionary.Add throws if the actor already has an entry, for example one
                    ' written by a grid export of the same actor.
                    FarAwayActorTransformations.Add(actor.Key.Value, New Vector3(transformation(12), transformation(13), transformation(14)))
                End If

                ' The global model offset is removed after the far-away shift has been recorded,
                ' so the stored vector does not include it.
                transformation(12) = transformation(12) - moveVector.mX
                transformation(13) = transformation(13) - moveVector.mY
                transformation(14) = transformation(14) - moveVector.mZ

                Dim offset As New Vector3(offsetX, offsetY, offsetZ)
                ExportNode2D(importer, geom2D, offset, actor.Key.Value.ToString(), transformation, material)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates the point-set part once per node key, then adds a component named after the actor
    ''' that references it. A part reused later keeps the points read with the offset of its first
    ''' export.
    ''' </summary>
    Private Shared Sub ExportNode2D(importer As IImport, node As Geometry2DNodeBase, offset As Vector3, componentName As String, transformation As Double(), material As Double())
        If importer.partExists(node.KeyValue.ToString()) = 0 Then
            Dim lineArrays As Single() = Nothing
            Dim identifiers As UInteger() = Nothing
            node.GetLineArrays(offset, lineArrays, identifiers)
            importer.createNewPart3(node.KeyValue.ToString(), lineArrays, Nothing, Nothing, Convert.ToUInt32(lineArrays.Length), Nothing, 0UI, identifiers, Convert.ToUInt32(identifiers.Length), Nothing, 0UI, Nothing, 0UI, WSGeometryType.pointSet)
        End If

        importer.createNewComponent3(node.KeyValue.ToString(), componentName, "call", Nothing, transformation, material, 0, Nothing, Nothing, 0UI, Nothing, WSGeometryType.pointSet)
    End Sub

    ''' <summary>
    ''' Builds the per-leaf material table for one unbatched component. It allocates 15 values per
    ''' leaf; each block starts with the leaf's ordinal, and the remaining 14 values come from the
    ''' appearance of that leaf in the actor's mother row. For example, 3 leaves give 45 values,
    ''' with 0, 1 and 2 in slots 0, 15 and 30. The component appearance is the first leaf's material
    ''' without its index slot, with the last slot set to 0. It returns False only when the actor
    ''' has no mother row.
    ''' </summary>
    Friend Shared Function CollectActor3DNodes(ByVal view As ModelView, ByVal nodeTable As Dictionary(Of Integer, Dictionary(Of Geometry3DNodeBase, Integer)), ByVal actorKey As Actor3DKey, ByVal node As Geometry3DNodeBase, ByVal leafNodes As ReadOnlyCollection(Of Geometry3DLeafNode), ByRef appearance As Double(), ByRef materialCount As UInteger, ByRef materialArray As Double()) As Boolean
        Dim result As Boolean
        Dim motherRow As RowView = Nothing
        motherRow = view.GetActor3DMotherRow(actorKey)

        If motherRow Is Nothing Then
            result = False
        Else
            Dim componentId As Integer = 0
            Dim mother As Dictionary(Of Geometry3DNodeBase, Integer) = Nothing
            ' The per-actor leaf table is created once and shared by all nodes of the actor.
            If Not partTable.TryGetValue(actorKey.Value, mother) Then
                mother = New Dictionary(Of Geometry3DNodeBase, Integer)
                nodeTable.Add(actorKey.Value, mother)
            End If

            materialArray = New Double(leafNodes.Count * 15 - 1) {}
            materialCount = Convert.ToUInt32(leafNodes.Count)
            Dim counter As Integer = 0
            Dim firstSplittedGeom As Boolean = True
            For Each geom As Geometry3DNodeBase In leafNodes
                ' A leaf seen twice for the same actor is reported as an error but still gets a
                ' material entry.
                If Not mother.ContainsKey(geom) Then
                    mother.Add(geom, counter)
                Else
                    Application.ReportError("Two identical component key - geometry pairs were found during the export of ActorLeafNode array to a STEP file.")
                End If
                Dim tempAppearance As Double() = ActorHelper.GetMaterialArray(motherRow.GetAppearance3DNodeInfo(geom.Key), 1)

                If firstSplittedGeom Then
                    Dim tempAppear = New Double(14) {}
                    Dim arrayCounter As Integer = 1
                    Dim counter15 As Integer = 0
                    ' Copies every value after the index slot into the 15-slot appearance. A
                    ' 15-value material fills slots 0 to 13 before slot 14 is set to 0.
                    While arrayCounter < tempAppearance.Length
                        tempAppear(counter15) = tempAppearance(arrayCounter)
                        arrayCounter += 1
                        counter15 += 1
                    End While
                    tempAppear(14) = 0
                    appearance = tempAppear

                    firstSplittedGeom = False
                End If
                tempAppearance(0) = counter
                ' Exactly 15 values are copied per leaf, which matches the array size of 15 values
                ' per leaf allocated above.
                Array.Copy(tempAppearance, 0, materialArray, componentId, 15)
                componentId += 15
                counter += 1
            Next
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Move geometries which are very far away from (0,0,0) coordinates.
    ''' </summary>
    ''' <param name="boundingBox">Bounding box of actor leafs</param>
    Friend Shared Function ApplyOffsetMatrix(matrixValues As Double(), moveVector As Vector3, boundingBox As AxisAlignedBoundingBox, threshold As Double) As Double()
        Dim translateMat As Matrix4 = New Matrix4(matrixValues)
        Dim moveMatrix As New Matrix4()

        If System.Math.Abs(boundingBox.XMin) > threshold Then
            moveMatrix.[Get]()(12) = boundingBox.XMin
            moveVector.mX = boundingBox.XMin
        End If

        If System.Math.Abs(boundingBox.YMin) > threshold Then
            moveMatrix.[Get]()(13) = boundingBox.YMin
            moveVector.mY = boundingBox.YMin
        End If

        If System.Math.Abs(boundingBox.ZMin) > threshold Then
            moveMatrix.[Get]()(14) = boundingBox.ZMin
            moveVector.mZ = boundingBox.ZMin
        End If
        Return (translateMat * moveMatrix).[Get]()
    End Function

    ''' <summary>
    ''' Builds a translation by the given offset and post-multiplies it onto the matrix, the same
    ''' composition ApplyOffsetMatrix uses but for every axis.
    ''' </summary>
    Friend Shared Function TranslateMatrix(ByVal matrix As Matrix4, offset As Vector3) As Matrix4
        Dim translMat As Matrix4 = Nothing
        translMat = New Matrix4()
        translMat.[Get]()(12) = offset.mX
        translMat.[Get]()(13) = offset.mY
        translMat.[Get]()(14) = offset.mZ
        Return matrix * translMat
    End Function

    ''' <summary>
    ''' Only the minima are tested, and the comparison is strict. A box from 900,000 to 1,200,000 on
    ''' X is not far away, and a minimum of exactly the threshold is not either.
    ''' </summary>
    Friend Shared Function ExceedsThreshold(ByVal boundingBox As AxisAlignedBoundingBox, ByVal threshold As Double) As Boolean
        Dim isFarAway As Boolean

        If System.Math.Abs(boundingBox.XMin) > threshold OrElse System.Math.Abs(boundingBox.YMin) > threshold OrElse System.Math.Abs(boundingBox.ZMin) > threshold Then
            isFarAway = True
        Else
            isFarAway = False
        End If

        Return isFarAway
    End Function

    ''' <summary>
    ''' Transformation nodes return False with the box left untouched; every other node gives its
    ''' transformed box.
    ''' </summary>
    Friend Shared Function TryGetAabb3D(ByVal node As Geometry3DNodeBase, ByRef boundingBox As AxisAlignedBoundingBox) As Boolean
        Dim result As Boolean

        If Not TypeOf node Is Geometry3DTransformationNode Then
            boundingBox = node.AABBTransformed
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Always returns True with the node's transformed box; callers' failure branches are never
    ''' taken.
    ''' </summary>
    Friend Shared Function TryGetAabb2D(ByVal node As Geometry2DNodeBase, ByRef boundingBox As AxisAlignedBoundingBox) As Boolean
        boundingBox = node.AABBTransformed
        Return True
    End Function

    ''' <summary>
    ''' Picks the single geometry node exported for an actor. A leaf top node is copied without its
    ''' transformation, because the actor's matrix is applied through the component instead. A
    ''' branch contributes only its first child, and not at all when that child is a transformation
    ''' node. Returns False when nothing was picked, leaving nodes unchanged.
    ''' </summary>
    Friend Shared Function CollectLeafNodes(ByVal actor As Actor3D, ByRef nodes As List(Of Geometry3DNodeBase)) As Boolean
        Dim result As Boolean
        Dim refBnode As Geometry3DBranchNode = Nothing
        Dim geoms3D As List(Of Geometry3DNodeBase) = Nothing

        geoms3D = New List(Of Geometry3DNodeBase)()

        If TypeOf actor.TopNode Is Geometry3DLeafNode Then
            Dim geoms3D_COPY As Geometry3DLeafNode = DirectCast(actor.TopNode, Geometry3DLeafNode).GetCopyWithoutTransformation()
            geoms3D.Add(geoms3D_COPY)
        ElseIf TypeOf actor.TopNode Is Geometry3DBranchNode Then
            refBnode = DirectCast(actor.TopNode, Geometry3DBranchNode)
            If refBnode.Count > 0 AndAlso Not TypeOf refBnode.First Is Geometry3DTransformationNode Then
                geoms3D.Add(refBnode.First)
            End If
        End If

        If geoms3D.Count > 0 Then
            nodes = geoms3D
            result = True
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' The same selection for 2D actors, except that a branch's first child is taken whatever its
    ''' type.
    ''' </summary>
    Friend Shared Function CollectLeafNodes2D(ByVal actor As Actor2D, ByRef nodes As List(Of Geometry2DNodeBase)) As Boolean
        Dim geoms2D As List(Of Geometry2DNodeBase)
        Dim refGeomBnode As Geometry2DBranchNode
        Dim result As Boolean

        geoms2D = New List(Of Geometry2DNodeBase)()

        If TypeOf actor.TopNode Is Geometry2DLeafNode Then
            Dim refGeomLnode As Geometry2DLeafNode = DirectCast(actor.TopNode, Geometry2DLeafNode).GetCopyWithoutTransformation()
            geoms2D.Add(refGeomLnode)
        ElseIf TypeOf actor.TopNode Is Geometry2DBranchNode Then
            refGeomBnode = DirectCast(actor.TopNode, Geometry2DBranchNode)
            If refGeomBnode.Count > 0 Then
                geoms2D.Add(refGeomBnode.First)
            End If
        End If

        If geoms2D.Count > 0 Then
            nodes = geoms2D
            result = True
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Splits an oversized geometry into groups the importer can draw. Consecutive leaves with
    ''' equal appearance form runs, so non-adjacent leaves with the same material stay in separate
    ''' runs. Within a run, index counts accumulate until 150,000 vertices or 100,000 indices are
    ''' passed, at which point the batch before the current leaf is closed. Without a mother row
    ''' nothing is produced, and batchInfo and batches keep their incoming values.
    ''' </summary>
    Friend Shared Sub BuildBatches(ByVal view As ModelView, ByVal actor As Actor3D, ByVal node As Geometry3DNodeBase, ByVal leafNodes As ReadOnlyCollection(Of Geometry3DLeafNode), ByRef batchInfo As Tuple(Of UInteger, Double(), UInteger()), ByRef batches As Dictionary(Of Integer, List(Of Geometry3DNodeBase)))
        Dim materialDictionary As New Dictionary(Of Appearance3DInfo, List(Of Geometry3DLeafNode))()
        Dim motherRow As RowView = Nothing
        motherRow = view.GetActor3DMotherRow(actor.Key)

        If motherRow IsNot Nothing Then
            Dim currentMaterial As Appearance3DInfo = Nothing
            Dim firstGeom As Boolean = True

            Dim splittedParts As New List(Of Tuple(Of Appearance3DInfo, List(Of Geometry3DLeafNode)))()
            Dim sameMaterialLeaves As List(Of Geometry3DLeafNode) = Nothing
            For Each templeaf As Geometry3DLeafNode In leafNodes
                Dim currentAppearance As Appearance3DInfo = Nothing
                currentAppearance = motherRow.GetAppearance3DNodeInfo(templeaf.Key)

                If firstGeom Then
                    currentMaterial = currentAppearance
                    firstGeom = False
                    sameMaterialLeaves = New List(Of Geometry3DLeafNode)()
                    sameMaterialLeaves.Add(templeaf)
                ElseIf currentAppearance.Equals(currentMaterial) Then
                    'same material
                    sameMaterialLeaves.Add(templeaf)
                Else
                    'new material: end the last list of geometries associated with a material
                    splittedParts.Add(New Tuple(Of Appearance3DInfo, List(Of Geometry3DLeafNode))(currentMaterial, sameMaterialLeaves))
                    sameMaterialLeaves = New List(Of Geometry3DLeafNode)
                    sameMaterialLeaves.Add(templeaf)
                    currentMaterial = currentAppearance
                End If
            Next
            ' The last open run is added after the loop, so a single-material geometry yields
            ' exactly one run.
            splittedParts.Add(New Tuple(Of Appearance3DInfo, List(Of Geometry3DLeafNode))(currentMaterial, sameMaterialLeaves))

            Dim batchSizes As New List(Of UInteger)
            Dim batchMaterials As New Dictionary(Of Integer, Double())
            Dim batchIndex As Integer = 0

            ' Batches of one actor share one dictionary, and the batch index keeps counting across
            ' all runs of the node.
            If Not LeafNodesByActor.TryGetValue(actor.Key.Value, batches) Then
                batches = New Dictionary(Of Integer, List(Of Geometry3DNodeBase))
                LeafNodesByActor.Add(actor.Key.Value, batches)
            End If

            For Each tupleVariable As Tuple(Of Appearance3DInfo, List(Of Geometry3DLeafNode)) In splittedParts
                Dim vertexSum As Integer = 0
                Dim indexSum As UInteger = 0
                Dim batchNodes As List(Of Geometry3DNodeBase) = New List(Of Geometry3DNodeBase)()

                For n As Integer = 0 To tupleVariable.Item2.Count - 1
                    Dim leafNode2 As Geometry3DLeafNode = tupleVariable.Item2(n)
                    Dim leafVertexCount As Integer = 0
                    Dim leafIndexCount As UInteger = 0
                    leafIndexCount = Convert.ToUInt32(leafNode2.Geometry3DInfo.TriangleCount * 3)
                    leafVertexCount = leafNode2.UniqueVertexCountWithNormals()
                    vertexSum += leafVertexCount
                    indexSum += leafIndexCount
                    Dim splitSizes As UInteger() = Nothing
                    ' A single leaf over the limits first closes any batch in progress, then is
                    ' cut into equal index chunks. Each chunk is its own batch listing the same
                    ' leaf, and the counters restart at zero afterwards.
                    If leafVertexCount > 150000 Or leafIndexCount > 100000 Then
                        Dim materialArray As Double() = ActorHelper.GetMaterialArray(tupleVariable.Item1, 1)
                        If indexSum - leafIndexCount > 0 Then
                            batchSizes.Add(indexSum - leafIndexCount)
                            indexSum = leafIndexCount
                            vertexSum = leafVertexCount
                            batchMaterials.Add(batchIndex, materialArray)
                            batches.Add(batchIndex, batchNodes)
                            batchNodes = New List(Of Geometry3DNodeBase)
                            batchIndex += 1
                        End If

                        SplitIndexCount(leafIndexCount, splitSizes)
                        For splitIndex As Integer = 0 To splitSizes.Length - 1
                            batchSizes.Add(splitSizes(splitIndex))
                            batchMaterials.Add(batchIndex, materialArray)
                            batchNodes.Add(leafNode2)
                            batches.Add(batchIndex, batchNodes)
                            batchNodes = New List(Of Geometry3DNodeBase)
                            batchIndex += 1
                        Next

                        leafVertexCount = 0
                        leafIndexCount = 0
                        vertexSum = 0
                        indexSum = 0
                    ElseIf vertexSum > 150000 OrElse indexSum > 100000 Then
                        Dim materialArray As Double() = ActorHelper.GetMaterialArray(tupleVariable.Item1, 1)
                        batchSizes.Add(indexSum - leafIndexCount)
                        indexSum = leafIndexCount
                        vertexSum = leafVertexCount
                        batchMaterials.Add(batchIndex, materialArray)
                        batches.Add(batchIndex, batchNodes)
                        batchNodes = New List(Of Geometry3DNodeBase)
                        batchNodes.Add(leafNode2)
                        batchIndex += 1
                        leafVertexCount = 0
                        leafIndexCount = 0
                    Else
                        batchNodes.Add(leafNode2)
                    End If
                Next

                'add the last splitted part
                If batchNodes.Count > 0 Then
                    Dim materialArray As Double() = ActorHelper.GetMaterialArray(tupleVariable.Item1, 1)
                    batches.Add(batchIndex, batchNodes)
                    batchMaterials.Add(batchIndex, materialArray)
                    batchIndex += 1
                End If
                ' After an oversized leaf the counter is 0, so no extra size is added for the
                ' chunks already recorded.
                If indexSum > 0 Then
                    batchSizes.Add(indexSum)
                End If
                indexSum = 0
                vertexSum = 0
            Next

            Dim sizeArray() As UInteger = New UInteger(batchSizes.Count - 1) {}
            For u As Integer = 0 To batchSizes.Count - 1
                sizeArray(u) = batchSizes(u)
            Next

            Dim materialArrays As Double() = New Double(batchMaterials.Count * 15 - 1) {}
            For Each materialEntry As KeyValuePair(Of Integer, Double()) In batchMaterials
                ' Each batch takes 15 slots: slot 0 holds the batch index and the rest hold its
                ' material. For example, batch 2 writes 2 into slot 30 and its material into slots
                ' 31 to 44, assuming every material array has 15 values.
                Array.Copy(materialEntry.Value, 1, materialArrays, materialEntry.Key * materialEntry.Value.Length + 1, materialEntry.Value.Length - 1)
                materialArrays(materialEntry.Key * materialEntry.Value.Length) = materialEntry.Key
            Next

            ' The batch count is the number of recorded index sizes; it is used as both the
            ' placeholder part count and the component material count.
            batchInfo = New Tuple(Of UInteger, Double(), UInteger())(Convert.ToUInt32(batchSizes.Count), materialArrays, sizeArray)
        End If
    End Sub

    ''' <summary>
    ''' Fills an array with partCount copies of the chunk size that ComputeSplit chooses; any
    ''' remainder left by the flooring there is not assigned to a chunk.
    ''' </summary>
    Private Shared Sub SplitIndexCount(ByVal indexCount As UInteger, ByRef splitSizes As UInteger())
        Dim partCount As UInteger = 0
        Dim partSize As UInteger = 0
        ComputeSplit(indexCount, partCount, partSize)
        splitSizes = New UInteger(Convert.ToInt32(partCount - 1L)) {}
        Dim i As Integer = 0
        While i < partCount
            splitSizes(i) = Convert.ToUInt32(partSize)
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Divides by 3 at least once and again while the chunk is still 300,000 or more, tripling the
    ''' count each time. For example, 120,000 gives 3 chunks of 40,000, and 1,000,000 gives 333,333,
    ''' then 9 chunks of 111,111.
    ''' </summary>
    Private Shared Sub ComputeSplit(ByVal indexCount As UInteger, ByRef partCount As UInteger, ByRef partSize As UInteger)
        Dim nextSize As UInteger = 0
        partSize = indexCount
        partCount = 1
        Do
            nextSize = Convert.ToUInt32(System.Math.Floor(partSize / 3))
            partCount = Convert.ToUInt32(partCount * 3L)
            partSize = nextSize
        Loop While nextSize >= 300000
    End Sub

    ''' <summary>
    ''' Reads triangles, normals, indices, face indices and group sizes with the given offset taken
    ''' into account. Edges are derived from face indices only when there are any; otherwise
    ''' edgeIndices and its count keep their incoming values. The counts are array lengths, meaning
    ''' values rather than vertices, and the function always returns True.
    ''' </summary>
    Friend Shared Function TryGetGeometryArrays(ByVal node As Geometry3DNodeBase, ByVal offsetX As Double, ByVal offsetY As Double, ByVal offsetZ As Double, ByRef vertices As Single(), ByRef normals As Single(), ByRef indices As UInteger(), ByRef edgeIndices As UInteger(), ByRef groupSizes As UInteger(), ByRef vertexValueCount As UInteger, ByRef indexCount As UInteger, ByRef edgeIndexCount As UInteger, ByRef groupCount As UInteger) As Boolean
        Dim offset As Vector3 = New Vector3(offsetX, offsetY, offsetZ)
        Dim faceIndices As Integer() = Nothing
        node.GetTriangleAndFaceArraysWithNormals(offset, vertices, normals, indices, faceIndices, groupSizes)

        Dim edges As UInteger() = Nothing
        If faceIndices IsNot Nothing Then
            If faceIndices.Length > 0 Then
                ActorHelper.TryGetEdges(faceIndices, vertices, edges)
                edgeIndexCount = Convert.ToUInt32(edges.Length)
                edgeIndices = edges
            End If
        End If

        vertexValueCount = Convert.ToUInt32(vertices.Length)
        indexCount = Convert.ToUInt32(indices.Length)
        groupCount = Convert.ToUInt32(groupSizes.Length)
        Return True
    End Function

    ''' <summary>
    ''' Follows the view-content reference relation column of the model row and returns True as soon
    ''' as any referenced row has 2D or 3D reference geometry. A missing column or no referenced
    ''' rows gives False.
    ''' </summary>
    Private Function HasReferencedGeometry(ByVal modelRow As Row) As Boolean
        Dim referencedRows As RowCollection = Nothing
        Dim relationColumn As ColumnBase = Nothing

        relationColumn = modelRow.Table.Columns(LorrevanPredefinedClassifications.VIEW_CONTENT_REF_VIEW_RELATION_COL_NAME)

        If relationColumn IsNot Nothing AndAlso modelRow.Helper.TryGetReferencedRows(relationColumn.Key, referencedRows) AndAlso referencedRows.Count > 0 Then
            For Each referencedRow As Row In referencedRows
                If referencedRow.HasReferenceGeometry3D OrElse referencedRow.HasReferenceGeometry2D Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    '''<summary>Supported file extensions for the add-on.</summary>
    Public Function supportedExtensions() As String Implements IWebStepBridgeAddin.supportedExtensions
        ' The filter lists a pattern and its description separated by bars and ends with a double
        ' bar.
        Return "*.xml|SBimXML (*.xml)||"
    End Function

    ''' <summary>
    ''' Copies the model's 3D geometry offset into the three values; when the model has none, the
    ''' caller's values stay as they were.
    ''' </summary>
    Friend Shared Sub defineOffset(ByVal activeModel As Model, ByRef offsetX As Double, ByRef offsetY As Double, ByRef offsetZ As Double)
        Dim geomOFFSET As Vector3 = Nothing
        geomOFFSET = New Vector3()

        If activeModel.TryGetGeometry3DOffset(geomOFFSET) Then
            offsetX = geomOFFSET.mX
            offsetY = geomOFFSET.mY
            offsetZ = geomOFFSET.mZ
        End If
    End Sub

    ''' <summary>
    ''' Converts a value from the given unit into the model's 3D length unit. When no conversion
    ''' exists it warns and returns False, leaving convertedValue unchanged.
    ''' </summary>
    Private Function TryConvertLength(ByVal activeModel As Model, ByVal unit As LengthUnit, value As Single, ByRef convertedValue As Single) As Boolean
        If Application.UnitUtility.CanConvertMeasureValue(unit, activeModel.ReferenceGeometry3D.LengthUnit) Then
            convertedValue = CSng(Application.UnitUtility.ConvertMeasureValue(CDbl(value), unit, activeModel.ReferenceGeometry3D.LengthUnit))
            Return True
        Else
            Application.ReportWarning("The geometry unit and the model unit does not fit, no geometry import will be done! Changing measure unit is planned.")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a cube from the origin to size on every axis; for example, size 2 spans (0, 0, 0) to
    ''' (2, 2, 2).
    ''' </summary>
    Private Function CreatePositiveBox(ByVal sizeX As Single, ByVal size As Single, ByVal sizeZ As Single) As AxisAlignedBoundingBox
        Return New AxisAlignedBoundingBox(0, 0, 0, size, size, size)
    End Function

    ''' <summary>
    ''' Builds a cube centered on the origin, spanning from -size to size on every axis.
    ''' </summary>
    Private Function CreateCenteredBox(ByVal sizeX As Single, ByVal size As Single, ByVal sizeZ As Single) As AxisAlignedBoundingBox
        Return New AxisAlignedBoundingBox(-size, -size, -size, size, size, size)
    End Function
End Class
End Namespace
