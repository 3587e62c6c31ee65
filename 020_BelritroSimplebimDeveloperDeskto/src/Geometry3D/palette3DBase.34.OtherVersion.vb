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

' Members of palette3DBase.34 from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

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

            If IsNothing(ModelView) Then
                Threading.Thread.Sleep(26000)
                Exit Sub
            End If

            ' Materials are cleared before any early exit, so if keys or rendered actors are
            ' missing, the view is left with no materials rather than stale colours from actors no
            ' longer shown.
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
                    colors = Nothing
                    actor3DItem = Nothing
                    If Model.Actors3D.TryGetActor(actorKey3D, actor3DItem) Then
                        ' Only actors the engine is currently rendering get materials; keys for
                        ' actors that exist in the model but are not rendered are skipped.
                        If actors.Contains(actor3DItem) Then
                            GetActor3DColors(actor3DItem, colors)
                            m_Bucket.SetActorMaterials(ModelView, actorKey3D.Value, New ActorMaterials(colors))
                        End If
                    End If
                Next
            End If

            ' The 3D materials are already applied by this point, so this exit skips only the 2D
            ' pass.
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

End Class
End Namespace
