' Rebuilds the bucket's per-actor visual state by matching its actor keys against the actors the
' component reports as rendered. The key, style and visual-status maps and the rewinder are reset
' first. Only the special first bucket, when bucket ordering and rendering do not match, adds
' newly rendered keys to m_colourMap and collects them as visible nodes. m_colourMap is not
' cleared here, so its keys carry over between calls. Those keys still in the bucket are marked in
' the visual-status map and, when the viewport is to be updated, get their properties applied
' before one final Update.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification.ObjectsIdentification
Imports Belritro.Simplebim.Developer.Core.DataCube.Relations
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ServiceData
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports WPF = System.Windows

' Members of Bucket3D.FramesAndMeasurements from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        ''' <summary>
        ''' Updates visualisations from modelview.
        ''' </summary>
        ''' <param name="updataViewport">The Viewport is to be updated.</param>
        ''' <param name="isSpecialFirstBucket">The bucket is the first one and it is in the primary perspective view.</param>
        ''' <param name="uniqueBuckets">Do bucket ordering and rendering match.</param>
        Public Sub UpdateFromModelview(updataViewport As Boolean, isSpecialFirstBucket As Boolean, uniqueBuckets As Boolean)

            Dim newVisibleNodes As New HashSet(Of ActorBase)

            Dim actorKeys As ActorKeyValueCollection = Bucket.ActorKeys

            ' These maps are cleared before the rendered-actor check, so a Nothing result below
            ' leaves them empty and the viewport untouched.
            m_keys.Clear()
            m_styleIDMap.Clear()
            m_visualStatusMap.Clear()

            ResetRewinder()

            Dim renderedActors As HashSet(Of ActorBase) = m_component.getRenderedActors()

            If (renderedActors Is Nothing) Then
                Exit Sub
            End If

            Dim actor3DCollection As Actor3DCollection = Bucket.ViewData.Scene3D.Actors
            Dim actor2DCollection As Actor2DCollection = Bucket.ViewData.Scene2D.Actors

            If (isSpecialFirstBucket And Not uniqueBuckets) Then

                For Each actorKey As Integer In actorKeys

                    ' Keys already in m_colourMap are skipped, so an actor enters newVisibleNodes
                    ' at most once.
                    If m_colourMap.Contains(actorKey) Then
                        Continue For
                    End If

                    Dim actor3d As Actor3D = Nothing
                    Dim actor2D As Actor2D = Nothing

                    ' The 3D actors are searched first; a key found there but not rendered is not
                    ' looked up among the 2D actors.
                    If actor3DCollection.TryGetActor(actorKey, actor3d) Then
                        If renderedActors.Contains(actor3d) Then
                            m_colourMap.Add(actorKey)
                            newVisibleNodes.Add(actor3d)
                        End If
                    ElseIf actor2DCollection.TryGetActor(actorKey, actor2D) Then
                        If renderedActors.Contains(actor2D) Then
                            m_colourMap.Add(actorKey)
                            newVisibleNodes.Add(actor2D)
                        End If
                    End If
                Next
            End If

            ' Example: bucket keys are {5, 7}, 5 is a rendered 3D actor and 7 an unrendered 2D
            ' actor. m_colourMap gains 5 only, so only 5 is marked here. A key left from an
            ' earlier call but no longer in the bucket is skipped.
            For Each actorKey As Integer In m_colourMap
                If actorKeys.Contains(actorKey) Then
                    m_visualStatusMap.Add(actorKey)

                    If updataViewport Then ApplyProperties(actorKey)
                End If
            Next

            If newVisibleNodes.Count > 0 Then
                SetNewVisibleNodes(newVisibleNodes)
            Else
                ' This branch is also reached whenever the first-bucket branch above was skipped.
                ResetVisibleNodes(Nothing)

            End If

            If (updataViewport) Then
                Me.Update()

            End If
        End Sub

End Class
End Namespace
