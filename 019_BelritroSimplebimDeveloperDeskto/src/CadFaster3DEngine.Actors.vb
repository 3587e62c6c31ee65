' Loads reference-geometry actors into the embedded WebStep viewer, removes them again and updates
' their placement. For 3D actors, a part is built once per geometry node and then one component is
' placed per actor. For 2D actors, each actor is exported either as grid lines or as plain nodes.
' Far-away geometry is pulled toward the origin: the shift chosen per actor is stored in
' _actorOffsets, read back by SetTransformationMatrix and cleared by removeActors. Every placed
' actor is also recorded once in _actors, and the model's world offset is subtracted from every
' placement translation.
#Region "Imports"
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.[Double]
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports WebStep
Imports System.Math
#End Region

Partial Public Class CadFaster3DEngine
    Implements I3DComponent, ICF_NotificationEvent, ICF_Notification

#Region "Members"

    Private _camCenter() As Vector3

#End Region

#Region "Geometry Manipulation"

    ''' <summary>
    ''' Handles each geometry key in one of two ways. If the window already holds a part with that
    ''' key, only components are added for the actors. Otherwise the part's vertex data is built and
    ''' uploaded first, then one component is added per actor.
    ''' </summary>
    Public Sub addActors3D(
        ByVal ids As System.Collections.Generic.Dictionary(Of Geometry3DNodeKey, System.Collections.Generic.List(Of Actor3D))) Implements I3DComponent.addActors3D

        Dim currentModelView As ModelView = Me._hostPalette.ModelPlayer.ActiveModelView.ModelView
        Dim h As Double = 1.0
        Dim v As Double = 0.0
        ' Sixteen entries with 1 on the diagonal and 0 elsewhere, so this is the identity matrix,
        ' used for actors that carry no transformation of their own.
        Dim mat() As Double = {h, v, v, v, v, h, v, v, v, v, h, v, v, v, v, h}

        Dim fX As Double = 0.0
        Dim fY As Double = 0.0
        Dim fZ As Double = 0.0

        ' fX, fY and fZ are handed to defineOffset and then subtracted from entries 12 to 14 of
        ' each placement matrix further down.
        CadFasterBridge.defineOffset(Me._hostPalette.ModelPlayer.ActiveModel, fX, fY, fZ)

        For Each a As KeyValuePair(Of Geometry3DNodeKey, System.Collections.Generic.List(Of Actor3D)) In ids

            ' A positive result means the part geometry is already in the window, so no vertex
            ' arrays are rebuilt here.
            If DirectCast(Me._wepstepWindow, IImport).partExists(a.Key.Value.ToString) > 0 Then

                Dim bbox As Geometry3DNodeBase = Nothing
                If currentModelView.Model.ReferenceGeometry3D.Nodes.TryGetNode(a.Key, bbox) Then

                    Dim aaBBox As New AxisAlignedBoundingBox

                    If CadFasterBridge.TryGetAabb3D(bbox, aaBBox) Then

                        For Each actor As Actor3D In a.Value

                            ' The leaf list depends only on bbox, yet it is fetched again for each
                            ' actor of the key.
                            Dim leaf = bbox.GetLeafNodes

                            If leaf Is Nothing OrElse leaf.Count = 0 Then
                                ' An empty leaf list skips this entry, and the remaining
                                ' entries in ids are still processed.
                                Exit For
                            End If

                            Dim matAr() As Double = New Double(15) {}

                            ' Entries 12 to 14 of matAr are overwritten below, so the identity
                            ' fallback is a clone; writing into mat itself would carry one actor's
                            ' offsets into the next.
                            If actor.HasTransformation Then
                                Dim t As Integer = 0
                                Do
                                    matAr(t) = actor.TransformationMatrix(t)
                                    t = t + 1
                                Loop While t <= 15
                            Else
                                'für die Kompatibilitaet zur Vorversion einfach um eine Transfomationsmatrix ergänzen
                                matAr = CType(mat.Clone(), Double())
                            End If

                            ' Geometry whose bounding box lies beyond FarDistanceThreshold gets a
                            ' shifted matrix, and ApplyOffsetMatrix returns the shift it used in
                            ' c.
                            If CadFasterBridge.ExceedsThreshold(aaBBox, CadFasterBridge.FarDistanceThreshold) Then
                                Dim c As New Vector3
                                matAr = CadFasterBridge.ApplyOffsetMatrix(matAr, c,
                                                                          aaBBox, CadFasterBridge.FarDistanceThreshold)

                                ' SetTransformationMatrix applies this stored shift again on later
                                ' moves; removeActors deletes the entry.
                                Me._actorOffsets.Add(actor.Key.Value, c)

                            End If

                            ' Worked example: with fX = 1000 and a translation of 1500 in entry
                            ' 12, the component is placed at 500 on X.
                            matAr(12) = matAr(12) - fX
                            matAr(13) = matAr(13) - fY
                            matAr(14) = matAr(14) - fZ

                            Dim hatchMaterials() As Double = Nothing
                            Dim hatchColorSize As UInteger = 0
                            Dim colors() As Double = Nothing

                            ' The component is created, and the actor recorded, only when node
                            ' colours and materials could be collected for it.
                            If CadFasterBridge.CollectActor3DNodes(currentModelView, Me._nodeIndexMap, actor.Key, bbox, leaf, colors, hatchColorSize, hatchMaterials) Then
                                DirectCast(_wepstepWindow, IImport).createNewComponent3(a.Key.Value.ToString, actor.Key.Value.ToString, "", "", matAr, Nothing, 1, hatchMaterials, Nothing, hatchColorSize, Nothing, WSGeometryType.geometry3d)

                                If Not Me._actors.Contains(actor) Then Me._actors.Add(actor)
                            End If

                        Next
                    End If
                End If
            Else

                ' The part does not exist yet, so its geometry is built from the node's leaves
                ' before any components are placed.
                Dim bbox As Geometry3DNodeBase = Nothing

                If currentModelView.Model.ReferenceGeometry3D.Nodes.TryGetNode(a.Key, bbox) Then

                    Dim leaf = bbox.GetLeafNodes

                    If leaf Is Nothing OrElse leaf.Count = 0 Then
                        ' As above, this moves on to the next part key.
                        Continue For
                    End If

                    ' These stay 0 unless the box is far away. Then only the axes whose minimum
                    ' lies beyond the threshold are shifted. If only XMin is beyond it, xVector =
                    ' XMin and Y and Z are left unshifted.
                    Dim xVector As Double = 0
                    Dim yVector As Double = 0
                    Dim zVector As Double = 0

                    Dim aaBBox As New AxisAlignedBoundingBox

                    If CadFasterBridge.TryGetAabb3D(bbox, aaBBox) Then

                        Dim e As Boolean = CadFasterBridge.ExceedsThreshold(aaBBox, CadFasterBridge.FarDistanceThreshold)

                        If e Then
                            If Math.Abs(aaBBox.XMin) > CadFasterBridge.FarDistanceThreshold Then xVector = aaBBox.XMin
                            If Math.Abs(aaBBox.YMin) > CadFasterBridge.FarDistanceThreshold Then yVector = aaBBox.YMin
                            If Math.Abs(aaBBox.ZMin) > CadFasterBridge.FarDistanceThreshold Then zVector = aaBBox.ZMin

                        End If
                        Dim vtx_pos() As Single = Nothing
                        Dim nrm_pos() As Single = Nothing
                        Dim idx_pos() As UInteger = Nothing
                        Dim mat_pos() As UInteger = Nothing
                        Dim vtx_len As UInteger = 0
                        Dim idx_len As UInteger = 0
                        Dim matAmount As UInteger = 0

                        Dim hatchColors() As UInteger = Nothing

                        Dim hatchFingIndicesCount As UInteger = 0

                        ' The axis shifts are passed along with the node. The call fills the
                        ' vertex, normal, index and material arrays and their lengths, and nothing
                        ' is uploaded if it fails.
                        If CadFasterBridge.TryGetGeometryArrays(bbox, xVector, yVector, zVector,
                                                                vtx_pos, nrm_pos, idx_pos, mat_pos,
                                                                hatchColors, vtx_len, idx_len, matAmount, hatchFingIndicesCount) Then

                            Dim hatchPart As Tuple(Of UInteger, Double(), UInteger()) = Nothing

                            ' Large parts are split into batches. For example, 120000 vertices and
                            ' 120000 indices exceed the index limit of 100000, and so do 51 leaves
                            ' with small arrays. The hatch count and colours from BuildBatches
                            ' then replace those from TryGetGeometryArrays.
                            If vtx_len > 150000 OrElse idx_len > 100000 OrElse leaf.Count > 50 Then
                                Dim hatchIdx As Dictionary(Of Integer, List(Of Geometry3DNodeBase)) = Nothing
                                ' Batches are built from the key's first actor, so a.Value must
                                ' hold at least one actor here.
                                CadFasterBridge.BuildBatches(currentModelView, a.Value(0), bbox, leaf, hatchPart, hatchIdx)

                                If Not hatchPart Is Nothing Then
                                    hatchFingIndicesCount = hatchPart.Item1
                                    hatchColors = hatchPart.Item3
                                End If
                            End If

                            ' The part is registered under the geometry node key, and the
                            ' components created below refer to it by that same key.
                            DirectCast(_wepstepWindow, IImport).createNewPart3(bbox.Key.ToString, vtx_pos, nrm_pos, Nothing, vtx_len, idx_pos, idx_len, hatchColors, hatchFingIndicesCount, Nothing, 0, mat_pos, matAmount, WSGeometryType.geometry3d)

                            ' The vertex and index arrays are no longer needed once the part is
                            ' uploaded, so their references are dropped before the per-actor loop.
                            vtx_pos = Nothing
                            nrm_pos = Nothing
                            idx_pos = Nothing
                            mat_pos = Nothing

                            ' Each actor's placement is built as in the existing-part branch. The
                            ' far-distance test result e is taken from the whole node's box, so
                            ' either all actors of the key get an offset entry or none do.
                            For Each c As Actor3D In a.Value

                                Dim rootTrans() As Double = New Double(15) {}

                                If c.HasTransformation Then
                                    Dim t As Integer = 0
                                    Do
                                        rootTrans(t) = c.TransformationMatrix(t)
                                        t = t + 1
                                    Loop While t <= 15
                                Else
                                    'für die Kompatibilitaet zur Vorversion einfach um eine Transfomationsmatrix ergänzen
                                    rootTrans = CType(mat.Clone(), Double())
                                End If

                                If e Then
                                    Dim c2 As New Vector3
                                    rootTrans = CadFasterBridge.ApplyOffsetMatrix(rootTrans, c2,
                                                                                  aaBBox, CadFasterBridge.FarDistanceThreshold)

                                    Me._actorOffsets.Add(c.Key.Value, c2)

                                End If
                                rootTrans(12) = rootTrans(12) - fX
                                rootTrans(13) = rootTrans(13) - fY
                                rootTrans(14) = rootTrans(14) - fZ

                                Dim hatchMaterials() As Double = Nothing
                                Dim hatchColorSize2 As UInteger = 0
                                ' 15 colour entries. When batches exist, entries 0 to 13 come from
                                ' the batch materials and entry 14 stays 0.
                                Dim colors() As Double = New Double(14) {}

                                If Not hatchPart Is Nothing Then
                                    hatchMaterials = hatchPart.Item2
                                    hatchColorSize2 = hatchPart.Item1

                                    ' Element 0 of the batch materials is skipped. Source index 1
                                    ' goes to colors(0), and source index 14 goes to colors(13).
                                    Array.Copy(hatchPart.Item2, 1, colors, 0, 14)
                                Else
                                    ' Without batches, an actor whose colours cannot be collected
                                    ' gets no component and is not added to _actors; Continue For
                                    ' moves on to the next actor.
                                    If Not CadFasterBridge.CollectActor3DNodes(currentModelView, _nodeIndexMap, c.Key, bbox, leaf, colors, hatchColorSize2, hatchMaterials) Then Continue For
                                End If

                                ' The component name is taken from string resource 142.
                                DirectCast(_wepstepWindow, IImport).createNewComponent(bbox.Key.ToString, c.Key.ToString, ResourceStrings.StringLookup.GetString(142), "", rootTrans, colors, 1, hatchMaterials, hatchColorSize2, Nothing)

                                If Not Me._actors.Contains(c) Then Me._actors.Add(c)

                            Next
                        End If

                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Exports 2D actors whose node has leaves. If HasGridLineLeaves is true for the leaves, the
    ''' actors go through the grid-line exporter; otherwise they go through the node exporter. Each
    ''' path has its own fallback material when none can be found.
    ''' </summary>
    Public Sub addActors2D(
        ByVal ids As System.Collections.Generic.Dictionary(Of Geometry2DNodeKey, System.Collections.Generic.List(Of Actor2D))) Implements I3DComponent.addActors2D

        Dim currentModelView As ModelView = Me._hostPalette.ModelPlayer.ActiveModelView.ModelView

        Dim fX As Double = 0.0
        Dim fY As Double = 0.0
        Dim fZ As Double = 0.0

        CadFasterBridge.defineOffset(Me._hostPalette.ModelPlayer.ActiveModel, fX, fY, fZ)
        ' The world offset is passed to the exporters as a vector instead of being subtracted
        ' here.
        Dim worldoffset = New Vector3(fX, fY, fZ)
        For Each a As KeyValuePair(Of Geometry2DNodeKey, System.Collections.Generic.List(Of Actor2D)) In ids

            Dim node As Geometry2DNodeBase = Nothing
            If currentModelView.Model.ReferenceGeometry2D.Nodes.TryGetNode(a.Key, node) Then

                Dim lists As ReadOnlyCollection(Of Geometry2DLeafNode)
                DirectCast(_wepstepWindow, IImport).partExists(a.Key.Value.ToString)
                lists = node.GetLeafNoddes

                If Not lists Is Nothing AndAlso lists.Count <> 0 Then

                    ' The choice is made once per node, so all actors of a key take the same path.
                    If CadFasterBridge.HasGridLineLeaves(lists) Then

                        For Each actor_ As Actor2D In a.Value

                            Dim mat0() As Double = Nothing

                            ' Fallback material with 18 entries; black goes into entries 3 to 5 as
                            ' R, G and B scaled to the range 0 to 1.
                            If Not ActorHelper.TryGetMaterialFor2D(currentModelView, actor_.Key, lists, mat0) Then
                                Dim color0 As Drawing.Color = Drawing.Color.Black
                                mat0 = {0.0, 0.0, 0.0, Convert.ToSingle(color0.R / 255), Convert.ToSingle(color0.G / 255), Convert.ToSingle(color0.B / 255),
                                        0.0, 0.0, 0.0, 0.0,
                                        1.0, 0.0, 0.0, 0.0, 0.0, 1.0,
                                        -1044736, 0.5}

                            End If

                            CadFasterBridge.ExportActor2D(DirectCast(_wepstepWindow, IImport), _wepstepWindow.getDocument(), actor_, mat0, worldoffset)
                            If Not Me._actors.Contains(actor_) Then Me._actors.Add(actor_)

                        Next

                    Else
                        For Each actor_ As Actor2D In a.Value

                            Dim mat0() As Double = Nothing
                            ' Same layout as the grid fallback, with red giving 1, 0, 0 in entries
                            ' 3 to 5. Entry 16 holds UInteger.MaxValue converted to Double and
                            ' entry 17 holds 5.0.
                            If Not ActorHelper.TryGetMaterialFor2D(currentModelView, actor_.Key, lists, mat0) Then
                                Dim color0 As Drawing.Color = Drawing.Color.Red
                                Dim sc0 As UInteger = UInteger.MaxValue
                                mat0 = {0.0, 0.0, 0.0, Convert.ToSingle(color0.R / 255), Convert.ToSingle(color0.G / 255), Convert.ToSingle(color0.B / 255), 0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 0.0, 0.0, 0.0, 1.0, Convert.ToDouble(sc0), 5.0}
                            End If

                            CadFasterBridge.ExportNodes2D(DirectCast(_wepstepWindow, IImport), actor_, mat0, worldoffset)
                            If Not Me._actors.Contains(actor_) Then Me._actors.Add(actor_)

                        Next
                    End If

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' A key registered in _grids is removed as a grid, and any other key is deleted as a component
    ''' named by its key value. Actors that are neither 3D nor 2D are only dropped from _actors.
    ''' </summary>
    Public Sub removeActors(
        ByVal ids As System.Collections.Generic.List(Of ActorBase)) Implements I3DComponent.removeActors

        For Each a As ActorBase In ids

            Dim gr As ICF_Grid = Nothing
            Dim actor3D As Actor3D = Nothing
            Dim actor2D As Actor2D = Nothing

            If TypeOf a Is Actor3D Then
                actor3D = DirectCast(a, Actor3D)
                ' A grid and a component never both get removed for one key; the grid lookup wins.
                If Me._grids.TryGetValue(actor3D.Key.Value, gr) Then
                    DirectCast(Me._wepstepWindow, ICF_3dDocument).removeGrid(gr.getId)
                Else
                    DirectCast(_wepstepWindow, ICF_3dDocument).deleteComponent(actor3D.Key.Value.ToString)
                End If

                ' Clearing the offset keeps a later re-add of the same key from meeting an old
                ' entry.
                If Me._actorOffsets.ContainsKey(actor3D.Key.Value) Then Me._actorOffsets.Remove(actor3D.Key.Value)

            ElseIf TypeOf a Is Actor2D Then
                actor2D = DirectCast(a, Actor2D)
                If Me._grids.TryGetValue(actor2D.Key.Value, gr) Then
                    DirectCast(Me._wepstepWindow, ICF_3dDocument).removeGrid(gr.getId)
                Else
                    DirectCast(_wepstepWindow, ICF_3dDocument).deleteComponent(actor2D.Key.Value.ToString)
                End If

                If Me._actorOffsets.ContainsKey(actor2D.Key.Value) Then Me._actorOffsets.Remove(actor2D.Key.Value)
            End If

            If Me._actors.Contains(a) Then Me._actors.Remove(a)

        Next

    End Sub

    Public Sub offsetFrustumPlanes(ByVal offset As Double) Implements I3DComponent.offsetFrustumPlanes

    End Sub

    ''' <summary>
    ''' The window's snapshot is read back from the clipboard, so the result is Nothing if no image
    ''' landed there, and the call needs an STA thread as Clipboard does.
    ''' </summary>
    Public Function takeSnapShot() As Bitmap Implements I3DComponent.takeSnapShot

        Call Me._wepstepWindow.takeSnapshot()

        Return Clipboard.GetImage

    End Function

    ''' <summary>
    ''' Sizes the viewer control to fill its parent.
    ''' </summary>
    Public Sub resize(parentWidth As Integer, parentHeight As Integer) Implements I3DComponent.resize
        Me._wepstepControl.Size = New Size(parentWidth, parentHeight)
    End Sub

    ''' <summary>
    ''' Applies a new transformation to a component or to all lines of a grid. A stored
    ''' far-distance offset is applied first, then the camera center for the viewport is
    ''' subtracted. viewport must be a valid index into _modelOffsets.
    ''' </summary>
    Public Sub SetTransformationMatrix(ByVal viewport As Integer, ByVal id As Integer, ByVal matrix As Matrix4) Implements I3DComponent.SetTransformationMatrix

        Dim ic3d As ICF_3dComponent = Nothing

        Dim gridlines As HashSet(Of String) = Nothing
        Dim gr As ICF_Grid = Nothing

        Dim val As Vector3 = Nothing

        ' val stays Nothing for actors that were placed without a far-distance offset.
        Me._actorOffsets.TryGetValue(id, val)
        Dim hatchColors() As Single

        If Me.TryGetComponent(id, ic3d) Then

            ' Both branches subtract the same viewport offset, and the stored shift, when present,
            ' is applied first. For example, a translation of 250 on X with a viewport offset of
            ' 100 ends at 150.
            If Not val Is Nothing Then

                matrix = CadFasterBridge.TranslateMatrix(matrix, val)

                matrix.Get(12) = matrix.Get(12) - Me._modelOffsets(viewport).mX
                matrix.Get(13) = matrix.Get(13) - Me._modelOffsets(viewport).mY
                matrix.Get(14) = matrix.Get(14) - Me._modelOffsets(viewport).mZ
            Else
                matrix.Get(12) = matrix.Get(12) - Me._modelOffsets(viewport).mX
                matrix.Get(13) = matrix.Get(13) - Me._modelOffsets(viewport).mY
                matrix.Get(14) = matrix.Get(14) - Me._modelOffsets(viewport).mZ
            End If

            ' The component is handed back through ReleaseComponent once its new matrix is set.
            ic3d.setTransformation(matrix.Get)
            Me.ReleaseComponent(ic3d)

        ElseIf Me.TryGetViewportComponentNames(id, gr, gridlines) Then
            ' A three-entry array left at zero is passed for both colour arguments of each grid
            ' line.
            ReDim hatchColors(2)

            If Not val Is Nothing Then
                matrix = CadFasterBridge.TranslateMatrix(matrix, val)
            End If

            matrix.Get(12) = matrix.Get(12) - Me._modelOffsets(viewport).mX
            matrix.Get(13) = matrix.Get(13) - Me._modelOffsets(viewport).mY
            matrix.Get(14) = matrix.Get(14) - Me._modelOffsets(viewport).mZ

            For Each line As String In gridlines
                gr.setGridLineTransformation(line, matrix.Get, hatchColors, hatchColors)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns True when any of the box's minimum X, Y or Z lies farther than FarDistanceThreshold
    ''' from zero. This is the same per-axis test that addActors3D uses to pick shift axes.
    ''' </summary>
    Private Function isOnXYPlane(ByVal actor3D As Actor3D) As Boolean
        Dim mybbox As AxisAlignedBoundingBox = actor3D.AABB

        If Abs(mybbox.XMin) > CadFasterBridge.FarDistanceThreshold OrElse Abs(mybbox.YMin) > CadFasterBridge.FarDistanceThreshold OrElse Abs(mybbox.ZMin) > CadFasterBridge.FarDistanceThreshold Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Restores an actor's own stored transformation. Only 3D actors that have a transformation are
    ''' affected; others are left as they are.
    ''' </summary>
    Public Sub resetTransformation(ByVal viewport As Integer, ByVal actorKey As Integer) Implements I3DComponent.resetTransformation

        Dim actor3D As Actor3D = Nothing
        Dim component As ICF_3dComponent = Nothing
        Dim gr As ICF_Grid = Nothing

        Dim gridlines As HashSet(Of String) = Nothing
        Dim hatchColors() As Single

        If Me._referenceGeometry.Actors.TryGetActor(New Actor3DKey(actorKey), actor3D) Then
            If actor3D.HasTransformation Then

                ' Components are reset through SetComponentTransformation, and grids are handled
                ' inline below.
                If Me.TryGetComponent(actor3D.Key.Value, component) Then
                    Me.SetComponentTransformation(actor3D, component)
                    Me.ReleaseComponent(component)
                ElseIf Me.TryGetViewportComponentNames(actor3D.Key.Value, gr, gridlines) Then

                    ReDim hatchColors(2)

                    Dim mat As New Matrix4(actor3D.TransformationMatrix)
                    ' Far-away actors get their matrix rebuilt through BuildActorTransformation
                    ' before the viewport offset is removed, matching the shift applied when they
                    ' were added.
                    If Me.isOnXYPlane(actor3D) Then
                        mat = Me.BuildActorTransformation(actor3D, mat)
                    End If

                    ' The viewport's model offset is subtracted last, as in
                    ' SetTransformationMatrix, so grid lines land in the same frame as the
                    ' components.
                    mat.Get(12) = mat.Get(12) - Me._modelOffsets(viewport).mX
                    mat.Get(13) = mat.Get(13) - Me._modelOffsets(viewport).mY
                    mat.Get(14) = mat.Get(14) - Me._modelOffsets(viewport).mZ

                    For Each line As String In gridlines
                        gr.setGridLineTransformation(line, mat.Get, hatchColors, hatchColors)
                    Next
                End If
            End If
        End If

    End Sub
#End Region

End Class
