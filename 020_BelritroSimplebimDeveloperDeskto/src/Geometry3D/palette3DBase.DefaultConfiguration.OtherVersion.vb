' Copies per-actor colours from the model view into a bucket as actor materials, limited to actors
' the 3D engine is currently rendering. GetColorsAndTransparencysFromModelView walks the actor
' keys the model view asks to render and writes into m_Bucket for that view.
' GetColorsAndTransparencysFromModelViewForBucket walks every rendered actor and writes into the
' bucket it is given. Both clear the target's materials first, so an actor that yields no colours
' ends with none. 3D actors get one colour per leaf node from GetActor3DColors; 2D actors get a
' flat array from ActorHelper.GetActorMaterials2D.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Desktop.Geometry2D
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

' Members of palette3DBase.DefaultConfiguration from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        Protected Sub GetColorsAndTransparencysFromModelView()
            'povolit bez ohladu na zvolenu farbu
            Dim colors As Dictionary(Of Geometry3DNodeBase, Double())
            Dim keys As ActorKeyValueCollection
            Dim actors As HashSet(Of ActorBase)
            Dim actorsKeys2D As Actor2DKeyCollection
            Dim actorsKeys3D As Actor3DKeyCollection
            Dim actorKey3D As Actor3DKey
            Dim actor3DItem As Actor3D
            Dim actorKey2D As Actor2DKey
            Dim colors2D As Double()
            Dim actor2DItem As Actor2D

            ' Without a model view nothing is cleared, so the bucket keeps its previous materials.
            If IsNothing(ModelView) Then
                Exit Sub
            End If

            ' The clear runs before the key and rendered-actor checks, so if either is missing or
            ' empty the bucket ends with no materials for this view.
            m_Bucket.ClearMaterials(ModelView)

            '247 only selected
            keys = ModelView.getActorsKeysToRender
            If keys Is Nothing Then Exit Sub
            actors = Engine3D.getRenderedActors
            If actors Is Nothing OrElse actors.Count <= 0 Then Exit Sub

            actorsKeys2D = keys.getActors2DKeys(Model)
            actorsKeys3D = keys.getActors3DKeys(Model)

            If actorsKeys3D IsNot Nothing AndAlso actorsKeys3D.Count > 0 Then
                For Each actorKey3D In actorsKeys3D
                    ' Both are reset on each pass so that one actor's colours or lookup result
                    ' never carry over to the next.
                    colors = Nothing
                    actor3DItem = Nothing
                    If Model.Actors3D.TryGetActor(actorKey3D, actor3DItem) Then
                        ' An actor gets materials only when it is both in the key set and among
                        ' the rendered actors.
                        If actors.Contains(actor3DItem) Then
                            GetActor3DColors(actor3DItem, colors)
                            m_Bucket.SetActorMaterials(ModelView, actorKey3D.Value, New ActorMaterials(colors))
                        End If
                    End If
                Next
            End If

            ' Leaving here skips only the 2D pass; materials already set for 3D actors above stay.
            If actorsKeys2D Is Nothing OrElse actorsKeys2D.Count <= 0 Then Exit Sub

            For Each actorKey2D In actorsKeys2D
                colors2D = Nothing
                actor2DItem = Nothing
                If Model.Actors2D.TryGetActor(actorKey2D, actor2DItem) Then
                    If actors.Contains(actor2DItem) Then
                        ActorHelper.GetActorMaterials2D(ModelView, Model, actorKey2D.Value, colors2D)
                        If colors2D IsNot Nothing Then
                            m_Bucket.SetActorMaterials(ModelView, actorKey2D.Value, New ActorMaterials(colors2D))
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns Node and color of it.
        ''' </summary>
        ''' <param name="actor">Actor</param>
        ''' <param name="colors">
        ''' Dictionary containing Geometry3DLeafNode as key and Double array with 4 double values (red, green, blue, transparency) in range 0 to 1 as value.
        ''' </param>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Private Sub GetActor3DColors(actor As Actor3D, ByRef colors As Dictionary(Of Geometry3DNodeBase, Double()))
            Dim entityRow As RowView
            Dim actorNode As Geometry3DNodeBase
            Dim leafNodes As ReadOnlyCollection(Of Geometry3DLeafNode)
            Dim returnColors As Dictionary(Of Geometry3DNodeBase, Double())
            Dim nodeColor As Double()

            ' Any early exit leaves colors as the caller passed it. Both callers pass Nothing, so
            ' they see Nothing when the entity row, the node or the leaf list is missing or empty.
            entityRow = Me.ModelView.Entities3D.GetRowView(actor.GetKey.Value)
            If entityRow Is Nothing Then Exit Sub
            actorNode = actor.Node
            If actorNode Is Nothing Then Exit Sub

            leafNodes = actorNode.GetLeafNodes
            If leafNodes Is Nothing OrElse leafNodes.Count <= 0 Then Exit Sub
            returnColors = New Dictionary(Of Geometry3DNodeBase, Double())
            For Each n As Geometry3DNodeBase In leafNodes
                ' Only leaf nodes get a colour, keyed by the node itself; Dictionary.Add throws if
                ' the same node occurs twice.
                If TypeOf (n) Is Geometry3DLeafNode Then
                    ' The colour is read by the node's global id and cast with DirectCast, so a
                    ' stored value that is not a Double() throws InvalidCastException.
                    nodeColor = DirectCast(entityRow.GetColor(n.GetGlobalId), Double())

                    returnColors.Add(n, nodeColor)
                End If
            Next

            colors = returnColors
        End Sub

        ''' <summary>
        ''' Unlike the method above, this one does not consult the model view's render keys, so
        ''' every rendered actor is coloured. The bucket is passed ByRef but only its members are
        ''' called, so the caller's reference is never replaced.
        ''' </summary>
        Protected Sub GetColorsAndTransparencysFromModelViewForBucket(ByRef bucket As Bucket3D)
            Dim colors As Dictionary(Of Geometry3DNodeBase, Double())
            Dim actors As HashSet(Of ActorBase)
            Dim item As ActorBase
            Dim actor3DItem As Actor3D
            Dim colors2D() As Double
            Dim actor2DItem As Actor2D

            If IsNothing(ModelView) Then
                Exit Sub
            End If

            bucket.ClearMaterials() 'tento riadok odstrani farby prebrane z MAPY

            actors = Me.Engine3D.getRenderedActors
            If actors Is Nothing OrElse actors.Count <= 0 Then Exit Sub

            For Each item In actors
                colors = Nothing
                ' Rendered actors that are neither Actor3D nor Actor2D are skipped.
                If TypeOf (item) Is Actor3D Then
                    '===================================modelView 3D
                    actor3DItem = item
                    Call GetActor3DColors(actor3DItem, colors)
                    ' Actors whose entity row, node or leaf list is missing get no materials
                    ' entry.
                    If colors IsNot Nothing Then
                        bucket.SetActorMaterials(actor3DItem.GetKey.Value, New ActorMaterials(colors))
                    End If
                ElseIf TypeOf (item) Is Actor2D Then
                    '===================================modelView 2D
                    colors2D = Nothing
                    actor2DItem = item
                    ActorHelper.GetActorMaterials2D(Me.ModelView, Me.Model, actor2DItem.GetKey.Value, colors2D)
                    If colors2D IsNot Nothing Then
                        bucket.SetActorMaterials(actor2DItem.GetKey.Value, New ActorMaterials(colors2D))
                    End If
                End If
            Next

        End Sub

End Class
End Namespace
