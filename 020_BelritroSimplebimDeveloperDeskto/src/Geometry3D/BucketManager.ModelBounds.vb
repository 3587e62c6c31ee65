Imports Belritro.Simplebim.Developer.Core.DataCube.Extensions
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.PropertyComposition
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

Namespace Geometry3D
Partial Public Class BucketManager

#Region "Private Fields"

    ''' <summary>
    ''' Gets or sets the max viewports.
    ''' </summary>
    ''' <value>The max viewports.</value>
    Private _maxViewports As Integer

    ''' <summary>
    ''' Gets or sets the model AABB. 
    ''' Precomputed model AABB for DC component and buckets (optimization)
    ''' </summary>
    ''' <value>The model AABB.</value>
    Private _modelAABB As AxisAlignedBoundingBox

#End Region


#Region "Actions - Peeling / Geometry Transformation (move elements/build builders)"

    ''' <summary>
    ''' Sets the visualization to ortogonal.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    Public Sub SetVisualizationToOrtogonal(ByVal engine As I3DComponent)

        Dim bucket As Bucket3D = Nothing

        ' Only keys 0 to _maxViewports - 1 are visited. A missing key is skipped, so gaps in the
        ' bucket keys are tolerated here.
        For actorkey As Integer = 0 To _maxViewports - 1
            If Me.TryGetBucket(actorkey, bucket) Then
                ' The viewport is made active before the bucket call, so the bucket's change is
                ' applied with that viewport current.
                engine.setActiveViewPort(actorkey)
                bucket.SetVisualizationToOrtogonal()
            End If
        Next

    End Sub


    ''' <summary>
    ''' Clears the selection all.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="setToEngine">if set to <c>true</c> [set to engine].</param>
    Public Sub ClearSelectionAll(ByVal engine As I3DComponent, ByVal setToEngine As Boolean)

        Dim actorkey As Integer
        For actorkey = 0 To _maxViewports - 1

            ' Keys are checked up to _maxViewports - 1, not _buckets.Count - 1, so a bucket keyed
            ' beyond the count is still cleared.
            If _buckets.ContainsKey(actorkey) Then

                Dim bucket As Bucket3D = _buckets(actorkey)

                engine.setActiveViewPort(actorkey)
                bucket.ClearSelection(True, setToEngine)

            End If

        Next

    End Sub




    ''' <summary>
    ''' Updates the actors in viewports.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="actors">The actors.</param>
    Public Sub UpdateActorsTransformation(ByVal engine As I3DComponent, ByVal actors As IEnumerable(Of ActorBase))

        For i As Integer = 0 To _buckets.Count - 1
            If _buckets.ContainsKey(i) Then

                ' bucket
                Dim bucket As Bucket3D = _buckets(i)

                ' viewport
                Dim viewport As Integer = 0
                ' If no viewport maps to index i, viewport stays 0, and the matrices below are set
                ' on viewport 0.
                Me.TryGetViewport(i, viewport)

                ' Engine
                engine.setActiveViewPort(viewport)

                ' Foreach Actor
                For Each actor As ActorBase In actors

                    ' Any actor that is not an Actor2D is cast to Actor3D. Another ActorBase
                    ' subtype would throw InvalidCastException here.
                    Dim key As Integer = 0

                    If TypeOf (actor) Is Actor2D Then
                        key = CType(actor, Actor2D).Key.Value
                    Else
                        key = CType(actor, Actor3D).Key.Value
                    End If

                    ' Engine - SetEngine
                    engine.SetTransformationMatrix(viewport, key, New Matrix4(actor.TransformationMatrix))

                Next

            End If
        Next

    End Sub

    ''' <summary>
    ''' Updates the actors in viewports.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="actors">The actors.</param>
    ''' <param name="matrix">The matrix.</param>
    Public Sub UpdateActorsTransformation(ByVal engine As I3DComponent, ByVal actors As List(Of ActorBase), ByVal matrix As Matrix4)

        ' Unlike the overload above, one shared matrix is applied to every actor rather than each
        ' actor's own TransformationMatrix.
        For i As Integer = 0 To _buckets.Count - 1
            If _buckets.ContainsKey(i) Then

                ' bucket
                Dim bucket As Bucket3D = _buckets(i)

                ' viewport
                Dim viewport As Integer = 0
                Me.TryGetViewport(i, viewport)

                ' Engine
                engine.setActiveViewPort(viewport)

                ' Foreach Actor
                For Each actor As ActorBase In actors

                    Dim key As Integer = 0

                    ' Actors must be Actor2D or Actor3D. Any other subtype fails the Actor3D cast.
                    If TypeOf (actor) Is Actor2D Then
                        key = CType(actor, Actor2D).Key.Value
                    Else
                        key = CType(actor, Actor3D).Key.Value
                    End If

                    ' Engine - SetEngine
                    engine.SetTransformationMatrix(viewport, key, matrix)

                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' Updates the actors in viewports.
    ''' </summary>
    ''' <param name="engine">The engine.</param>
    ''' <param name="actor">The actors.</param>
    ''' <param name="matrix">The matrix.</param>
    Public Sub UpdateActorsTransformation(ByVal engine As I3DComponent, ByVal actor As ActorBase, ByVal matrix As Matrix4)

        ' The viewport and key are recomputed on every bucket pass. The key depends only on the
        ' actor, so it is the same each time.
        Dim viewport As Integer = 0
        Dim actorkey As Integer = 0

        Dim actor2Dkey As Actor2DKey = Nothing
        Dim actor3Dkey As Actor3DKey = Nothing

        For i As Integer = 0 To _buckets.Count - 1
            If _buckets.ContainsKey(i) Then

                ' bucket
                Dim bucket As Bucket3D = _buckets(i)

                ' viewport
                viewport = 0
                Me.TryGetViewport(i, viewport)

                ' Engine
                engine.setActiveViewPort(viewport)

                ' Actor
                actorkey = 0
                If TypeOf (actor) Is Actor2D Then
                    actor2Dkey = CType(actor, Actor2D).Key
                    actorkey = actor2Dkey.Value
                Else
                    actor3Dkey = CType(actor, Actor3D).Key
                    actorkey = actor3Dkey.Value
                End If

                ' Engine - SetEngine
                engine.SetTransformationMatrix(viewport, actorkey, matrix)

            End If
        Next

    End Sub

#End Region

#Region "Actions - Peeling (move elements/build builders)"


#End Region

#Region "Actions - Isolate/Visibility (disable/enable elements/buckets)"



#End Region


#Region "Actions - Selection"


#End Region

#Region "Methods - Bounding Box"

    ''' <summary>
    ''' Gets the model radius.
    ''' </summary>
    ''' <param name="engine">Used during creation of possible missing GeometryBuckets.</param>
    Public Function GetModelRadius(ByVal engine As I3DComponent) As Double

        ' GetModelAABB fills the cached _modelAABB. Its own return value is not used.
        If Not _modelAABB.HasValue Then
            GetModelAABB(engine)
        End If

        Dim xMin As Double = _modelAABB.XMin
        Dim yMin As Double = _modelAABB.YMin
        Dim zMin As Double = _modelAABB.ZMin
        Dim xMax As Double = _modelAABB.XMax
        Dim yMax As Double = _modelAABB.YMax
        Dim zMax As Double = _modelAABB.ZMax

        Dim minPoint As Vector3 = New Vector3(xMin, yMin, zMin)
        ' This is the full length of the box diagonal from the min to the max corner. For example,
        ' (0,0,0) to (3,4,12) gives 13.
        Return (New Vector3(xMax, yMax, zMax) - minPoint).Length

    End Function

    ''' <summary>
    ''' Resets the precomputed model AABB.
    ''' </summary>
    Friend Sub ResetModelAABB()
        ' The box stays cached until this is called. The next GetModelAABB then recomputes it from
        ' the rendered actors.
        _modelAABB = Nothing
    End Sub

    ''' <summary>
    ''' Gets Model AABB
    ''' </summary>
    ''' <returns>The current model alignet bounding box.</returns>
    ''' <remarks>At the first call computes the bounding box.</remarks>
    ''' <param name="engine">Used during creation of possible missing GeometryBuckets.</param>
    Public Function GetModelAABB(ByVal engine As I3DComponent) As AxisAlignedBoundingBox

        ' A computed box is returned without asking the engine again, even if the rendered actors
        ' have since changed.
        If _modelAABB.HasValue Then
            'Precomputed _modelAABB
            Return _modelAABB
        ElseIf engine.getRenderedActors() Is Nothing Then
            'No geometry exists in model
            _modelAABB = Nothing
        ElseIf engine.getRenderedActors().Count <= 0 Then
            'No rendered actors exist
            _modelAABB = Nothing
        Else
            'Compute _modelAABB
            _modelAABB = GetAABBFromList(engine.getRenderedActors())
        End If

        ' A missing or empty actor list leaves _modelAABB unset and is not cached. Each later call
        ' queries the engine again until actors are rendered.
        Return _modelAABB

    End Function


#End Region

End Class
End Namespace
