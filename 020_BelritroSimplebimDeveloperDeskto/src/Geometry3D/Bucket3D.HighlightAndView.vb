' Manages what a 3D bucket shows through its I3DComponent visualizer: it recolours the selected
' actors, reads and writes this bucket's camera state by BucketNumber, and moves through view
' history with a Rewinder. selectedBucket and semihighlightBucket are the shared state between
' highlight calls, and the colour arrays decide how each actor is repainted. A geometry helper
' turns an actor's transformed position into a unit direction. The remaining shared functions each
' cast Object arguments to one concrete type and forward a single call, so callers holding untyped
' references can reach these members.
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

Namespace Geometry3D
    Partial Public Class Bucket3D

#Region "fields"
        Private visualizer3D As I3DComponent
        Private highlightBucket As ActorKeyValueCollection
        ''' <summary>
        ''' Actors in this set go back to color_high when they leave the selection, instead of
        ''' having their material overrides reset.
        ''' </summary>
        Private semihighlightBucket As ActorKeyValueCollection
        ''' <summary>
        ''' Holds exactly the actors currently painted with color_selected, so the next
        ''' AddToHighlight knows what to restore.
        ''' </summary>
        Private selectedBucket As ActorKeyValueCollection
        Private rewinder As Rewinder
        ''' <summary>
        ''' When this is Ghost, newly selected actors get the Double display-mode call with 1.0
        ''' before their colour is applied.
        ''' </summary>
        Private dzmcolor As RepresentationStyleType
        Private currentSelectionMode As SelectionMode
        Private color_high As Double()
        Private color_selected As Double()
        Private color_semihigh As Double()
#End Region

        ''' <summary>
        ''' Replaces the selection rather than adding to it, by first restoring every previously
        ''' selected actor and then painting each actor in bucket. Example: selected {1,2},
        ''' semihighlight {2}, bucket {3}; actor 2 goes back to color_high, actor 1 has its
        ''' overrides reset, actor 3 gets color_selected, and selectedBucket ends as {3}. The bucket
        ''' argument is only read, even though it is passed ByRef.
        ''' </summary>
        Public Sub AddToHighlight(ByRef bucket As ActorKeyValueCollection)
            For Each actor As Integer In Me.selectedBucket
                If Me.semihighlightBucket.Contains(actor) Then
                    Me.visualizer3D.SetActorDisplayMode(actor, Me.color_high, True)
                Else
                    ResetMaterialOverrides(actor)
                End If
            Next
            ' Emptying the set here means it ends up holding only the new actors; without it, old
            ' actors would be restored again on the next call.
            Me.selectedBucket.Clear()
            For Each actor As Integer In bucket

                ' In Ghost style or REVEALOBJECTS mode the actor first gets display mode 1.0, and
                ' only then its selection colour.
                If dzmcolor = RepresentationStyleType.Ghost OrElse Me.currentSelectionMode = SelectionMode.REVEALOBJECTS Then
                    Me.visualizer3D.SetActorDisplayMode(actor, 1.0, True)
                End If
                Me.visualizer3D.SetActorDisplayMode(actor, Me.color_selected, True)
                selectedBucket.Add(actor)
            Next


        End Sub


        ''' <summary>
        ''' An empty bucket runs only the restore half of AddToHighlight, so the selection is undone
        ''' and left empty.
        ''' </summary>
        Public Sub ClearHighLight()
            Me.AddToHighlight(New ActorKeyValueCollection)
        End Sub

        Public Sub SetVisualizationToPerspective()
            Me.visualizer3D.Set2DProjectionType(ProjectionType.Perspective)
        End Sub

        Public Sub SetVisualizationToOrtogonal()
            Me.visualizer3D.Set2DProjectionType(ProjectionType.Orthogonal)
        End Sub

#Region "camera states methods"

        ''' <summary>
        ''' On failure the caller's matrix is left untouched and False is returned; it is assigned
        ''' only when the visualizer reports success.
        ''' </summary>
        Public Function TryGetModelViewMatrix(ByRef modelViewMatrix As Belritro.Simplebim.Developer.Core.Math.[Double].Matrix4) As Boolean
            Dim answer As Boolean
            Dim tempMatrix As Belritro.Simplebim.Developer.Core.Math.[Double].Matrix4
            tempMatrix = Nothing
            If Not Me.visualizer3D.TryGetModelViewMatrix(Me.BucketNumber, tempMatrix) Then
                answer = False

            Else
                answer = True
                modelViewMatrix = tempMatrix
            End If

            Return answer
        End Function


        Public Sub SetModelViewMatrix(ByRef modelViewMatrix As Belritro.Simplebim.Developer.Core.Math.[Double].Matrix4)

            Me.visualizer3D.SetModelViewMatrix(Me.BucketNumber, modelViewMatrix)

        End Sub


        ''' <summary>
        ''' Follows the same pattern as TryGetModelViewMatrix: zoomLevel changes only when the
        ''' visualizer returns True.
        ''' </summary>
        Public Function TryGetZoomLevel(ByRef zoomLevel As Double) As Boolean
            Dim answer As Boolean
            Dim tempZoomLevel As Double

            If Not Me.visualizer3D.TryGetZoomLevel(Me.BucketNumber, tempZoomLevel) Then
                answer = False
            Else
                answer = True
                zoomLevel = tempZoomLevel
            End If

            Return answer

        End Function

        Public Sub SetZoomLevel(zoomLevel As Double)

            Me.visualizer3D.SetZoomLevel(Me.BucketNumber, zoomLevel)

        End Sub

        ''' <summary>
        ''' Returns True in every case; rotationPoint receives whatever the visualizer left in the
        ''' temporary, which starts as Nothing.
        ''' </summary>
        Public Function TryGetRotationPoint(ByRef rotationPoint As Belritro.Simplebim.Developer.Core.Math.[Double].Vector3) As Boolean
            Dim tempRotationPoint As Belritro.Simplebim.Developer.Core.Math.[Double].Vector3
            tempRotationPoint = Nothing

            Me.visualizer3D.getRotationPoint(Me.BucketNumber, tempRotationPoint)

            rotationPoint = tempRotationPoint
            Return True

        End Function

        Public Sub SetRotationPoint(rotationPoint As Belritro.Simplebim.Developer.Core.Math.[Double].Vector3)

            Me.visualizer3D.setRotationPoint(Me.BucketNumber, rotationPoint)

        End Sub

#End Region

        ''' <summary>
        ''' Discards all view history by replacing the rewinder; Rewind, Forward and the
        ''' availability checks below all act on whichever instance is current.
        ''' </summary>
        Public Sub ResetRewinder()
            Me.rewinder = New Rewinder(10)
        End Sub

        Public Sub Rewind()
            Me.rewinder.Rewind()
        End Sub

        Public Sub Forward()
            Me.rewinder.Forward()
        End Sub

        Public Function RewindAvailable() As Boolean
            Return Me.rewinder.RewindAvailable
        End Function

        Public Function ForwardAvailable() As Boolean
            Return Me.rewinder.ForwardAvailable
        End Function

        ''' <summary>
        ''' Builds the unit vector from the original point to the actor's transformed position as
        ''' returned by getTransformation for the given bucket. It returns False and leaves all
        ''' three outputs unchanged when no transformation comes back.
        ''' </summary>
        Private Function GetNormalizedVectorBetweenDotsInWPFCoordinateSystem(actorKey As Integer, ByRef projectedX As Double, ByRef projectedY As Double, ByRef projectedZ As Double, originalX As Double, originalY As Double, originalZ As Double, ByRef BucketNumber As Integer) As Boolean
            Dim absol As Double
            Dim originalXProjected As Double
            Dim originalYProjected As Double
            Dim originalZProjected As Double
            Dim vect(2) As Double

            vect = Me.getTransformation(actorKey, BucketNumber)

            If Not vect Is Nothing Then
                originalXProjected = vect(0)
                originalYProjected = vect(1)
                originalZProjected = vect(2)
                ' This is the Euclidean distance between the two points, e.g. original (0,0,0) and
                ' projected (3,4,0) give 5, so the outputs become (0.6, 0.8, 0).
                absol = ((originalXProjected - originalX) ^ 2 + (originalYProjected - originalY) ^ 2 + (originalZProjected - originalZ) ^ 2) ^ 0.5

                ' When the points coincide, using 1 as the divisor avoids a division by zero; the
                ' differences are then all zero, which the check below handles.
                If absol = 0 Then
                    absol = 1
                End If

                projectedX = (originalXProjected - originalX) / absol
                projectedY = (originalYProjected - originalY) / absol
                projectedZ = (originalZProjected - originalZ) / absol

                ' A zero vector is replaced by a fixed 0.57 on each axis, so callers always get a
                ' nonzero direction.
                If projectedX = 0 And projectedY = 0 And projectedZ = 0 Then
                    projectedX = 0.57
                    projectedY = 0.57
                    projectedZ = 0.57
                End If

                GetNormalizedVectorBetweenDotsInWPFCoordinateSystem = True
            Else
                GetNormalizedVectorBetweenDotsInWPFCoordinateSystem = False
            End If

        End Function

        Friend Shared Function AlwaysTrue() As Boolean
            Return True

        End Function

        Friend Shared Function AlwaysFalse() As Boolean
            Return False

        End Function


        Friend Shared Function GetRedColor() As Color
            Return Color.Red

        End Function

        ''' <summary>
        ''' Forwards to ActorHelper.GetMaterialArray unchanged and only widens the result to Object.
        ''' </summary>
        Friend Shared Function GetMaterialArray(a As Color, e As Double) As Object
            Return ActorHelper.GetMaterialArray(a, e)

        End Function

        Friend Shared Function GetYellowColor() As Color
            Return Color.Yellow

        End Function

        Friend Shared Function GetWhiteSmokeColor() As Color
            Return Color.WhiteSmoke

        End Function


        ''' <summary>
        ''' Like the wrappers that follow, this casts with CType or DirectCast, so an argument of
        ''' the wrong type throws InvalidCastException.
        ''' </summary>
        Friend Shared Function GetActorCount(a As Object) As Integer
            Return CType(a, ActorKeyValueCollection).Count

        End Function



        ''' <summary>
        ''' Uses a as the format string with e and o as the two placeholder values; a null format
        ''' makes String.Format throw.
        ''' </summary>
        Friend Shared Function FormatText(a As Object, e As Object, o As Object) As Object
            Return String.Format(DirectCast(a, String), e, o)

        End Function

        Friend Shared Function GetSourceKey(a As Object) As Object
            Return CType(a, ClassificationBase).SourceKey

        End Function

        ''' <summary>
        ''' When o is True, the comparison ignores case (CompareMethod.Text); otherwise it is
        ''' binary. StrComp returns -1, 0 or 1.
        ''' </summary>
        Friend Shared Function CompareText(a As Object, e As Object, o As Boolean) As Integer
            Return StrComp(DirectCast(a, String), DirectCast(e, String), If(o, CompareMethod.Text, CompareMethod.Binary))

        End Function




        Friend Shared Function GetClassificationName(a As Object) As Object
            Return CType(a, ClassificationBase).Name

        End Function

        ''' <summary>
        ''' A null argument passes DirectCast and yields True.
        ''' </summary>
        Friend Shared Function IsNullOrEmptyText(a As Object) As Boolean
            Return String.IsNullOrEmpty(DirectCast(a, String))

        End Function

        Friend Shared Function ContainsActor(a As Object, e As Integer) As Boolean
            Return CType(a, ActorKeyValueCollection).Contains(e)

        End Function


        Friend Shared Function GetModel(a As Object) As Object
            Return CType(a, ModelView).Model

        End Function


        Friend Shared Function GetActors3D(a As Object) As Object
            Return CType(a, ReferenceGeometry3D).Actors

        End Function


        Friend Shared Function GetActors2D(a As Object) As Object
            Return CType(a, ReferenceGeometry2D).Actors

        End Function

        ''' <summary>
        ''' Returns the collection's own Add result rather than a fixed value.
        ''' </summary>
        Friend Shared Function AddActor(a As Object, e As Integer) As Boolean
            Return CType(a, ActorKeyValueCollection).Add(e)

        End Function

        ''' <summary>
        ''' Advances a non-generic IEnumerator; paired with DisposeObject below, it lets callers
        ''' walk and release an enumerator held as Object.
        ''' </summary>
        Friend Shared Function MoveNextItem(a As Object) As Boolean
            Return CType(a, IEnumerator).MoveNext

        End Function

        Friend Shared Sub DisposeObject(a As Object)
            CType(a, IDisposable).Dispose()

        End Sub

        ''' <summary>
        ''' Counts a HashSet of ActorBase, not an ActorKeyValueCollection as GetActorCount does.
        ''' </summary>
        Friend Shared Function GetActorSetCount(a As Object) As Integer
            Return CType(a, HashSet(Of ActorBase)).Count

        End Function

        Friend Shared Function RemoveActor(a As Object, e As Integer) As Boolean
            Return CType(a, ActorKeyValueCollection).Remove(e)

        End Function

        Friend Shared Function WrapperHasName(a As Object) As Boolean
            Return CType(a, DragDropWrapper).HasName

        End Function

        Friend Shared Function GetWrapperName(a As Object) As Object
            Return CType(a, DragDropWrapper).Name

        End Function

        Friend Shared Function WrapperHasActorKeys(a As Object) As Boolean
            Return CType(a, DragDropWrapper).HasActor3DKeyCollection

        End Function

        Friend Shared Function GetWrapperActorKeys(a As Object) As Object
            Return CType(a, DragDropWrapper).ActorKeyCollection

        End Function

        ''' <summary>
        ''' Looks up the mother rows for a whole actor collection, whereas GetActorMotherRow below
        ''' takes a single actor key.
        ''' </summary>
        Friend Shared Function GetActorMotherRows(a As Object, e As Object) As Object
            Return CType(a, ModelView).GetActorMotherRows(CType(e, ActorKeyValueCollection))

        End Function

        ''' <summary>
        ''' Merges e into a in place; e is only read.
        ''' </summary>
        Friend Shared Sub MergeRows(a As Object, e As Object)
            CType(a, RowViewCollection).Merge(CType(e, RowViewCollection))

        End Sub

        Friend Shared Function GetRowCount(a As Object) As Integer
            Return CType(a, RowViewCollection).Count

        End Function

        Friend Shared Function GetActorMotherRow(a As Object, e As Integer) As Object
            Return CType(a, ModelView).GetActorMotherRow(e)

        End Function

        Friend Shared Function AddRow(a As Object, e As Object) As Boolean
            Return CType(a, RowViewCollection).Add(CType(e, RowView))

        End Function

        ''' <summary>
        ''' The pick solver receives the candidate rows and returns its own result as Object.
        ''' </summary>
        Friend Shared Function GetPickedRows(a As Object, e As Object) As Object
            Return CType(a, IPickSolver).GetPickedRows(CType(e, RowViewCollection))

        End Function

        ''' <summary>
        ''' Empties the actor-to-materials dictionary in place, so every other reference to the same
        ''' dictionary sees it empty.
        ''' </summary>
        Friend Shared Sub ClearColors(a As Object)
            CType(a, Dictionary(Of Integer, ActorMaterials)).Clear()

        End Sub

    End Class
End Namespace
