' Represents one side of a prism and builds the surfaces that cover it, from model elements or as
' virtual surfaces where no element lies. An element's geometry is moved into the side's
' horizontal frame and projected onto the side plane. The projection is then intersected with the
' side face, and each piece is stored in the shared surface collection. The virtual-surface and
' extrusion methods read that collection as it stands when they are called, so element surfaces
' must be added through TryAddSurface first. Every temporary geometry instance made along the way
' is collected and removed before TryAddSurface returns.
#Region " Using "

Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

#End Region

Namespace BoundedPrismModel

#Region " PrismSide "

    ''' <summary>
    ''' Identity, ordering and hashing all delegate to Key, so two sides with equal keys are
    ''' interchangeable in sets and sorted lists. Disposing a side disposes its surfaces and
    ''' detaches it from its owning collection.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{DebuggerDisplayValue}")>
    Public Class PrismSide
        Implements IEquatable(Of PrismSide)
        Implements IComparable(Of PrismSide)
        Implements IDisposable

        ''' <summary>
        ''' Sole basis of CompareTo, Equals and GetHashCode; changing it while the side sits in a
        ''' hashed collection would lose the entry.
        ''' </summary>
        Private _key As PrismSideKey

        ''' <summary>
        ''' Owning collection; Prism is reached through it. Dispose removes this side from it and
        ''' then clears it, after which Prism can no longer be read.
        ''' </summary>
        Private _parent As PrismSideCollection

        ''' <summary>
        ''' Filled by TryAddSurface and the virtual-surface methods, and read by the geometry
        ''' methods. Dispose sets it to Nothing, so Surfaces returns Nothing afterwards.
        ''' </summary>
        Private _surfaces As PrismSideSurfaceCollection

        Private ReadOnly _position As Placement3D

#Region " Members needed for CreateVirtualSideSurfaces "

        ''' <summary>
        ''' The side's face as exposed through Face; every 2D test, boolean operation and extrusion
        ''' here works on _faceInXYPlane instead.
        ''' </summary>
        Private ReadOnly _face As Face

        ''' <summary>
        ''' The side face in the side's local frame. Its outer boundary is read both as positions
        ''' and, at indices 3 to 5, as a direction, so the distance helpers expect six values per
        ''' vertex. All clipping, overlap and extrusion works against this face.
        ''' </summary>
        Private ReadOnly _faceInXYPlane As Face

        ''' <summary>
        ''' Bounds of the side that element boxes are compared with in AreOverlappingAABBs, after
        ''' those boxes are moved by matrices prefixed with _horizontalMatrix.
        ''' </summary>
        Private ReadOnly _AABB As AxisAlignedBoundingBox

        ''' <summary>
        ''' The side plane. Its normal decides along which axis AreOverlappingAABBs widens the side
        ''' box and which faces HasValidFaces accepts, and TryCreateShadow projects onto it.
        ''' </summary>
        Private ReadOnly _plane As Plane

        ''' <summary>
        ''' Placement set on every prism actor created by the CreateGeometryFor methods, so their
        ''' extrusions built in the local 2D frame land in place.
        ''' </summary>
        Private ReadOnly _actorMatrix As Matrix4

        ''' <summary>
        ''' Passed with every surface added to the collection, whether bound to an element or
        ''' virtual.
        ''' </summary>
        Private ReadOnly _localPlacementMatrix As Matrix4

        ''' <summary>
        ''' Premultiplied onto each actor or opening matrix so that element geometry lands in the
        ''' same frame as _faceInXYPlane and _AABB before it is tested or projected.
        ''' </summary>
        Private ReadOnly _horizontalMatrix As Matrix4

        ''' <summary>
        ''' Compared in ClipOpening with parent face normals that were rotated by
        ''' _originalInversedMatrix times the parent matrix.
        ''' </summary>
        Private ReadOnly _normalInLocalCoordinates As Vector3

        ''' <summary>
        ''' Compared with element face directions by TryCheckFillDirection and
        ''' CheckBuildingElementDirection, using the 0.965 cosine threshold.
        ''' </summary>
        Private ReadOnly _normalInGlobalCoordinates As Vector3

        ''' <summary>
        ''' Used only in ClipOpening, where it brings parent face normals into the frame of
        ''' _normalInLocalCoordinates.
        ''' </summary>
        Private ReadOnly _originalInversedMatrix As Matrix4

        ''' <summary>
        ''' Decides which element kinds TryAddSurface accepts for this side; several branches reject
        ''' on horizontal sides and one rejects on non-horizontal sides.
        ''' </summary>
        Private ReadOnly _isHorizontal As Boolean

#End Region

        ''' <summary>
        ''' Makes Dispose(Boolean) do its cleanup once; repeated calls do nothing.
        ''' </summary>
        Private disposedValue As Boolean

        Public ReadOnly Property ActorMatrix() As Matrix4

            Get
                Return _actorMatrix
            End Get

        End Property

        Public ReadOnly Property Face() As Face

            Get
                Return _face
            End Get

        End Property

        Public ReadOnly Property Key() As PrismSideKey

            Get
                Return _key
            End Get

        End Property

        ''' <summary>
        ''' Reads through _parent, so it throws once Dispose has cleared the parent.
        ''' </summary>
        Public ReadOnly Property Prism() As Prism

            Get
                Return _parent.Prism
            End Get

        End Property

        ''' <summary>
        ''' Returns Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property Surfaces() As PrismSideSurfaceCollection

            Get
                Return _surfaces
            End Get

        End Property

        Public ReadOnly Property Position() As Placement3D

            Get
                Return _position
            End Get

        End Property

        ''' <summary>
        ''' Runs the clipper variant with openings not used.
        ''' </summary>
        Public Sub CreateVirtualSideSurfacesWithClipper(modelView As DataModelView.ModelView)

            Me.CreateVirtualSideSurfacesWithClipper(modelView, False)

        End Sub

        ''' <summary>
        ''' Covers the part of the side face that existing surfaces leave bare. The faces of the
        ''' current surfaces are combined and taken away from _faceInXYPlane, and each remaining
        ''' piece becomes its own surface with no building element. Example: a 4 by 3 side with one
        ''' surface over its left 1 by 3 strip leaves a 3 by 3 piece, which is added as one virtual
        ''' surface. With no surfaces yet, the whole side face becomes one virtual surface.
        ''' </summary>
        Public Sub CreateVirtualSideSurfacesWithClipper(modelView As DataModelView.ModelView, useOpenings As Boolean)

            Dim faces As List(Of Face) = Nothing
            Dim clippedFaces As List(Of Face)
            Dim surface As PrismSideSurface = Nothing

            clippedFaces = New List(Of Face)

            ' The faces are copied into a list before anything is added, so the new virtual
            ' surfaces are neither part of the subtraction nor added while _surfaces is being
            ' enumerated.
            For Each surface In _surfaces
                clippedFaces.Add(surface.Face)
            Next

            If clippedFaces.Count > 0 Then
                ' The return value is ignored. On failure faces stays Nothing, and the guard below
                ' then adds nothing.
                If ActorHelper.TryBooleanOperation2DClipper(_faceInXYPlane, clippedFaces, useOpenings, True, ActorHelper.BooleanOperationType.Difference, ActorHelper.BooleanOperationType.Union, faces) Then
                End If
            Else
                ' With nothing to subtract, the full side face is the remainder.
                faces = New List(Of Face)
                faces.Add(_faceInXYPlane)
            End If

            If faces IsNot Nothing AndAlso faces.Count > 0 Then

                For Each remainingFace As Face In faces
                    Dim tmpFaces As List(Of Face) = New List(Of Face)
                    tmpFaces.Add(remainingFace)
                    ' One surface per remaining piece, so two disjoint remnants give two surfaces.
                    ' BoundingElement(Nothing) marks them as tied to no element, unlike the
                    ' surfaces TryAddSurface creates.
                    surface = Surfaces.Add(New BoundingElement(Nothing), tmpFaces, _localPlacementMatrix)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Runs the full overload with no precomputed face direction and with the inner-surface
        ''' check on.
        ''' </summary>
        Public Function TryAddSurface(modelView As DataModelView.ModelView, owlModel As Int64, buildingElement As Row, containedObjects As RowCollection, hasNormals As Boolean, tolerance As Double, curtainWallItemTolerance As Double, offsetForOpenings As Double) As Boolean
            Return Me.TryAddSurface(modelView, owlModel, buildingElement, Nothing, containedObjects, hasNormals, True, tolerance, curtainWallItemTolerance, offsetForOpenings)
        End Function

        ''' <summary>
        ''' Runs the full overload with openings not used in the final 2D intersection.
        ''' </summary>
        Public Function TryAddSurface(modelView As DataModelView.ModelView, owlModel As Int64, buildingElement As Row, buildingElementLargestFaceDirection As Vector3, containedObjects As RowCollection, hasNormals As Boolean, checkInnerSurface As Boolean, tolerance As Double, curtainWallItemTolerance As Double, offsetForOpenings As Double) As Boolean
            Return Me.TryAddSurface(modelView, owlModel, buildingElement, buildingElementLargestFaceDirection, containedObjects, hasNormals, checkInnerSurface, tolerance, curtainWallItemTolerance, offsetForOpenings, False)
        End Function

        ''' <summary>
        ''' From the identities of the element's table, picks the row that supplies geometry
        ''' (parentRow), the row whose shape is projected (openingRow) and the tolerance. It may
        ''' reject at once, based on side orientation or element direction. It then builds
        ''' transformed geometry instances in the side's horizontal frame, projects them onto the
        ''' side plane and intersects the projection with the side face. Each piece becomes a
        ''' surface bound to buildingElement. It returns True only when at least one piece was
        ''' added. Every early False return happens before any instance is created.
        ''' </summary>
        Public Function TryAddSurface(modelView As DataModelView.ModelView, owlModel As Int64, buildingElement As Row, buildingElementLargestFaceDirection As Vector3, containedObjects As RowCollection, hasNormals As Boolean, checkInnerSurface As Boolean, tolerance As Double, curtainWallItemTolerance As Double, offsetForOpenings As Double, useOpenings As Boolean) As Boolean

            Dim helper As ActorHelper
            Dim actors As List(Of Actor3D)
            Dim parentRow As Row
            Dim openingRow As Row
            Dim tolerance_calc As Double
            Dim hasOpening As Boolean
            Dim useContainedObjects As Boolean
            Dim instancesToRemove As List(Of Long)
            Dim shadowInstances As Long()
            Dim transformedInstances As List(Of Long)
            Dim addSurface As Boolean

            ' Used only by TryCheckFillDirection below.
            helper = New ActorHelper()

            actors = Nothing
            parentRow = Nothing
            openingRow = Nothing
            tolerance_calc = 0
            hasOpening = False

            useContainedObjects = False
            instancesToRemove = New List(Of Long)

            ' A non-empty collection of contained objects selects this branch. Its contents are
            ' replaced further down by the rows the element references through the fills
            ' relationship, so only its presence matters here.
            If containedObjects IsNot Nothing AndAlso containedObjects.Count > 0 Then

                useContainedObjects = True

                ' Items of the table kind tested here get the separate curtain-wall tolerance;
                ' everything else on this path uses the general tolerance.
                If buildingElement.Table.Identities.Contains("") Then
                    tolerance_calc = curtainWallItemTolerance
                Else
                    tolerance_calc = tolerance
                End If

                parentRow = buildingElement
                openingRow = buildingElement

            ElseIf buildingElement.Table.Identities.Contains("") OrElse buildingElement.Table.Identities.Contains("") Then

                tolerance_calc = tolerance

                ' When the fill has no opening, or its opening voids nothing, the fill itself is
                ' projected with the curtain-wall tolerance. Otherwise IsStandaloneFill has
                ' already set the opening and the element it voids, and that opening is clipped
                ' against its parent below.
                If IsStandaloneFill(buildingElement, parentRow, openingRow) Then
                    parentRow = buildingElement
                    openingRow = buildingElement
                    tolerance_calc = curtainWallItemTolerance
                Else
                    ' Depending on which of two identities the voided element's table has, a
                    ' horizontal side or a non-horizontal side rejects it.
                    If parentRow.Table.Identities.Contains("") Then
                        If _isHorizontal Then
                            Return False
                        End If
                    ElseIf parentRow.Table.Identities.Contains("") AndAlso Not _isHorizontal Then
                        Return False
                    End If

                    hasOpening = True
                End If

                ' A supplied direction is trusted as it is; without one, the direction is derived
                ' from the element's own largest face. Either way the direction must lie within
                ' about 15 degrees of the side normal or of its opposite, since the cosine limit
                ' is 0.965.
                If buildingElementLargestFaceDirection IsNot Nothing Then
                    If Not CheckBuildingElementDirection(buildingElementLargestFaceDirection) Then
                        Return False
                    End If
                ElseIf buildingElement IsNot Nothing AndAlso Not TryCheckFillDirection(buildingElement, helper) Then
                    Return False
                End If

            ElseIf buildingElement.Table.Identities.Contains("") Then

                tolerance_calc = tolerance

                ' HasFills returns True when the element is filled, when its relationship columns
                ' are missing, or when it voids nothing; all of these reject. Otherwise parentRow
                ' becomes the voided element, and the element itself is the opening to clip.
                If HasFills(buildingElement, parentRow) Then
                    Return False
                End If

                ' Same orientation gate as in the fill branch: one kind of voided element is
                ' refused on horizontal sides, the other on non-horizontal sides.
                If parentRow.Table.Identities.Contains("") Then
                    If _isHorizontal Then
                        Return False
                    End If
                ElseIf parentRow.Table.Identities.Contains("") AndAlso Not _isHorizontal Then
                    Return False
                End If

                openingRow = buildingElement
                hasOpening = True

            ElseIf buildingElement.Table.Identities.Contains("") Then

                ' This kind projects its own geometry and uses the curtain-wall tolerance.
                tolerance_calc = curtainWallItemTolerance
                parentRow = buildingElement
                openingRow = buildingElement

            ElseIf buildingElement.Table.Identities.Contains("") Then

                ' This kind never contributes to horizontal sides.
                If _isHorizontal Then
                    Return False
                End If

                tolerance_calc = tolerance
                parentRow = buildingElement
                openingRow = buildingElement

            ElseIf buildingElement.Table.Identities.Contains("") Then

                ' The element is refused when any row it references through the relation tested
                ' here belongs to either of the two kinds below.
                Dim relatedRows As RowCollection = Nothing
                Dim hasRelatedElement As Boolean = False

                If buildingElement.Helper.TryGetReferencedRows("", relatedRows) Then
                    For Each relatedRow As Row In relatedRows
                        If relatedRow.Table.Identities.Contains("") Then
                            hasRelatedElement = True
                        ElseIf relatedRow.Table.Identities.Contains("") Then
                            hasRelatedElement = True
                        End If
                    Next
                End If

                If hasRelatedElement Then
                    Return False
                End If

                tolerance_calc = tolerance
                parentRow = buildingElement
                openingRow = buildingElement

            ElseIf buildingElement.Table.Identities.Contains("") Then

                ' This kind contributes only to horizontal sides.
                If Not _isHorizontal Then
                    Return False
                End If

                tolerance_calc = tolerance
                parentRow = buildingElement
                openingRow = buildingElement

            Else

                ' Every other kind projects its own geometry with the general tolerance.
                tolerance_calc = tolerance
                parentRow = buildingElement
                openingRow = buildingElement

            End If

            ' Starts as a single entry of 0. The opening and actor branches replace it when they
            ' create geometry, and only the contained-object branch can leave it empty, which
            ' skips the shadow step.
            shadowInstances = New Long(0) {}
            transformedInstances = New List(Of Long)

            ' Opening path: the opening is cut to the slab next to the parent face nearest this
            ' side. It is projected only when its box overlaps the side and one of its faces lies
            ' on the side plane.
            If hasOpening Then

                Dim clippingInstance As Long = 0
                Dim clippedInstanceAABB As AxisAlignedBoundingBox = Nothing
                Dim clippingInstances As New List(Of Long)
                Dim planeInstances As New List(Of Long)
                Dim clippedOpeningFaces As List(Of Face) = Nothing
                Dim openingTransformation As Matrix4 = Nothing

                If ClipOpening(openingRow, parentRow, hasNormals, checkInnerSurface, owlModel, tolerance_calc, offsetForOpenings, clippingInstance, clippedOpeningFaces, openingTransformation, clippedInstanceAABB, clippingInstances, planeInstances) Then

                    Dim transformation As Matrix4 = openingTransformation
                    ' The opening's own placement, as returned by ClipOpening, moved into the
                    ' side's horizontal frame.
                    Dim horizontalTransformation As Matrix4 = _horizontalMatrix * transformation

                    ' The cheap box test runs first; AndAlso skips the face test when the boxes
                    ' miss.
                    If AreOverlappingAABBs(horizontalTransformation, _AABB, clippedInstanceAABB, tolerance_calc) AndAlso HasValidFaces(clippedOpeningFaces, horizontalTransformation, tolerance_calc, hasNormals) Then

                        Dim transformedInstance As Long = 0
                        Dim transformationInstance As Long = 0

                        ' Wraps the clipped instance in the horizontal transformation. Both the
                        ' wrapper and the transformation are recorded for removal.
                        ActorHelper.TryCreateTransformationInstance(owlModel, clippingInstance, horizontalTransformation.Get(), transformedInstance, transformationInstance)

                        shadowInstances = New Long(0) {}
                        shadowInstances(0) = transformedInstance

                        instancesToRemove.Add(transformedInstance)
                        instancesToRemove.Add(transformationInstance)

                    End If

                End If

                ' Instances from ClipOpening are removed even when the slab did not overlap the
                ' side or ClipOpening returned False.
                If clippingInstance <> 0 Then
                    instancesToRemove.Add(clippingInstance)
                End If

                If clippingInstances IsNot Nothing Then
                    For Each instance As Long In clippingInstances
                        instancesToRemove.Add(instance)
                    Next
                End If

                If planeInstances IsNot Nothing Then
                    For Each instance As Long In planeInstances
                        instancesToRemove.Add(instance)
                    Next
                End If

            ElseIf useContainedObjects Then

                ' Geometry comes from the rows the element references through the fills
                ' relationship. These overwrite the containedObjects argument.
                If buildingElement.Helper.TryGetReferencedRows(ifc.IfcRelFillsElement, containedObjects) Then

                    For Each containedObject As Row In containedObjects

                        ' Each actor of each contained object is tested on its own. One that
                        ' misses the side, has no face on the side plane or cannot be turned into
                        ' a boundary instance is skipped without affecting the others.
                        If ActorHelper.TryGetActors(containedObject, buildingElement.Model, actors) Then

                            For Each actor As Actor3D In actors

                                Dim objectMatrix As New Matrix4(actor.TransformationMatrix)
                                Dim horizontalTransformation As Matrix4 = _horizontalMatrix * objectMatrix

                                ' Box overlap is tested before faces are extracted, so actors far
                                ' from the side cost only eight corner transforms.
                                If Not AreOverlappingAABBs(horizontalTransformation, _AABB, actor.AABB, tolerance_calc) Then
                                    Continue For
                                End If

                                Dim objectFaces As List(Of Face) = Nothing

                                If Not ActorHelper.TryGetFaceObjectsFromActor(actor, True, objectFaces) OrElse Not HasValidFaces(objectFaces, horizontalTransformation, tolerance_calc, hasNormals) Then
                                    Continue For
                                End If

                                Dim boundaryInstance As Long = 0

                                ' A boundary representation instance is built from the actor and
                                ' then wrapped in the transformation. All three instances are
                                ' recorded, so each is removed even when later steps fail.
                                If Not ActorHelper.TryCreateBoundaryRepresentationInstance(owlModel, actor, boundaryInstance) Then
                                    Continue For
                                End If

                                Dim transformedInstance As Long = 0
                                Dim transformationInstance As Long = 0

                                ActorHelper.TryCreateTransformationInstance(owlModel, boundaryInstance, horizontalTransformation.Get(), transformedInstance, transformationInstance)

                                ' Every accepted actor is gathered here, so all of them are
                                ' projected together in one shadow call.
                                transformedInstances.Add(transformedInstance)

                                instancesToRemove.Add(transformedInstance)
                                instancesToRemove.Add(transformationInstance)
                                instancesToRemove.Add(boundaryInstance)

                            Next

                        End If

                    Next

                End If

                ' The array is sized to the list and filled position by position. A list of {5, 0,
                ' 7} gives {5, 0, 7}, because zero entries keep their default. An empty list gives
                ' an empty array, which skips the shadow step.
                shadowInstances = New Long(transformedInstances.Count - 1) {}

                Dim index As Integer = 0

                For Each instance As Long In transformedInstances
                    If instance <> 0 Then
                        shadowInstances(index) = instance
                    End If
                    index += 1
                Next

            ElseIf ActorHelper.TryGetActors(parentRow, buildingElement.Model, actors) Then

                For Each actor As Actor3D In actors

                    Dim objectMatrix As New Matrix4(actor.TransformationMatrix)
                    Dim horizontalTransformation As Matrix4 = _horizontalMatrix * objectMatrix

                    If Not AreOverlappingAABBs(horizontalTransformation, _AABB, actor.AABB, tolerance_calc) Then
                        Continue For
                    End If

                    Dim objectFaces As List(Of Face) = Nothing

                    If Not ActorHelper.TryGetFaceObjectsFromActor(actor, True, objectFaces) Then
                        Continue For
                    End If

                    If Not HasValidFaces(objectFaces, horizontalTransformation, tolerance_calc, hasNormals) Then
                        Continue For
                    End If

                    Dim shadowActor As Actor3D = Nothing

                    ' When the parent and opening rows are the same, the tested actor itself is
                    ' projected. Otherwise the first actor of the opening row is projected with
                    ' its own matrix, while the tests above used the parent's actor.
                    If parentRow Is openingRow Then
                        shadowActor = actor
                    Else
                        Dim openingActors As List(Of Actor3D) = Nothing

                        If ActorHelper.TryGetActors(openingRow, buildingElement.Model, openingActors) Then
                            shadowActor = openingActors.First()
                            Dim openingMatrix As New Matrix4(shadowActor.TransformationMatrix)
                            horizontalTransformation = _horizontalMatrix * openingMatrix
                        End If
                    End If

                    If shadowActor Is Nothing Then
                        Continue For
                    End If

                    Dim boundaryInstance As Long = 0

                    If Not ActorHelper.TryCreateBoundaryRepresentationInstance(owlModel, shadowActor, boundaryInstance) Then
                        Continue For
                    End If

                    Dim transformedInstance As Long = 0
                    Dim transformationInstance As Long = 0

                    ActorHelper.TryCreateTransformationInstance(owlModel, boundaryInstance, horizontalTransformation.Get(), transformedInstance, transformationInstance)

                    ' Replaced for each accepted actor, so only the last accepted actor is
                    ' projected. The instances of earlier actors are still removed at the end.
                    shadowInstances = New Long(0) {}
                    shadowInstances(0) = transformedInstance

                    instancesToRemove.Add(transformedInstance)
                    instancesToRemove.Add(transformationInstance)
                    instancesToRemove.Add(boundaryInstance)

                Next

            End If

            addSurface = False

            If shadowInstances.Length > 0 Then

                Dim shadowFaces As List(Of Face) = Nothing
                Dim shadowInstance As Long = 0

                ' Projects the instances onto the side plane. Only the resulting 2D faces are
                ' needed, so the shadow instance is removed at once.
                If ActorHelper.TryCreateShadow(owlModel, shadowInstances, String.Empty, hasNormals, _plane, True, True, shadowFaces, shadowInstance) Then

                    ActorHelper.RemoveInstance(shadowInstance)

                    Dim clippedFaces As List(Of Face) = Nothing

                    ' Intersects the side face with the shadow, giving the parts of the side the
                    ' element covers.
                    If ActorHelper.TryBooleanOperation2D(owlModel, _faceInXYPlane, shadowFaces, False, useOpenings, ActorHelper.BooleanOperationType.Intersection, ActorHelper.BooleanOperationType.Union, clippedFaces) Then

                        ' An empty intersection means the shadow misses the face, so no surface is
                        ' added and False is returned.
                        If clippedFaces IsNot Nothing AndAlso clippedFaces.Count > 0 Then

                            For Each clippedFace As Face In clippedFaces
                                Dim surfaceFaces As List(Of Face) = New List(Of Face)
                                surfaceFaces.Add(clippedFace)
                                ' Surfaces are bound to buildingElement, not to parentRow. A fill
                                ' projected through its opening is therefore recorded under the
                                ' fill itself.
                                Surfaces.Add(New BoundingElement(buildingElement), surfaceFaces, _localPlacementMatrix)
                            Next

                            addSurface = True
                        Else
                            addSurface = False
                        End If

                    End If

                End If

            End If

            ' Cleanup runs whether or not a surface was added; the instances are removed in the
            ' order they were recorded.
            For Each instance As Long In instancesToRemove
                ActorHelper.RemoveInstance(instance)
            Next

            Return addSurface

        End Function

        ''' <summary>
        ''' Follows the same steps as CreateVirtualSideSurfacesWithClipper, but asks for
        ''' Intersection in place of Difference and passes False for openings. Each resulting piece
        ''' is added as a surface with no building element, and a side with no surfaces gets its
        ''' whole face.
        ''' </summary>
        Public Sub CreateVirtualSideSurfaces(modelView As DataModelView.ModelView)

            Dim faces As List(Of Face), clippedFaces As List(Of Face)

            faces = Nothing

            clippedFaces = New List(Of Face)

            For Each surface As PrismSideSurface In _surfaces
                clippedFaces.Add(surface.Face)
            Next

            If clippedFaces.Count > 0 Then

                ' The result is ignored; if the operation fails, faces stays Nothing and nothing
                ' is added.
                If ActorHelper.TryBooleanOperation2DClipper(_faceInXYPlane, clippedFaces, False, True, ActorHelper.BooleanOperationType.Intersection, ActorHelper.BooleanOperationType.Union, faces) Then

                End If
            Else
                faces = New List(Of Face)
                faces.Add(_faceInXYPlane)
            End If

            If faces IsNot Nothing AndAlso faces.Count > 0 Then

                For Each remainingFace As Face In faces

                    Dim tmpFaces As List(Of Face) = New List(Of Face)
                    tmpFaces.Add(remainingFace)
                    Surfaces.Add(New BoundingElement(Nothing), tmpFaces, _localPlacementMatrix)

                Next
            End If

        End Sub

        ''' <summary>
        ''' Finds the normal of the largest face of an element's actor, for passing to TryAddSurface
        ''' as the precomputed direction. Only the last actor returned is examined. Each face is
        ''' moved into the frame ActorHelper builds from its own normal before its gross area is
        ''' measured. The normal is returned as stored on the face, without applying the actor's
        ''' rotation.
        ''' </summary>
        Public Shared Function TryGetLargestFaceDirection(buildingElement As Row, actorHelper As ActorHelper, ByRef largestFaceDirection As Vector3) As Boolean

            If buildingElement Is Nothing Then
                Return False
            End If

            Dim actors As List(Of Actor3D) = Nothing
            Dim actor3D As Actor3D = Nothing

            If Not ActorHelper.TryGetActors(buildingElement, buildingElement.Model, actors) Then
                Return False
            End If

            ' Each pass overwrites actor3D, so the last actor in the list is the one measured.
            For Each actor As Actor3D In actors

                Dim transformationMatrix = New Matrix4(actor.TransformationMatrix)

                actor3D = actor

            Next

            Dim largestFaces As List(Of Face) = Nothing

            If Not ActorHelper.TryGetFaceObjectsFromActor(actor3D, True, largestFaces) Then
                Return False
            End If

            Dim largestAreaVector As Vector3 = Nothing, largestArea As Double = 0, firstCheck As Boolean = True

            For Each objectFace As Face In largestFaces

                Dim transformedFace As Face = Nothing
                Dim zCoordinate As Double = 0
                Dim normal As Vector3 = Nothing

                ' Faces with no normal cannot be moved into their own frame and are skipped; if
                ' none have one, False is returned.
                If Not objectFace.TryGetNormal(normal) Then
                    Continue For
                End If

                Dim inversedMatrix = ActorHelper.Inverse(ActorHelper.GetMatrixFromNormal(normal))

                ActorHelper.GetTransformedFace(objectFace, inversedMatrix, False, transformedFace, zCoordinate)

                ' The first measurable face sets the baseline. The later comparison is strict, so
                ' on equal areas the earlier face wins. With areas 2, 6 and 6, the second face's
                ' normal is returned.
                If firstCheck Then
                    largestArea = transformedFace.GetGrossArea()
                    largestAreaVector = normal
                    firstCheck = False
                    Continue For
                End If

                Dim newGrossArea = transformedFace.GetGrossArea()

                If largestArea < newGrossArea Then
                    largestArea = newGrossArea
                    largestAreaVector = normal
                End If

            Next

            If largestAreaVector Is Nothing Then
                Return False
            End If

            largestFaceDirection = largestAreaVector

            Return True

        End Function

        ''' <summary>
        ''' Builds a box around the eight transformed corners of the input box. Under rotation it is
        ''' larger than the shape's tight bounds. Example: a unit square in x and y rotated 45
        ''' degrees about z spans x from -0.707 to 0.707, a width of 1.414.
        ''' </summary>
        Public Shared Function GetTransformedAABB(transformationMatrix As Matrix4, AABB As AxisAlignedBoundingBox) As AxisAlignedBoundingBox

            Dim AABBXMin As Double = 0
            Dim AABBYMin As Double = 0
            Dim AABBZMin As Double = 0
            Dim AABBXMax As Double = 0
            Dim AABBYMax As Double = 0
            Dim AABBZMax As Double = 0

            Dim vertices As Vector3()
            Dim firstCheck As Boolean
            Dim newVertex As Vector3

            ' All eight corners are needed, because after rotation any corner can become an
            ' extreme.
            vertices = New Vector3(7) {}

            vertices(0) = New Vector3(AABB.XMin, AABB.YMin, AABB.ZMin)
            vertices(1) = New Vector3(AABB.XMin, AABB.YMax, AABB.ZMin)
            vertices(2) = New Vector3(AABB.XMax, AABB.YMax, AABB.ZMin)
            vertices(3) = New Vector3(AABB.XMax, AABB.YMin, AABB.ZMin)
            vertices(4) = New Vector3(AABB.XMin, AABB.YMin, AABB.ZMax)
            vertices(5) = New Vector3(AABB.XMin, AABB.YMax, AABB.ZMax)
            vertices(6) = New Vector3(AABB.XMax, AABB.YMax, AABB.ZMax)
            vertices(7) = New Vector3(AABB.XMax, AABB.YMin, AABB.ZMax)

            firstCheck = True

            For index As Integer = 0 To 7
                newVertex = Nothing

                ' Points are transformed as row vectors, point times matrix, as everywhere else in
                ' this class.
                newVertex = vertices(index) * transformationMatrix

                ' The first corner seeds both the minimum and the maximum; CheckBounds then widens
                ' them.
                If firstCheck Then
                    AABBXMin = newVertex.mX
                    AABBYMin = newVertex.mY
                    AABBZMin = newVertex.mZ

                    AABBXMax = newVertex.mX
                    AABBYMax = newVertex.mY
                    AABBZMax = newVertex.mZ

                    firstCheck = False

                    Continue For
                End If

                CheckBounds(AABBXMin, AABBYMin, AABBZMin, AABBXMax, AABBYMax, AABBZMax, newVertex.mX, newVertex.mY, newVertex.mZ)

            Next

            Return New AxisAlignedBoundingBox(AABBXMin, AABBYMin, AABBZMin, AABBXMax, AABBYMax, AABBZMax)

        End Function

        ''' <summary>
        ''' Widens the running minimum and maximum on each axis to include the point; the values
        ''' stay unchanged when the point is already inside.
        ''' </summary>
        Private Shared Sub CheckBounds(ByRef XMin As Double, ByRef YMin As Double, ByRef ZMin As Double, ByRef XMax As Double, ByRef YMax As Double, ByRef ZMax As Double, X As Double, Y As Double, Z As Double)

            If XMin > X Then XMin = X
            If YMin > Y Then YMin = Y
            If ZMin > Z Then ZMin = Z
            If XMax < X Then XMax = X
            If YMax < Y Then YMax = Y
            If ZMax < Z Then ZMax = Z

        End Sub

        ''' <summary>
        ''' Extrudes the full side face by the extrusion distance, ignoring any surfaces, and places
        ''' the prism with _actorMatrix. The face's inner boundaries are passed as holes. The actor
        ''' argument is left unchanged when geometry creation fails.
        ''' </summary>
        Friend Sub CreateGeometryForSideOnly(modelView As DataModelView.ModelView, owlModel As Int64, spaceRow As Row, extrusion As Double, decimals As Integer, ByRef actor As Actor3D)

            Dim currentModel As Model = modelView.Model
            Dim openingOuterBoundaries As Double() = Nothing
            Dim openingInnerBoundaries As Long() = Nothing
            Dim verticesHaveNormals As Boolean = currentModel.ReferenceGeometry3D.VerticesHaveNormals
            Dim prismActor As Actor3D = Nothing

            ' The result is ignored; when there are no inner boundaries, both arrays stay Nothing
            ' and the prism gets no holes.
            _faceInXYPlane.TryGetInnerBoundariesArray2D(openingOuterBoundaries, openingInnerBoundaries)

            If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, _faceInXYPlane.OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                prismActor.SetTransformationMatrix(_actorMatrix.Get())

                actor = prismActor

            End If

        End Sub

        ''' <summary>
        ''' Extrudes a profile chosen from the existing surfaces. A single surface is extruded as it
        ''' is. Several are intersected with the side face, and the first resulting piece is
        ''' extruded. If that operation fails, or there are no surfaces, the whole side face is
        ''' extruded without holes, since the hole arrays are never filled on those paths.
        ''' </summary>
        Friend Sub CreateGeometryForSideBasedOnSideSurfaces(modelView As DataModelView.ModelView, owlModel As Int64, spaceRow As Row, extrusion As Double, decimals As Integer, ByRef actor As Actor3D)

            Dim currentModel As Model
            Dim openingOuterBoundaries As Double()
            Dim openingInnerBoundaries As Long()
            Dim clippedFaces As List(Of Face)

            currentModel = modelView.Model

            openingOuterBoundaries = Nothing
            openingInnerBoundaries = Nothing
            clippedFaces = Nothing

            Dim verticesHaveNormals As Boolean = currentModel.ReferenceGeometry3D.VerticesHaveNormals

            Dim faces As New List(Of Face)

            For Each surface As PrismSideSurface In _surfaces
                faces.Add(surface.Face)
            Next

            If faces.Count > 0 Then

                If faces.Count = 1 Then

                    Dim prismActor As Actor3D = Nothing

                    faces(0).TryGetInnerBoundariesArray2D(openingOuterBoundaries, openingInnerBoundaries)

                    If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, faces(0).OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                        prismActor.SetTransformationMatrix(_actorMatrix.Get())
                        actor = prismActor
                    End If

                ElseIf ActorHelper.TryBooleanOperation2DClipper(_faceInXYPlane, faces, False, True, ActorHelper.BooleanOperationType.Intersection, ActorHelper.BooleanOperationType.Union, clippedFaces) Then

                    ' Both branches extrude only the first clipped piece; any further pieces are
                    ' not extruded.
                    If clippedFaces.Count = 1 Then

                        clippedFaces(0).TryGetInnerBoundariesArray2D(openingOuterBoundaries, openingInnerBoundaries)

                        Dim prismActor As Actor3D = Nothing

                        If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, clippedFaces(0).OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                            prismActor.SetTransformationMatrix(_actorMatrix.Get())
                            actor = prismActor
                        End If

                    Else

                        clippedFaces(0).TryGetInnerBoundariesArray2D(openingOuterBoundaries, openingInnerBoundaries)

                        Dim prismActor As Actor3D = Nothing

                        If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, clippedFaces(0).OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                            prismActor.SetTransformationMatrix(_actorMatrix.Get())
                            actor = prismActor
                        End If

                    End If

                Else

                    Dim prismActor As Actor3D = Nothing

                    If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, _faceInXYPlane.OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                        prismActor.SetTransformationMatrix(_actorMatrix.Get())
                        actor = prismActor
                    End If

                End If

            Else

                Dim prismActor As Actor3D = Nothing

                If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, _faceInXYPlane.OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                    prismActor.SetTransformationMatrix(_actorMatrix.Get())
                    actor = prismActor
                End If

            End If

        End Sub

        ''' <summary>
        ''' Extrudes the first piece of the side face intersected with the current surfaces, passing
        ''' True for openings. With no surfaces, the whole face is extruded. Once an actor exists,
        ''' one more virtual surface is added that holds every face collected from the surfaces. If
        ''' the intersection fails, nothing is extruded and no surface is added.
        ''' </summary>
        Friend Sub CreateGeometryForVirtualSideSurfaces(modelView As DataModelView.ModelView, owlModel As Int64, spaceRow As Row, extrusion As Double, decimals As Integer, ByRef actor As Actor3D)

            Dim currentModel As Model
            Dim openingOuterBoundaries As Double()
            Dim openingInnerBoundaries As Long()
            Dim clippedFaces As List(Of Face)
            Dim surfaceFaces As List(Of Face)
            Dim prismActor As Actor3D

            currentModel = modelView.Model

            openingOuterBoundaries = Nothing
            openingInnerBoundaries = Nothing
            clippedFaces = Nothing

            Dim verticesHaveNormals As Boolean = currentModel.ReferenceGeometry3D.VerticesHaveNormals

            surfaceFaces = New List(Of Face)
            prismActor = Nothing

            For Each surface As PrismSideSurface In _surfaces
                surfaceFaces.Add(surface.Face)
            Next

            If surfaceFaces.Count > 0 Then

                ' The result decides whether anything is extruded; on failure prismActor stays
                ' Nothing and the surface add below is skipped.
                If ActorHelper.TryBooleanOperation2DClipper(_faceInXYPlane, surfaceFaces, True, True, ActorHelper.BooleanOperationType.Intersection, ActorHelper.BooleanOperationType.Union, clippedFaces) Then

                    If clippedFaces.Count = 1 Then

                        clippedFaces(0).TryGetInnerBoundariesArray2D(openingOuterBoundaries, openingInnerBoundaries)

                        If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, clippedFaces(0).OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                            prismActor.SetTransformationMatrix(_actorMatrix.Get())
                            actor = prismActor
                        End If

                    Else

                        clippedFaces(0).TryGetInnerBoundariesArray2D(openingOuterBoundaries, openingInnerBoundaries)

                        If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, clippedFaces(0).OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                            prismActor.SetTransformationMatrix(_actorMatrix.Get())
                            actor = prismActor
                        End If

                    End If

                End If

            Else

                If PrismHelpers.TryCreateGeometry(currentModel, owlModel, decimals, extrusion, _faceInXYPlane.OuterBoundaries2D, openingOuterBoundaries, openingInnerBoundaries, prismActor) Then
                    prismActor.SetTransformationMatrix(_actorMatrix.Get())
                    actor = prismActor
                End If

            End If

            ' The faces were collected before this add, so the new surface holds the earlier
            ' surfaces' faces rather than the extruded profile.
            If prismActor IsNot Nothing Then

                Surfaces.Add(New BoundingElement(Nothing), surfaceFaces, _localPlacementMatrix)

            End If

        End Sub

        ''' <summary>
        ''' Transforms boundary vertices by the full matrix and their normals by the rotation part
        ''' only, then renormalises the normals. Vertices are laid out as x,y,z, followed by
        ''' nx,ny,nz only when hasNormals is set.
        ''' zCoordinate ends as the z of the last vertex transformed, so it only describes faces
        ''' that end up at constant z.
        ''' </summary>
        Private Sub GetTransformedProfile(sourceFace As Face, transformationMatrix As Matrix4, ByRef transformedFace As Face, ByRef zCoordinate As Double, checkClockwise As Boolean, hasNormals As Boolean)

            Dim transformedProfile As Double()
            Dim boundaryIndex As Integer
            Dim lengthOfVertex As Integer
            Dim transformedInnerBoundaries As List(Of Double())
            Dim transformedVertex As Vector3
            Dim transformedNormal As Vector3

            transformedProfile = New Double(sourceFace.OuterBoundaries.Length - 1) {}

            boundaryIndex = 0
            ' Vertex stride: six values (position and normal) when normals are present, otherwise
            ' three.
            lengthOfVertex = 6

            If hasNormals Then
                lengthOfVertex = 6
            Else
                lengthOfVertex = 3
            End If

            While boundaryIndex < sourceFace.OuterBoundaries.Length

                transformedVertex = New Vector3(sourceFace.OuterBoundaries(boundaryIndex), sourceFace.OuterBoundaries(boundaryIndex + 1), sourceFace.OuterBoundaries(boundaryIndex + 2))

                transformedVertex *= transformationMatrix
                zCoordinate = transformedVertex.mZ

                transformedProfile(boundaryIndex) = transformedVertex.mX
                transformedProfile(boundaryIndex + 1) = transformedVertex.mY
                transformedProfile(boundaryIndex + 2) = transformedVertex.mZ

                If hasNormals Then
                    transformedNormal = New Vector3(sourceFace.OuterBoundaries(boundaryIndex + 3), sourceFace.OuterBoundaries(boundaryIndex + 4), sourceFace.OuterBoundaries(boundaryIndex + 5))
                    ' Normals take only the rotation part, since translation would shift
                    ' directions. They are renormalised in case the matrix scales.
                    transformedNormal *= transformationMatrix.GetRotationMatrix()
                    transformedNormal = transformedNormal.Norm()

                    transformedProfile(boundaryIndex + 3) = transformedNormal.mX
                    transformedProfile(boundaryIndex + 4) = transformedNormal.mY
                    transformedProfile(boundaryIndex + 5) = transformedNormal.mZ
                End If

                boundaryIndex += lengthOfVertex

            End While

            ' The outer boundary is reordered only on request, while inner boundaries are always
            ' reordered below.
            If checkClockwise Then
                transformedProfile = ActorHelper.MakeClockWisePolygon2D(transformedProfile, True, True, hasNormals)
            End If

            transformedInnerBoundaries = New List(Of Double())

            If sourceFace.InnerBoundaries.Count > 0 Then

                For Each tmpBoundaries As Double() In sourceFace.InnerBoundaries

                    Dim transformedBoundariesArray As Double() = New Double(tmpBoundaries.Length - 1) {}
                    boundaryIndex = 0

                    While boundaryIndex < tmpBoundaries.Length

                        Dim transformedVertice As Vector3 = New Vector3(tmpBoundaries(boundaryIndex), tmpBoundaries(boundaryIndex + 1), tmpBoundaries(boundaryIndex + 2))

                        transformedVertice *= transformationMatrix
                        zCoordinate = transformedVertice.mZ

                        transformedBoundariesArray(boundaryIndex) = transformedVertice.mX
                        transformedBoundariesArray(boundaryIndex + 1) = transformedVertice.mY
                        transformedBoundariesArray(boundaryIndex + 2) = transformedVertice.mZ

                        If hasNormals Then
                            Dim vertexNormal As Vector3 = New Vector3(tmpBoundaries(boundaryIndex + 3), tmpBoundaries(boundaryIndex + 4), tmpBoundaries(boundaryIndex + 5))
                            vertexNormal *= transformationMatrix.GetRotationMatrix()
                            vertexNormal = vertexNormal.Norm()

                            transformedBoundariesArray(boundaryIndex + 3) = vertexNormal.mX
                            transformedBoundariesArray(boundaryIndex + 4) = vertexNormal.mY
                            transformedBoundariesArray(boundaryIndex + 5) = vertexNormal.mZ
                        End If

                        boundaryIndex += lengthOfVertex

                    End While

                    transformedBoundariesArray = ActorHelper.MakeClockWisePolygon2D(transformedBoundariesArray, True, True, hasNormals)

                    transformedInnerBoundaries.Add(transformedBoundariesArray)

                Next

            End If

            ' The two constructors differ only in whether inner boundaries are supplied.
            If transformedInnerBoundaries.Count > 0 Then
                transformedFace = New Face(transformedProfile, transformedInnerBoundaries, hasNormals)
            Else
                transformedFace = New Face(transformedProfile, hasNormals)
            End If

        End Sub

        ''' <summary>
        ''' Builds a frame whose third row, elements 8 to 10, is the normal. The x axis is made
        ''' perpendicular to it by swapping and negating two components and zeroing the third. The
        ''' two largest components are kept, so the axis cannot collapse to near zero. For normal
        ''' (0, 0, 1) the x axis is (0, 1, 0). The y axis is the normal crossed with the x axis, and
        ''' it is unit length only when the normal is.
        ''' </summary>
        Private Function GetMatrixFromNormal(normal As Vector3) As Matrix4

            Dim matrix As Matrix4
            Dim x As Double
            Dim y As Double
            Dim z As Double
            Dim xAxis As Vector3

            matrix = New Matrix4()

            matrix.Get()(8) = normal.mX
            matrix.Get()(9) = normal.mY
            matrix.Get()(10) = normal.mZ

            x = 0
            y = 0
            z = 0

            If normal.mX > 0 Then
                x = normal.mX
            Else
                x = -normal.mX
            End If

            If normal.mY > 0 Then
                y = normal.mY
            Else
                y = -normal.mY
            End If

            If normal.mZ > 0 Then
                z = normal.mZ
            Else
                z = -normal.mZ
            End If

            ' Every branch gives a vector with zero dot product against the normal. For example,
            ' (-ny, nx, 0) dotted with (nx, ny, nz) gives -ny*nx + nx*ny = 0.
            If x > y AndAlso x > z Then

                If y > z Then
                    matrix.Get()(0) = -normal.mY
                    matrix.Get()(1) = normal.mX
                    matrix.Get()(2) = 0
                Else
                    matrix.Get()(0) = -normal.mZ
                    matrix.Get()(1) = 0
                    matrix.Get()(2) = normal.mX
                End If

            ElseIf y > x AndAlso y > z Then

                If x > z Then
                    matrix.Get()(0) = normal.mY
                    matrix.Get()(1) = -normal.mX
                    matrix.Get()(2) = 0
                Else
                    matrix.Get()(0) = 0
                    matrix.Get()(1) = -normal.mZ
                    matrix.Get()(2) = normal.mY
                End If

            ElseIf x > y Then
                matrix.Get()(0) = normal.mZ
                matrix.Get()(1) = 0
                matrix.Get()(2) = -normal.mX
            Else
                matrix.Get()(0) = 0
                matrix.Get()(1) = normal.mZ
                matrix.Get()(2) = -normal.mY
            End If

            xAxis = New Vector3(matrix.Get()(0), matrix.Get()(1), matrix.Get()(2))

            xAxis = xAxis.Norm()

            Dim yAxis As Vector3 = New Vector3(matrix.Get()(8), matrix.Get()(9), matrix.Get()(10)).Cross(xAxis)

            matrix.Get()(0) = xAxis.mX
            matrix.Get()(1) = xAxis.mY
            matrix.Get()(2) = xAxis.mZ

            matrix.Get()(4) = yAxis.mX
            matrix.Get()(5) = yAxis.mY
            matrix.Get()(6) = yAxis.mZ

            Return matrix

        End Function

        ''' <summary>
        ''' Uses the same largest-face search as TryGetLargestFaceDirection on the element's last
        ''' actor. It then rotates the winning normal by that actor's rotation before comparing it
        ''' with the side's global normal.
        ''' </summary>
        Private Function TryCheckFillDirection(buildingElement As Row, helper As ActorHelper) As Boolean

            Dim transformationMatrix As Matrix4
            Dim rotatedDirection As Vector3
            Dim actors As List(Of Actor3D) = Nothing
            Dim actor3D As Actor3D = Nothing
            Dim objectFaces As List(Of Face) = Nothing
            Dim largestFaceDirection As Vector3 = Nothing

            If buildingElement Is Nothing Then
                Return False
            End If

            transformationMatrix = Nothing

            If Not ActorHelper.TryGetActors(buildingElement, buildingElement.Model, actors) Then
                Return False
            End If

            For Each actor As Actor3D In actors

                ' The matrix and actor kept are both from the last actor, so the rotation applied
                ' below matches the faces that were measured.
                transformationMatrix = New Matrix4(actor.TransformationMatrix)

                actor3D = actor

            Next

            If Not ActorHelper.TryGetFaceObjectsFromActor(actor3D, True, objectFaces) Then
                Return False
            End If

            Dim largestAreaToCompare As Double = 0
            Dim firstCheck As Boolean = True

            For Each objectFace As Face In objectFaces

                Dim transformedFace As Face = Nothing
                Dim zCoordinate As Double = 0
                Dim normal As Vector3 = Nothing

                If objectFace.TryGetNormal(normal) Then

                    Dim inversedMatrix As Matrix4 = ActorHelper.Inverse(ActorHelper.GetMatrixFromNormal(normal))

                    ActorHelper.GetTransformedFace(objectFace, inversedMatrix, False, transformedFace, zCoordinate)

                    If firstCheck Then
                        largestAreaToCompare = transformedFace.GetGrossArea()
                        largestFaceDirection = normal
                        firstCheck = False
                        Continue For
                    End If

                    Dim newGrossArea = transformedFace.GetGrossArea()

                    If largestAreaToCompare < newGrossArea Then
                        largestAreaToCompare = newGrossArea
                        largestFaceDirection = normal
                        Continue For
                    End If

                End If

            Next

            If largestFaceDirection Is Nothing Then
                Return False
            End If

            rotatedDirection = Nothing

            ' Only the rotation is applied, which brings the local face normal into global
            ' orientation.
            rotatedDirection = largestFaceDirection * transformationMatrix.GetRotationMatrix()

            rotatedDirection = rotatedDirection.Norm()

            ' The cosine limit of 0.965 is about 15 degrees. With side normal (1, 0, 0), direction
            ' (0.96, 0.28, 0) is rejected and (0.97, 0.243, 0) is accepted, and the reversed
            ' directions give the same results.
            If System.Math.Abs(_normalInGlobalCoordinates.Dot(rotatedDirection)) > 0.965 Then
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Applies the same 15-degree test to a direction that is already global. The direction is
        ''' not normalised here, so it should be a unit vector.
        ''' </summary>
        Private Function CheckBuildingElementDirection(direction As Vector3) As Boolean

            If System.Math.Abs(_normalInGlobalCoordinates.Dot(direction)) > 0.965 Then

                Return True

            End If

            Return False

        End Function

        ''' <summary>
        ''' Cuts the opening's geometry down to a slab beside the parent element's face that is
        ''' nearest this side. Parent faces come from the parent's own actors, or from filled rows
        ''' when the parent has no geometry. Faces whose normal is close enough to the side normal
        ''' are kept, and the one whose plane lies closest to the side face's vertices wins. Its
        ''' plane and an offset copy facing the other way clip the opening's boundary instance.
        ''' Every instance created is returned, so the caller can remove it.
        ''' </summary>
        Private Function ClipOpening(opening As Row, parent As Row, hasNormals As Boolean, checkInnerSurface As Boolean, owlModel As Int64, tolerance As Double, offset As Double, ByRef clippingInstanceResult As Int64, ByRef clippedOpeningFaces As List(Of Face), ByRef transformation As Matrix4, ByRef clippedInstanceAABB As AxisAlignedBoundingBox, ByRef clippingInstancesResult As List(Of Int64), ByRef planeInstancesResult As List(Of Int64)) As Boolean

            Dim openingMatrix As Matrix4 = Nothing
            Dim invertedPlacementMatrix As Matrix4 = Nothing
            Dim openingActors As List(Of Actor3D) = Nothing
            Dim parentActors As List(Of Actor3D) = Nothing
            Dim openingActor As Actor3D = Nothing
            Dim parentFaces As Dictionary(Of Actor3D, List(Of Face))
            Dim planes As List(Of Plane3D)
            Dim clippingPlanes As List(Of Plane3D)
            Dim openingInstance As Long
            Dim clippedInstance As Long

            ' When the opening has several actors, the last one sets both the returned placement
            ' and the inverse used below.
            If ActorHelper.TryGetActors(opening, opening.Model, openingActors) Then

                For Each actor As Actor3D In openingActors

                    openingMatrix = New Matrix4(actor.TransformationMatrix)

                    transformation = openingMatrix

                    invertedPlacementMatrix = ActorHelper.Inverse(openingMatrix)

                    openingActor = actor

                Next

            End If

            parentFaces = New Dictionary(Of Actor3D, List(Of Face))

            ' A parent without geometry of its own contributes the faces of the rows it references
            ' through the fills relationship that do have geometry.
            If Not parent.HasReferenceGeometry3D Then

                Dim rows As RowCollection = Nothing

                If parent.Helper.TryGetReferencedRows(ifc.IfcRelFillsElement, rows) Then

                    For Each row As Row In rows

                        Dim faces As List(Of Face) = Nothing

                        If row.HasReferenceGeometry3D AndAlso ActorHelper.TryGetActors(row, opening.Model, parentActors) Then

                            For Each actor As Actor3D In parentActors
                                If ActorHelper.TryGetFaceObjectsFromActor(actor, True, faces) Then
                                    parentFaces.Add(actor, faces)
                                End If
                            Next

                        End If

                    Next

                End If

            ElseIf ActorHelper.TryGetActors(parent, opening.Model, parentActors) Then

                For Each actor As Actor3D In parentActors

                    Dim faces As List(Of Face) = Nothing

                    ' With direct parent geometry, a single actor whose faces cannot be read
                    ' aborts the clip.
                    If Not ActorHelper.TryGetFaceObjectsFromActor(actor, True, faces) Then
                        Return False
                    End If

                    parentFaces.Add(actor, faces)

                Next

            End If

            ' Returning here happens before any instance is created, so the caller has nothing
            ' from this call to remove.
            If parentFaces.Count = 0 Then
                Return False
            End If

            planes = New List(Of Plane3D)

            Dim minDistance As Double = 0
            Dim minPlane As Plane3D = Nothing
            Dim firstCheck As Boolean = True
            Dim minPlaneMatrix As Matrix4 = Nothing

            For Each parentFace As KeyValuePair(Of Actor3D, List(Of Face)) In parentFaces

                Dim parentMatrix As Matrix4 = New Matrix4(parentFace.Key.TransformationMatrix)

                ActorHelper.Inverse(parentMatrix)

                Dim openingPlaneMatrix As Matrix4 = Nothing
                openingPlaneMatrix = invertedPlacementMatrix * parentMatrix

                Dim originalMatrix As Matrix4 = Nothing
                originalMatrix = _originalInversedMatrix * parentMatrix

                Dim horizontalMatrix As Matrix4 = Nothing
                horizontalMatrix = _horizontalMatrix * parentMatrix

                For Each objectFace As Face In parentFace.Value

                    ' The candidate plane is the first outer vertex and its stored normal, which
                    ' assumes six values per vertex.
                    Dim planePoint As Vector3 = New Vector3(objectFace.OuterBoundaries(0), objectFace.OuterBoundaries(1), objectFace.OuterBoundaries(2))
                    Dim planeNormal As Vector3 = New Vector3(objectFace.OuterBoundaries(3), objectFace.OuterBoundaries(4), objectFace.OuterBoundaries(5))
                    Dim originalNormal As Vector3 = Nothing
                    Dim horizontalNormal As Vector3 = Nothing
                    Dim horizontalPoint As Vector3 = Nothing

                    originalNormal = planeNormal * originalMatrix.GetRotationMatrix()
                    originalNormal = originalNormal.Norm()

                    horizontalNormal = planeNormal * horizontalMatrix.GetRotationMatrix()
                    horizontalNormal = horizontalNormal.Norm()

                    horizontalPoint = planePoint * horizontalMatrix

                    Dim dot As Double = _normalInLocalCoordinates.Dot(originalNormal)

                    ' Without the inner-surface check, faces pointing either way pass. With it,
                    ' only faces pointing against the side normal pass. A dot of -0.99 passes both
                    ' ways, while 0.99 passes only when the check is off.
                    If (Not checkInnerSurface OrElse dot < 0) AndAlso System.Math.Abs(dot) > 0.965 Then

                        Dim distance As Double = 0

                        ' The literal 6 is the stride used to walk the side face's vertices.
                        If TryGetMinDistanceForPlane(tolerance, 6, horizontalNormal, horizontalPoint, distance) Then

                            ' The nearest plane wins; the comparison is strict, so equal distances
                            ' keep the earlier face.
                            If firstCheck Then
                                minDistance = distance
                                minPlane = New Plane3D(planeNormal, planePoint)
                                minPlaneMatrix = openingPlaneMatrix
                                firstCheck = False
                            ElseIf minDistance > distance Then
                                minDistance = distance
                                minPlane = New Plane3D(planeNormal, planePoint)
                                minPlaneMatrix = openingPlaneMatrix
                            End If

                        End If

                    End If

                Next

            Next

            If minPlane Is Nothing Then
                Return False
            End If

            ' Only the nearest plane is added, so the loop below makes exactly one pair of planes.
            planes.Add(minPlane)

            clippingPlanes = New List(Of Plane3D)

            For Each openingPlane As Plane3D In planes

                Dim planeVector As Vector3 = Nothing
                Dim planePoint As Vector3 = Nothing

                planeVector = openingPlane.PlaneVector * minPlaneMatrix.GetRotationMatrix()
                planePoint = openingPlane.PlanePoint * minPlaneMatrix

                ' The outer plane is shifted by offset against the face normal and faces the
                ' opposite way, so the two planes bound a slab. Example: unit normal (1, 0, 0) at
                ' (3, 0, 0) with offset 0.2 gives an inner plane at x = 3 facing +x and an outer
                ' plane at x = 2.8 facing -x.
                Dim offsetVector As Vector3 = -planeVector * offset
                Dim offsetPoint As Vector3 = planePoint + offsetVector

                Dim innerPlane As Plane3D = New Plane3D(planeVector.Norm(), planePoint)
                Dim outerPlane As Plane3D = New Plane3D(-planeVector.Norm(), offsetPoint)

                clippingPlanes.Add(innerPlane)
                clippingPlanes.Add(outerPlane)

            Next

            openingInstance = 0
            clippedInstance = 0

            ' Clipping runs only after the boundary instance was created.
            Dim clipped As Boolean = ActorHelper.TryCreateBoundaryRepresentationInstance(owlModel, openingActor, openingInstance) AndAlso ActorHelper.TryClippingOperations(owlModel, openingInstance, clippingPlanes, clippingInstancesResult, planeInstancesResult, clippedInstance)

            ' The opening instance is returned with the clipping instances, so the caller removes
            ' it after the clipped instance.
            If openingInstance <> 0 AndAlso clippingInstancesResult IsNot Nothing Then
                clippingInstancesResult.Add(openingInstance)
            End If

            ' On a failed clip, clippingInstanceResult stays unset. The instances already placed
            ' in the returned lists are still removed by the caller.
            If Not clipped Then
                Return False
            End If

            ' Set before the box and face reads, so the caller removes the clipped instance even
            ' when those reads fail.
            clippingInstanceResult = clippedInstance

            Dim instanceAABB As AxisAlignedBoundingBox = Nothing

            If Not ActorHelper.TryGetBoundingBox(owlModel, clippedInstance, instanceAABB) Then
                Return False
            End If

            If Not ActorHelper.TryGetFacesForInstance(clippedInstance, owlModel, True, clippedOpeningFaces) Then
                Return False
            End If

            ' The box is handed back only after the faces were read, so True always comes with
            ' both.
            clippedInstanceAABB = instanceAABB

            Return True

        End Function

        ''' <summary>
        ''' Normalises both vectors and returns True when the absolute cosine between them exceeds
        ''' the third argument. That argument is compared as a cosine, so 0.965 accepts vectors
        ''' within about 15 degrees of each other in either direction.
        ''' </summary>
        Private Function IsPlaneParallelToVector(plane As Vector3, vector As Vector3, toleranceInRadians As Double) As Boolean

            Dim normalizedPlane = plane.Norm
            Dim normalizedVector = vector.Norm
            Dim dot As Double = normalizedPlane.Dot(normalizedVector)

            If System.Math.Abs(dot) > toleranceInRadians Then

                Return True

            End If

            Return False

        End Function

        ''' <summary>
        ''' True when the z component of the global normal is strictly the largest in size. (0.1,
        ''' 0.2, 0.97) is horizontal, while (0.7, 0, 0.7) is not, because ties fail.
        ''' </summary>
        Private Function IsHorizontal() As Boolean

            Dim deltaNormalX = System.Math.Abs(_normalInGlobalCoordinates.mX), deltaNormalY = System.Math.Abs(_normalInGlobalCoordinates.mY), deltaNormalZ = System.Math.Abs(_normalInGlobalCoordinates.mZ)

            If deltaNormalZ > deltaNormalX AndAlso deltaNormalZ > deltaNormalY Then
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Returns True as soon as one face, moved into the side frame, meets three tests. Its
        ''' normal must be within the 0.965 cosine of the side plane normal. A side-face vertex must
        ''' lie within tolerance of its plane, measured along that normal. It must overlap the side
        ''' face in 2D.
        ''' </summary>
        Private Function HasValidFaces(objectFaces As List(Of Face), transformationMatrix As Matrix4, tolerance As Double, hasNormals As Boolean) As Boolean

            Dim spaceSidePlanePoint As Vertex3D = _plane.Point
            Dim zCoordinate = spaceSidePlanePoint.Z
            Dim spaceSidePlaneNormal = New Vector3(_plane.Normal.Xn, _plane.Normal.Yn, _plane.Normal.Zn)
            Dim index As Integer

            spaceSidePlaneNormal = spaceSidePlaneNormal.Norm

            index = 6

            ' The stride passed on to the distance walk over the side face's vertices.
            If hasNormals Then
                index = 6
            Else
                index = 3
            End If

            For Each objectFace As Face In objectFaces

                Dim faceOk As Boolean = False

                Dim transformedFace As Face = Nothing
                Dim zCoordinateTo As Double = 0
                GetTransformedProfile(objectFace, transformationMatrix, transformedFace, zCoordinateTo, False, hasNormals)

                ' The first vertex of the moved face supplies the plane: its normal from indices 3
                ' to 5 and its point from indices 0 to 2.
                Dim AxisA As Vector3 = New Vector3(transformedFace.OuterBoundaries(3), transformedFace.OuterBoundaries(4), transformedFace.OuterBoundaries(5))

                Dim AxisB As Vector3 = New Vector3(transformedFace.OuterBoundaries(0), transformedFace.OuterBoundaries(1), transformedFace.OuterBoundaries(2))

                AxisA = AxisA.Norm

                If System.Math.Abs(spaceSidePlaneNormal.Dot(AxisA)) > 0.965 Then

                    ' faceOk is set only when a vertex lies within tolerance; the 2D overlap then
                    ' gives the final answer. If no vertex's line meets the plane, faceOk stays
                    ' False.
                    If TryGetMinDistanceForPlaneAndCheckTolerance(tolerance, spaceSidePlaneNormal, index, faceOk, AxisA, AxisB) Then

                        If _faceInXYPlane.IsOverlapping2D(transformedFace) Then
                            faceOk = True
                        Else
                            faceOk = False
                        End If

                    End If

                    If faceOk Then
                        Return True
                    End If

                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' For each side-face vertex, it intersects the plane with a line running tolerance to each
        ''' side of the vertex along the side normal. It measures the distance from the vertex to
        ''' the hit and stops at the first distance within tolerance. Example: with tolerance 0.01,
        ''' a plane 0.004 away gives 0.004, so faceOk becomes True. The return value only says that
        ''' some line met the plane.
        ''' </summary>
        Private Function TryGetMinDistanceForPlaneAndCheckTolerance(tolerance As Double, spaceSideNormal As Vector3, indexMultiplier As Integer, ByRef faceOk As Boolean, planeNormal As Vector3, planePoint As Vector3) As Boolean

            Dim index As Integer, minDistance As Double, firstDistanceCheck As Boolean, pointIsFound As Boolean, vertex As Vector3

            index = 0

            minDistance = 0
            firstDistanceCheck = True
            pointIsFound = False

            While index < _faceInXYPlane.OuterBoundaries.Length

                vertex = New Vector3(_faceInXYPlane.OuterBoundaries(index), _faceInXYPlane.OuterBoundaries(index + 1), _faceInXYPlane.OuterBoundaries(index + 2))

                'Calculate the distance between point and plane with min tolerance
                Dim distance As Double = 0

                If TryCalculateDistance(planePoint, planeNormal, vertex - (spaceSideNormal * tolerance), vertex + (spaceSideNormal * tolerance), vertex, distance) Then

                    pointIsFound = True

                    If firstDistanceCheck Then
                        minDistance = System.Math.Abs(distance)
                        firstDistanceCheck = False
                    ElseIf minDistance > System.Math.Abs(distance) Then
                        minDistance = System.Math.Abs(distance)
                    End If

                    If minDistance <= tolerance Then
                        faceOk = True
                        Return pointIsFound
                    End If

                End If

                index += indexMultiplier

            End While

            Return pointIsFound

        End Function

        ''' <summary>
        ''' Returns the smallest distance, over all side-face vertices, from a vertex to the plane.
        ''' Each distance is measured along one direction, taken from the first vertex's stored
        ''' normal. Tolerance only sets the half-length of each line and is not used as a cut-off.
        ''' False means no vertex's line met the plane.
        ''' </summary>
        Private Function TryGetMinDistanceForPlane(tolerance As Double, indexMultiplier As Integer, planeNormal As Vector3, planePoint As Vector3, ByRef minDistance As Double) As Boolean

            Dim index As Integer, distanceToCompare As Double, firstDistanceCheck As Boolean, pointIsFound As Boolean, lineDirection As Vector3

            index = 0

            distanceToCompare = 0
            firstDistanceCheck = True

            pointIsFound = False
            lineDirection = New Vector3(_faceInXYPlane.OuterBoundaries(3), _faceInXYPlane.OuterBoundaries(4), _faceInXYPlane.OuterBoundaries(5))

            While index < _faceInXYPlane.OuterBoundaries.Length

                Dim vertex As Vector3 = New Vector3(_faceInXYPlane.OuterBoundaries(index), _faceInXYPlane.OuterBoundaries(index + 1), _faceInXYPlane.OuterBoundaries(index + 2))

                'Calculate the distance between point and plane with min tolerance
                Dim distance As Double = 0

                If TryCalculateDistance(planePoint, planeNormal, vertex - lineDirection * tolerance, vertex + lineDirection * tolerance, vertex, distance) Then

                    pointIsFound = True

                    If firstDistanceCheck Then
                        distanceToCompare = System.Math.Abs(distance)
                        firstDistanceCheck = False
                    ElseIf distanceToCompare > System.Math.Abs(distance) Then
                        distanceToCompare = System.Math.Abs(distance)
                    End If

                End If

                index += indexMultiplier

            End While

            If pointIsFound Then
                minDistance = distanceToCompare
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' The result is the straight distance from the reference point to the plane hit; the line
        ''' parameter is not used.
        ''' </summary>
        Private Function TryCalculateDistance(planePoint As Vector3, planeNormal As Vector3, linePointStart As Vector3, linePointEnd As Vector3, referencePoint As Vector3, ByRef distance As Double) As Boolean

            Dim intersectionPoint As Vector3 = Nothing
            Dim t As Double = 0

            If ActorHelper.TryGetPlaneLineIntersection(linePointStart, linePointEnd, planeNormal, planePoint, t, intersectionPoint) Then
                distance = (intersectionPoint - referencePoint).Length()
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Moves the element's box into the side frame and compares it with the side's box. The
        ''' side's box is first extended by the tolerance on the side of the plane normal's sign.
        ''' When several normal components are nonzero, the last one checked, z over y over x,
        ''' decides the axis. Example: normal (0, -1, 0), tolerance 0.05 and a flat side at y = 2
        ''' give y from 1.95 to 2. An element spanning y from 1.96 to 1.99 then overlaps; without
        ''' the tolerance it would not.
        ''' </summary>
        Private Function AreOverlappingAABBs(transformationMatrix As Matrix4, faceAABB As AxisAlignedBoundingBox, buildingElementAABB As AxisAlignedBoundingBox, additionalTolerance As Double) As Boolean

            Dim transformedAABB As AxisAlignedBoundingBox, faceAABBWithAdditionalTolerance As AxisAlignedBoundingBox
            Dim buildingElementPlaneNormal As VertexNormal3D

            transformedAABB = Nothing
            faceAABBWithAdditionalTolerance = Nothing

            transformedAABB = GetTransformedAABB(transformationMatrix, buildingElementAABB)

            If additionalTolerance > 0 Then

                buildingElementPlaneNormal = _plane.Normal

                If buildingElementPlaneNormal.Xn <> 0 Then
                    If buildingElementPlaneNormal.Xn > 0 Then
                        faceAABBWithAdditionalTolerance = New AxisAlignedBoundingBox(faceAABB.XMin, faceAABB.YMin, faceAABB.ZMin, faceAABB.XMax + additionalTolerance, faceAABB.YMax, faceAABB.ZMax)
                    Else
                        faceAABBWithAdditionalTolerance = New AxisAlignedBoundingBox(faceAABB.XMin - additionalTolerance, faceAABB.YMin, faceAABB.ZMin, faceAABB.XMax, faceAABB.YMax, faceAABB.ZMax)
                    End If
                End If

                If buildingElementPlaneNormal.Yn <> 0 Then
                    If buildingElementPlaneNormal.Yn > 0 Then
                        faceAABBWithAdditionalTolerance = New AxisAlignedBoundingBox(faceAABB.XMin, faceAABB.YMin, faceAABB.ZMin, faceAABB.XMax, faceAABB.YMax + additionalTolerance, faceAABB.ZMax)
                    Else
                        faceAABBWithAdditionalTolerance = New AxisAlignedBoundingBox(faceAABB.XMin, faceAABB.YMin - additionalTolerance, faceAABB.ZMin, faceAABB.XMax, faceAABB.YMax, faceAABB.ZMax)
                    End If
                End If

                If buildingElementPlaneNormal.Zn <> 0 Then
                    If buildingElementPlaneNormal.Zn > 0 Then
                        faceAABBWithAdditionalTolerance = New AxisAlignedBoundingBox(faceAABB.XMin, faceAABB.YMin, faceAABB.ZMin, faceAABB.XMax, faceAABB.YMax, faceAABB.ZMax + additionalTolerance)
                    Else
                        faceAABBWithAdditionalTolerance = New AxisAlignedBoundingBox(faceAABB.XMin, faceAABB.YMin, faceAABB.ZMin - additionalTolerance, faceAABB.XMax, faceAABB.YMax, faceAABB.ZMax)
                    End If
                End If

            Else

                faceAABBWithAdditionalTolerance = faceAABB

            End If

            ' The comparisons are strict, so boxes that only touch on an axis count as not
            ' overlapping.
            If faceAABBWithAdditionalTolerance.XMin >= transformedAABB.XMax OrElse faceAABBWithAdditionalTolerance.XMax <= transformedAABB.XMin OrElse
               faceAABBWithAdditionalTolerance.YMin >= transformedAABB.YMax OrElse faceAABBWithAdditionalTolerance.YMax <= transformedAABB.YMin OrElse
               faceAABBWithAdditionalTolerance.ZMin >= transformedAABB.ZMax OrElse faceAABBWithAdditionalTolerance.ZMax <= transformedAABB.ZMin Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Returns False after setting openingRow to the fill's first opening and parentRow to the
        ''' first element that opening voids. Returns True when the fill has no opening, or its
        ''' opening voids nothing; in that case openingRow is already set. Returns True with a
        ''' warning, setting neither row, when the column is missing.
        ''' </summary>
        Private Function IsStandaloneFill(row As Row, ByRef parentRow As Row, ByRef openingRow As Row) As Boolean

            Dim openingRows As RowCollection = Nothing
            Dim parentRows As RowCollection = Nothing
            Dim openingColumn As ColumnBase, parentKey As String

            parentKey = Identities.GetJumpAttributeIdentityKey(ifc.IfcRelVoidsElement, ifc.IfcRelFillsElement_RelatedOpeningElement)

            openingColumn = row.Table.Columns(parentKey)
            If openingColumn Is Nothing Then
                Application.ReportWarning(ifc.IfcRelFillsElement_RelatedOpeningElement & " is not supported.")
                Return True
            End If

            If Not row.Helper.TryGetReferencedRows(openingColumn, openingRows) Then
                Return True
            End If

            ' Only the first referenced opening is followed.
            openingRow = openingRows.First

            parentKey = Identities.GetJumpAttributeIdentityKey(ifc.IfcRelVoidsElement_RelatedOpeningElement, ifc.IfcRelVoidsElement_RelatingBuildingElement)

            Dim parentColumn As ColumnBase = openingRow.Table.Columns(parentKey)

            If Not openingRow.Helper.TryGetReferencedRows(parentColumn, parentRows) Then
                Return True
            End If

            parentRow = parentRows.First

            Return False

        End Function

        ''' <summary>
        ''' True means the element is rejected. That happens when its relationship columns are
        ''' missing (with a warning), when it references any fill rows, or when it voids no element.
        ''' On False, parentRow holds the first element it voids.
        ''' </summary>
        Private Function HasFills(row As Row, ByRef parentRow As Row) As Boolean

            Dim fillRows As RowCollection = Nothing
            Dim volumeBuildingElementRows As RowCollection = Nothing
            Dim fillKey As String
            Dim fillColumn As ColumnBase

            fillKey = Identities.GetJumpAttributeIdentityKey("", "")
            fillColumn = row.Table.Columns(fillKey)

            Dim buildingElementKey = Identities.GetJumpAttributeIdentityKey(ifc.IfcRelVoidsElement_RelatedOpeningElement, ifc.IfcRelVoidsElement_RelatingBuildingElement)

            Dim buildingElementColumn As ColumnBase = row.Table.Columns(buildingElementKey)

            If fillColumn Is Nothing OrElse buildingElementColumn Is Nothing Then
                Application.ReportWarning(ifc.IfcRelFillsElement_RelatedOpeningElement & " is not supported.")
                Return True
            End If

            If row.Helper.TryGetReferencedRows(fillColumn, fillRows) Then
                Return True
            End If

            If Not row.Helper.TryGetReferencedRows(buildingElementColumn, volumeBuildingElementRows) Then
                Return True
            End If

            parentRow = volumeBuildingElementRows.First

            Return False

        End Function

        ''' <summary>
        ''' Returns True with the first element the row voids. Returns False, with a warning, when
        ''' the relationship column is missing, and also returns False when nothing is referenced.
        ''' </summary>
        Private Function VoidsElement(row As Row, ByRef voidedBuildingElement As Row) As Boolean

            Dim volumeBuildingElementRows As RowCollection
            Dim parentKey As String
            Dim volumeElementColumn As ColumnBase

            volumeBuildingElementRows = Nothing

            parentKey = Identities.GetJumpAttributeIdentityKey(ifc.IfcRelVoidsElement_RelatedOpeningElement, ifc.IfcRelVoidsElement_RelatingBuildingElement)

            volumeElementColumn = row.Table.Columns(parentKey)
            If volumeElementColumn Is Nothing Then
                Application.ReportWarning(ifc.IfcRelFillsElement_RelatedOpeningElement & " is not supported.")
                Return False
            End If

            If row.Helper.TryGetReferencedRows(volumeElementColumn, volumeBuildingElementRows) Then

                voidedBuildingElement = volumeBuildingElementRows.First
                Return True

            End If

            Return False

        End Function

#Region "IComparable(Of PrismSide) Implementation"

        ''' <summary>
        ''' Orders sides by key; a Nothing argument throws, because its key is read.
        ''' </summary>
        Public Function CompareTo(other As PrismSide) As Integer Implements IComparable(Of PrismSide).CompareTo

            Return Me.Key.CompareTo(other.Key)

        End Function

#End Region

#Region "IEquatable(Of PrismSide) Implementation"

        ''' <summary>
        ''' Equality by key matches GetHashCode, so equal sides hash alike.
        ''' </summary>
        Public Overloads Function Equals(other As PrismSide) As Boolean Implements IEquatable(Of PrismSide).Equals

            Return Me.Key.Equals(other.Key)

        End Function

#End Region

#Region "Object.GetHashCode() Override"

        Public Overrides Function GetHashCode() As Integer

            Return Key.GetHashCode

        End Function

#End Region

        ''' <summary>
        ''' Shows only the key. If formatting throws, for example after Dispose has cleared the
        ''' surfaces, the exception message is shown in place of a value.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1024")>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public ReadOnly Property DebuggerDisplayValue() As String

            Get

                Try
                    Return String.Format("{0}", _key, _surfaces.Count)
                Catch ex As Exception
                    Return ex.Message
                End Try

            End Get

        End Property

#Region "IDisposable Implementation"

        ''' <summary>
        ''' With disposing set, each surface is disposed, the collection is released, and the side
        ''' removes itself from its parent so the collection holds no disposed side. disposedValue
        ''' is set even when disposing is False.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)

            If Not disposedValue Then

                If disposing Then

                    If _surfaces IsNot Nothing Then
                        For Each surface As PrismSideSurface In Surfaces
                            surface.Dispose()
                        Next
                        _surfaces = Nothing
                    End If

                    If _parent IsNot Nothing Then
                        ' After this the side no longer belongs to any collection, and Prism
                        ' throws.
                        _parent.Remove(Me)
                        _parent = Nothing
                    End If

                End If

            End If

            disposedValue = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)

        End Sub

#End Region

    End Class

#End Region

End Namespace
