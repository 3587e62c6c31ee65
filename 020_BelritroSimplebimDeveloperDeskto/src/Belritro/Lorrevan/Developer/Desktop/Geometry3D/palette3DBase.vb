' Positions and moves per-model views in a 3D palette control, using extents supplied by a bucket
' manager. The loop methods walk every model index from zero to the model count minus one and
' apply one per-model step to each. Some steps build a fixed model-view matrix aimed at the
' model's centre and pass it to the engine; others ask the engine to zoom a model within the total
' extent. The trigger methods shift the current model's view along a matrix axis by a speed that
' grows tenfold after one second, then redraw. Every step reads mBucketManager and Engine3D, so
' both must be set before any of these run.
Imports Belritro.Simplebim.Developer.Desktop
#Region "Imports directives"
Imports Belritro.Lorrevan.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Lorrevan.Developer.Core.Math.Double
Imports Belritro.Lorrevan.Developer.Core.Runtime
Imports Infragistics.Win.FormattedLinkLabel
Imports Infragistics.Win.UltraWinTree
#End Region

Namespace Global.Belritro.Lorrevan.Developer.Desktop.Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl

        ''' <summary>
        ''' Maps a model index to its link label. It may be Nothing, which TryGetLink treats the
        ''' same as a missing key.
        ''' </summary>
        Private mLinks As Dictionary(Of Int32, UltraFormattedLinkLabel)

#Region "Version 3 - zoom the models to the extensions of the buckets"

        ''' <summary>
        ''' Supplies the model count, the per-model extents and the total extent that every method
        ''' in this region reads.
        ''' </summary>
        Private mBucketManager As BucketManager
        ''' <summary>
        ''' Step size for each trigger call. While mStopwatch is Nothing or has run for at most 1000
        ''' ms, the step is used as is; after that it is multiplied by ten.
        ''' </summary>
        Private mSpeed As Double
        Private mStopwatch As Stopwatch

        ''' <summary>
        ''' The upper bound is count minus one, so a count of zero gives a bound of -1 and the loop
        ''' body never runs.
        ''' </summary>
        Private Sub ShowModels()
            Dim modelCount As Int32 = mBucketManager.GetModelCount() - 1
            For modelIndex As Int32 = 0 To modelCount
                ShowModel(modelIndex)
            Next
        End Sub

        Private Sub ShowModelV2(ByVal modelIndex As Int32)
            Dim totalExtent As AxisAlignedBoundingBox = mBucketManager.GetTotalExtent(Me.Engine3D)
            Dim minCorner As New Vector3(totalExtent.XMin, totalExtent.YMin, totalExtent.ZMin)
            ' length is the diagonal of the total extent box. For corners (0,0,0) and (3,4,12) it
            ' is 13.
            Dim length As Double = (New Vector3(totalExtent.XMax, totalExtent.YMax, totalExtent.ZMax) - minCorner).Length
            Dim distance As Double = 0
            Dim scale As Double = 0.99999
            ' The camera distance is HeigthField less half the diagonal. For example, HeigthField
            ' 20 and length 13 give 13.5.
            distance = Me.Engine3D.HeigthField - length / 2
            ' X and Y are negated and Z kept, each scaled by 0.99999. This is a half turn about Z
            ' with a slight shrink.
            Dim targetMatrix As Matrix4 = New Matrix4(-scale, 0, 0, 0, 0, -scale, 0, 0, 0, 0, scale, 0, 0, 0, 0, 1)
            Dim modelExtent As AxisAlignedBoundingBox = mBucketManager.GetModelExtent(modelIndex, Me.Engine3D)
            ' The pivot is the midpoint of the model extent on each axis.
            Dim pivot As New Vector3(modelExtent.XMin + (modelExtent.XMax - modelExtent.XMin) / 2, modelExtent.YMin + (modelExtent.YMax - modelExtent.YMin) / 2, modelExtent.ZMin + (modelExtent.ZMax - modelExtent.ZMin) / 2)
            ' Elements 4 to 6 of the 16-element array form the matrix's second axis.
            Dim axisY As New Vector3(CType(targetMatrix, Double())(4), CType(targetMatrix, Double())(5), CType(targetMatrix, Double())(6))
            ' The camera sits at distance units from the pivot against that axis. Here the axis is
            ' (0,-0.99999,0), which normalises to (0,-1,0), so the result is pivot plus (0,
            ' distance, 0).
            Dim targetRotationAxis As Vector3 = pivot - Vector3.Normalize(axisY) * distance
            Dim targetModelView As Double()
            targetModelView = New Double(15) {}
            targetModelView = CType(targetMatrix, Double())
            ' Elements 12 to 14 are the translation slots of this 4x4 layout.
            targetModelView(12) = targetRotationAxis.X
            targetModelView(13) = targetRotationAxis.Y
            targetModelView(14) = targetRotationAxis.Z
            ' A model without an extent gets no matrix, and the values computed above are dropped
            ' for it.
            If Not modelExtent.HasValue Then Return
            Engine3D.SetModelViewMatrix(modelIndex, targetModelView, modelExtent, length)
        End Sub

        Private Sub ShowModelsV2()
            Dim modelCount As Int32 = mBucketManager.GetModelCount() - 1
            For modelIndex As Int32 = 0 To modelCount
                ShowModelV2(modelIndex)
            Next
        End Sub

        ''' <summary>
        ''' Zooms each model in turn, from index zero to the count minus one.
        ''' </summary>
        Private Sub ZoomAll()
            Dim modelCount As Int32 = mBucketManager.GetModelCount() - 1
            For modelIndex As Int32 = 0 To modelCount
                ZoomToModel(modelIndex)
            Next
        End Sub

        Private Sub ZoomToModel(ByVal modelIndex As Int32)
            Dim modelExtent As AxisAlignedBoundingBox = mBucketManager.GetModelExtent(modelIndex, Me.Engine3D)
            Dim totalExtent As AxisAlignedBoundingBox = mBucketManager.GetTotalExtent(Me.Engine3D)
            Dim minCorner As New Vector3(totalExtent.XMin, totalExtent.YMin, totalExtent.ZMin)
            Dim length As Double = (New Vector3(totalExtent.XMax, totalExtent.YMax, totalExtent.ZMax) - minCorner).Length
            ' If the model has no extent, the method returns before any zoom or bucket change.
            If Not modelExtent.HasValue Then
                Return
            End If
            ' The engine receives the model extent together with the total extent and its
            ' diagonal, so each model is zoomed relative to the whole set.
            Engine3D.ZoomModel(modelIndex, modelExtent, totalExtent, length)
            Dim bucket As Bucket3D = Nothing
            ' When no bucket exists for the index, the zoom still stands but nothing is flagged.
            If Not mBucketManager.TryGetBucket(modelIndex, bucket) Then
                Return
            End If
            ' The bucket is flagged dirty only after the zoom has been applied.
            bucket.IsDirty = True
        End Sub

        Private Sub ZoomToModelV2(ByVal modelIndex As Int32)
            Dim totalExtent As AxisAlignedBoundingBox = mBucketManager.GetTotalExtent(Me.Engine3D)
            Dim minCorner As New Vector3(totalExtent.XMin, totalExtent.YMin, totalExtent.ZMin)
            Dim length As Double = (New Vector3(totalExtent.XMax, totalExtent.YMax, totalExtent.ZMax) - minCorner).Length
            Dim modelExtent As AxisAlignedBoundingBox = Nothing
            ' Uses the bucket extent of the model rather than its model extent, and unlike
            ' ZoomToModel it does not flag the bucket dirty.
            modelExtent = mBucketManager.GetModelBucketExtent(modelIndex, Me.Engine3D)
            If Not modelExtent.HasValue Then
                Return
            End If
            Engine3D.ZoomModel(modelIndex, modelExtent, totalExtent, length)
        End Sub

        Private Sub ZoomAllV2()
            Dim modelCount As Int32 = mBucketManager.GetModelCount() - 1
            For modelIndex As Int32 = 0 To modelCount
                ZoomToModelV2(modelIndex)
            Next
        End Sub

        ''' <summary>
        ''' Follows ShowModelV2 but starts from a uniform scale and tilts it, giving an angled view.
        ''' The camera offset then follows the rotated second axis instead of a fixed one.
        ''' </summary>
        Private Sub ShowModelV3(ByVal modelIndex As Int32)
            Dim modelExtent As AxisAlignedBoundingBox = mBucketManager.GetModelBoundingBox(modelIndex, Me.Engine3D)
            Dim totalExtent As AxisAlignedBoundingBox = mBucketManager.GetTotalExtent(Me.Engine3D)
            Dim minCorner As New Vector3(totalExtent.XMin, totalExtent.YMin, totalExtent.ZMin)
            Dim length As Double = (New Vector3(totalExtent.XMax, totalExtent.YMax, totalExtent.ZMax) - minCorner).Length
            Dim distance As Double = 0
            Dim scale As Double = 0.99999
            distance = Me.Engine3D.HeigthField - length / 2
            Dim targetMatrix As Matrix4 = New Matrix4(scale, 0, 0, 0, 0, scale, 0, 0, 0, 0, scale, 0, 0, 0, 0, 1)
            ' The turn about Z is applied before the turn about X. Rotations do not commute, so
            ' swapping them would aim the view differently.
            targetMatrix.Rotate(-45.0, New Vector3(0, 0, 1), False)
            targetMatrix.Rotate(-22.5, New Vector3(1, 0, 0), False)
            ' This pivot uses the model bounding box, whereas ShowModelV2 uses the model extent.
            Dim pivot As New Vector3(modelExtent.XMin + (modelExtent.XMax - modelExtent.XMin) / 2, modelExtent.YMin + (modelExtent.YMax - modelExtent.YMin) / 2, modelExtent.ZMin + (modelExtent.ZMax - modelExtent.ZMin) / 2)
            Dim axisY As New Vector3(CType(targetMatrix, Double())(4), CType(targetMatrix, Double())(5), CType(targetMatrix, Double())(6))
            Dim targetRotationAxis As Vector3 = pivot - Vector3.Normalize(axisY) * distance
            Dim targetModelView As Double()
            targetModelView = New Double(15) {}
            targetModelView = CType(targetMatrix, Double())
            targetModelView(12) = targetRotationAxis.X
            targetModelView(13) = targetRotationAxis.Y
            targetModelView(14) = targetRotationAxis.Z
            ' The model is skipped when its bounding box has no value.
            If Not modelExtent.HasValue Then Return
            Engine3D.SetModelViewMatrix(modelIndex, targetModelView, modelExtent, length)
        End Sub

        Private Sub ShowModelsV3()
            Dim modelCount As Int32 = mBucketManager.GetModelCount() - 1
            For modelIndex As Int32 = 0 To modelCount
                ShowModelV3(modelIndex)
            Next
        End Sub

        ''' <summary>
        ''' Returns False when the dictionary is Nothing or has no entry for the index. Otherwise it
        ''' returns True and the found label is passed back through link.
        ''' </summary>
        Private Function TryGetLink(ByVal modelIndex As Int32, ByRef link As UltraFormattedLinkLabel) As Boolean
            If mLinks IsNot Nothing AndAlso mLinks.TryGetValue(modelIndex, link) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Moves the current model's view one speed step along the axis made from elements 0, 4 and
        ''' 8, then stores the matrix and redraws.
        ''' </summary>
        Private Sub TriggerModelViewChanged()
            If Engine3D Is Nothing Then Return
            Dim modelIndex As Int32 = Engine3D.GetCurrentModelIndex()
            Dim modelview As Matrix4
            Dim axisZ As Vector3
            Dim zDiff As Double
            modelview = Nothing
            If Engine3D Is Nothing Then Return
            ' Returns quietly if the engine holds no matrix for the current index.
            If Not Engine3D.TryGetModelViewMatrix(modelIndex, modelview) Then Exit Sub
            axisZ = New Vector3(CType(modelview, Double())(0), CType(modelview, Double())(4), CType(modelview, Double())(8))
            zDiff = 0
            ' With mSpeed 0.5, the step is 0.5 until the stopwatch passes 1000 ms and 5 after
            ' that. A missing stopwatch always gives 0.5.
            If Me.mStopwatch Is Nothing Then
                zDiff = Me.mSpeed
            Else
                If Me.mStopwatch.ElapsedMilliseconds > 1000 Then
                    zDiff = Me.mSpeed * 10.0
                Else
                    zDiff = Me.mSpeed
                End If
            End If
            Dim vector As Vector3 = axisZ * zDiff
            ' The matrix must be stored before RedrawModel runs so that the redraw uses the moved
            ' view.
            Matrix4.Translate(modelview, vector)
            Engine3D.SetModelViewMatrix(modelIndex, modelview)
            Engine3D.RedrawModel(modelIndex)
        End Sub

        ''' <summary>
        ''' Same as TriggerModelViewChanged, but the step is negated so the view moves the opposite
        ''' way along the same axis.
        ''' </summary>
        Private Sub TriggerModelViewChangedV2()
            If Engine3D Is Nothing Then Return
            Dim modelIndex As Int32 = Engine3D.GetCurrentModelIndex()
            Dim modelview As Matrix4
            Dim axisZ As Vector3
            Dim zDiff As Double
            modelview = Nothing
            If Engine3D Is Nothing Then Return
            If Not Engine3D.TryGetModelViewMatrix(modelIndex, modelview) Then Exit Sub
            axisZ = New Vector3(CType(modelview, Double())(0), CType(modelview, Double())(4), CType(modelview, Double())(8))
            zDiff = 0
            If Me.mStopwatch Is Nothing Then
                zDiff = Me.mSpeed
            Else
                If Me.mStopwatch.ElapsedMilliseconds > 1000 Then
                    zDiff = Me.mSpeed * 10.0
                Else
                    zDiff = Me.mSpeed
                End If
            End If
            Dim vector As Vector3 = axisZ * -zDiff
            Matrix4.Translate(modelview, vector)
            Engine3D.SetModelViewMatrix(modelIndex, modelview)
            Engine3D.RedrawModel(modelIndex)
        End Sub

#End Region
    End Class

End Namespace
