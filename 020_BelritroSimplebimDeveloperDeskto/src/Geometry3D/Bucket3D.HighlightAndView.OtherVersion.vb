' Moves the semi-highlight display from the previously selected actors to one sample actor. It
' also provides shared helpers that take Object arguments, cast them to Bucket3D, Model or
' ModelView, and forward to the model view, the reference geometry, the string table, the culture
' text helper or runtime initialisation.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports JalroNia.Core.Runtime.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports JalroNia.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

' Members of Bucket3D.HighlightAndView from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public Class Bucket3D

        Public Sub AddToSemiHighlight(ByRef sample As Integer)

            ' Zero means no sample, and the method returns before the previous actors' display is
            ' restored.
            If sample = 0 Then
                Exit Sub
            End If

            ' Actors chosen earlier go back to the high colour if they are semi-highlighted;
            ' otherwise their material overrides are removed.
            For Each actor As Integer In Me.selectedBucket
                If Me.semihighlightBucket.Contains(actor) Then
                    Me.visualizer3D.SetActorDisplayMode(actor, Me.color_high, True)
                Else
                    ResetMaterialOverrides(actor)
                End If
            Next

            ' The set is cleared even when the sample is rejected next, so a sample outside
            ' highlightBucket leaves no actor selected.
            Me.selectedBucket.Clear()

            If Not Me.highlightBucket.Contains(sample) Then
                Exit Sub
            End If

            ' In ghost style the sample shows its own entry in Colors instead of the semi-high
            ' colour.
            If dzmcolor = RepresentationStyleType.Ghost Then
                Me.visualizer3D.SetActorDisplayMode(sample, Me.Colors(sample))
            Else
                Me.visualizer3D.SetActorDisplayMode(sample, Me.color_semihigh, True)
            End If

            Me.selectedBucket.Add(sample)

        End Sub

        ''' <summary>
        ''' The casts throw if the arguments are not a Bucket3D and a ModelView.
        ''' </summary>
        Friend Shared Sub SetBucketModelView(a As Object, e As Object)
            CType(a, Bucket3D).SetModelView(CType(e, ModelView))

        End Sub

        Friend Shared Function GetStringById(a As Integer) As Object
            Return StringTable.GetString(a)

        End Function

        Friend Shared Function GetFirstText() As Object
            Return UicultureHelper.GetFirstText()

        End Function

        Friend Shared Function GetSecondText() As Object
            Return UicultureHelper.GetSecondText()

        End Function

        Friend Shared Function GetThirdText() As Object
            Return UicultureHelper.GetThirdText()

        End Function

        Friend Shared Function GetFourthText() As Object
            Return UicultureHelper.GetFourthText()

        End Function

        Friend Shared Function GetBucketModelView(a As Object) As Object
            Return CType(a, Bucket3D).GetModelView()

        End Function

        Friend Shared Function GetReferenceGeometry3D(a As Object) As Object
            Return CType(a, Model).ReferenceGeometry3D

        End Function

        Friend Shared Function GetReferenceGeometry2D(a As Object) As Object
            Return CType(a, Model).ReferenceGeometry2D

        End Function

        Friend Shared Sub InitializeRuntime()

            RuntimeHelper.Initialize()

        End Sub

End Class
End Namespace
