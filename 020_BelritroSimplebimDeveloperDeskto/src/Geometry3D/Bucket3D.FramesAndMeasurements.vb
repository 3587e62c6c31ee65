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

Namespace Geometry3D

    ''' <summary>
    ''' Bucket 3D visualization.
    ''' </summary>
    Partial Public Class Bucket3D

#Region " private Fields "

        ''' <summary>
        ''' Bucket id.
        ''' </summary>
        Private m_bucketID As Integer

        ''' <summary>
        ''' ActorKeyValue collection to store colours.
        ''' </summary>
        Private m_colourMap As ActorKeyValueCollection

        ''' <summary>
        ''' ActorKeyValue collection to store visual state of object.
        ''' </summary>
        Private m_visualStatusMap As ActorKeyValueCollection

        ''' <summary>
        ''' ActorKeyValue collection to store ID of style type.
        ''' </summary>
        Private m_styleIDMap As ActorKeyValueCollection

        ''' <summary>
        ''' ActorKeyValue collection of keys of actor's.
        ''' </summary>
        Private m_keys As ActorKeyValueCollection

        ''' <summary>
        ''' Dictionary of clipping planes of 3D bucket.
        ''' </summary>
        Private m_clippingPlaneFrames As Dictionary(Of String, Boolean)

        ''' <summary>
        ''' Number of clipping plane.
        ''' </summary>
        Private m_clippingplaneHighlighted As Integer

        ''' <summary>
        ''' Number of selected clipping plane.
        ''' </summary>
        Private m_clippingplaneSelected As Integer

        ''' <summary>
        ''' Information about bucket was added to RenderBatchCollection.
        ''' </summary>
        Private m_isFitted As Boolean

        ''' <summary>
        ''' Measurements are shown.
        ''' </summary>
        Private m_measurementsVisible As Boolean

        ''' <summary>
        ''' Dictionary of measurements of 3D bucket.
        ''' </summary>
        Private m_measurementFrames As Dictionary(Of String, Boolean)

        ''' <summary>
        ''' Selected measurement.
        ''' </summary>
        Private m_selectedMeasurementID As String

        ''' <summary>
        ''' For view's at bucket which has property uniqueBuckets = false 
        ''' only the Vector of buckets is changed. 
        ''' The rendering location of the bucket is always applied to the bucket as translation.
        ''' </summary>
        Private m_renderingOffset As Vector3

#End Region

#Region "properties"

        ''' <summary>
        ''' Clipping plane number highlighted by user.
        ''' </summary>
        ''' <value>
        ''' Returns number of clipping plane highlighted by user 
        ''' and sets number of clipping plane highlighted by user.
        ''' </value>
        Public Property ClippingPlaneHighlighted As Integer
            Get
                Return m_clippingplaneHighlighted
            End Get
            Set(value As Integer)

                ' Zero or a negative number means no highlighted plane and clears the box
                ' modificator with an empty string. A positive number is passed as its text,
                ' matching the string keys used for clipping planes.
                If (value > 0) Then
                    _engine3D.SetBucketBoxSceneModificator(m_bucketID, value.ToString)
                Else
                    _engine3D.SetBucketBoxSceneModificator(m_bucketID, String.Empty)
                End If

                ' The field is stored after the component call, so it keeps the old value if that
                ' call throws.
                m_clippingplaneHighlighted = value
            End Set
        End Property

        ''' <summary>
        ''' Clipping plane number selected by user.
        ''' </summary>
        ''' <value>
        ''' Returns number of clipping plane selected by user 
        ''' and sets number of clipping plane selected by user.
        ''' </value>
        Public Property ClippingPlaneSelected As Integer
            Get
                Return m_clippingplaneSelected
            End Get
            Set(value As Integer)

                ' Only the field changes here. Unlike ClippingPlaneHighlighted, nothing is sent to
                ' the component.
                m_clippingplaneSelected = value

            End Set
        End Property

        ''' <summary>
        ''' Offset of the renderered bucket.
        ''' </summary>
        ''' <returns>Offset of rendering.</returns>
        Public Property RenderingOffset As Vector3
            Get
                Return m_renderingOffset
            End Get
            Set(value As Vector3)
                m_renderingOffset = value
            End Set
        End Property

        ''' <summary>
        ''' Information about bucket was added to RenderBatchCollection.
        ''' </summary>
        ''' <value>
        ''' Returns information about bucket which was added to RenderBatchCollection 
        ''' and sets information about bucket if it was added to RenderBatchCollection.
        ''' </value>
        Public Property IsFitted As Boolean
            Get
                Return m_isFitted
            End Get
            Set(value As Boolean)
                m_isFitted = value
            End Set
        End Property

#End Region

#Region " public Methods "

        ''' <summary>
        ''' Shows frames of all clipping planes in bucket.
        ''' </summary>
        Public Sub ShowAllClippingPlaneFrames()

            If (m_clippingPlaneFrames IsNot Nothing) Then
                For Each key As String In m_clippingPlaneFrames.Keys
                    _engine3D.ShowClippingPlaneFrame(m_bucketID, key)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Hides frames of all clipping planes in bucket.
        ''' </summary>
        Public Sub HideAllClippingPlaneFrames()

            If (m_clippingPlaneFrames IsNot Nothing) Then
                For Each key As String In m_clippingPlaneFrames.Keys
                    _engine3D.HideClippingPlaneFrame(m_bucketID, key)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Sets the highlighted clipping plane as the selected one.
        ''' </summary>
        Public Sub SelectClippingPlane()

            ' A zero or negative highlight yields 0, so this method never stores a negative
            ' selection.
            If (m_clippingplaneHighlighted > 0) Then
                m_clippingplaneSelected = m_clippingplaneHighlighted
            Else
                m_clippingplaneSelected = 0
            End If

        End Sub

        ''' <summary>
        ''' Gets all ClippingPlanes in bucket.
        ''' </summary>
        ''' <param name="clippingPlaneIds">Ids of ClippingPlanes.</param>
        ''' <returns>
        ''' Returns true if there is clipping plane in bucket.
        ''' Returns false if there is not clipping plane in bucket.
        ''' </returns>
        Public Function TryGetClippingPlanes(clippingPlaneIds As Dictionary(Of Integer, ClippingPlane)) As Boolean
            If (m_clippingPlaneFrames IsNot Nothing AndAlso m_clippingPlaneFrames.Count > 0) Then
                For Each key As String In m_clippingPlaneFrames.Keys
                    ' A VB array bound of 5 gives six elements. The first three are negated into
                    ' the first vector, and the last three are passed unchanged as the second.
                    Dim directionAndValueOfFrame = New Double(5) {}
                    If (_engine3D.TryGetClippingPlaneParameters(m_bucketID, key, directionAndValueOfFrame)) Then
                        Dim newClippingPlane As ClippingPlane =
                            New ClippingPlane(New Belritro.Simplebim.Developer.Core.Math.Double.Vector3(-directionAndValueOfFrame(0), -directionAndValueOfFrame(1),
                                                                                                          -directionAndValueOfFrame(2)),
                                              New Belritro.Simplebim.Developer.Core.Math.Double.Vector3(directionAndValueOfFrame(3), directionAndValueOfFrame(4),
                                                                                                          directionAndValueOfFrame(5)), key)
                        ' Keys must be numeric strings, since Convert.ToInt32 throws on anything
                        ' else. An ID already in the caller's dictionary keeps its existing plane.
                        If (Not clippingPlaneIds.ContainsKey(Convert.ToInt32(key))) Then
                            clippingPlaneIds.Add(Convert.ToInt32(key), newClippingPlane)
                        End If
                    End If

                Next

                ' True means only that frames exist. It is still returned when no plane parameters
                ' could be read and nothing was added.
                Return True
            Else

                Return False

            End If
        End Function

        ''' <summary>
        ''' Adds measurement with the "measurementID" and specific vectors of
        ''' start and end point to the bucket.
        ''' </summary>
        ''' <param name="measurementID">Id of measurement.</param>
        ''' <param name="startPoint">Start point of measurement.</param>
        ''' <param name="endPoint">End point of measurement.</param>
        Public Function AddMeasurement(measurementID As String, startPoint As Vector3, endPoint As Vector3) As Boolean

            Dim newMesurementFrame As Boolean = False

            ' Measurement line segments are switched on before the ID checks, so they stay on even
            ' when the add is rejected or the component call fails.
            If (Not m_measurementsVisible) Then
                _engine3D.SetBucketLineSegmentsSceneModificator(True)
                m_measurementsVisible = True
            End If

            If (m_measurementFrames Is Nothing) Then
                m_measurementFrames = New Dictionary(Of String, Boolean)
            End If

            ' A null or empty ID is replaced by a new GUID string. The generated ID is not
            ' returned, because the result is only a Boolean.
            If (String.IsNullOrEmpty(measurementID)) Then
                measurementID = Guid.NewGuid.ToString
            End If

            If (m_measurementFrames.ContainsKey(measurementID)) Then
                Return newMesurementFrame
            End If

            newMesurementFrame = _engine3D.AddMeasurement(m_bucketID, measurementID, startPoint, endPoint)

            ' The ID is recorded only when the component accepted it, so a failed component call
            ' leaves no entry behind.
            If (newMesurementFrame) Then
                m_measurementFrames.Add(measurementID, False)
            End If

            Return newMesurementFrame
        End Function

        ''' <summary>
        ''' Adds an ID to the bucket's list and makes it the selected one without calling the
        ''' component. Unlike the other overload, a null or empty ID is rejected here rather than
        ''' replaced by a GUID. False is returned for an empty or duplicate ID.
        ''' </summary>
        Public Function AddMeasurement(measurementID As String) As Boolean

            If (m_measurementFrames Is Nothing) Then
                m_measurementFrames = New Dictionary(Of String, Boolean)
            End If

            Dim result As Boolean

            If String.IsNullOrEmpty(measurementID) Then
                result = False
            ElseIf m_measurementFrames.ContainsKey(measurementID) Then
                result = False
            Else
                m_measurementFrames.Add(measurementID, False)
                m_selectedMeasurementID = measurementID
                result = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Removes measurement with "measurementId" ID from bucket.
        ''' </summary>
        ''' <param name="measurementID">Id of measurement.</param>
        Public Sub RemoveMeasurement(measurementID As String)
            If m_measurementFrames Is Nothing Then Exit Sub
            If String.IsNullOrEmpty(measurementID) Then Exit Sub
            If Not m_measurementFrames.ContainsKey(measurementID) Then Exit Sub
            ' Only IDs recorded in the dictionary reach the component, and unknown IDs are ignored
            ' without error.
            m_measurementFrames.Remove(measurementID)
            _engine3D.RemoveMeasurement(m_bucketID, measurementID)
        End Sub

        ''' <summary>
        ''' Removes selected measurement from bucket.
        ''' </summary>
        Public Sub RemoveSelectedMeasurement()
            RemoveMeasurement(m_selectedMeasurementID)
            ' The selection is cleared even when no measurement was removed.
            m_selectedMeasurementID = String.Empty
        End Sub

        ''' <summary>
        ''' Removes all measurements from bucket.
        ''' </summary>
        Public Sub RemoveAllMeasurements()

            If m_measurementFrames IsNot Nothing Then
                For Each key As String In m_measurementFrames.Keys
                    _engine3D.RemoveMeasurement(m_bucketID, key)
                Next
                m_selectedMeasurementID = String.Empty
                ' Clear runs after the loop, because clearing while enumerating Keys would throw.
                m_measurementFrames.Clear()
            End If

        End Sub

        ''' <summary>
        ''' Shows all measurements in bucket.
        ''' </summary>
        Public Sub ShowMeasurements()

            ' When the dictionary is Nothing, the null-conditional Count yields Nothing and the
            ' condition is treated as False. Otherwise the line segments are switched on in the
            ' component and the flag is set.
            If (m_measurementFrames?.Count > 0) Then
                If Not m_measurementsVisible Then

                    _engine3D.SetBucketLineSegmentsSceneModificator(True)
                    m_measurementsVisible = True

                End If
            End If
        End Sub

        ''' <summary>
        ''' Hides all measurements in bucket.
        ''' </summary>
        Public Sub HideMeasurements(clippingPlaneID As String)

            If (m_measurementsVisible) Then
                If (m_measurementFrames?.Count > 0) Then

                    ' The line segments are switched off in the component and the flag is
                    ' cleared, so the measurements stay in the dictionary for ShowMeasurements.
                    _engine3D.SetBucketLineSegmentsSceneModificator(False)
                    m_measurementsVisible = False

                End If
            End If

        End Sub

        ''' <summary>
        ''' Selects measurement.
        ''' </summary>
        ''' <param name="id">Id of measurement which is set as the selected one.</param>
        Public Sub SelectMeasurement(id As String)

            m_selectedMeasurementID = id

        End Sub

        ''' <summary>
        ''' Updates bucket.
        ''' </summary>
        Public Sub Update()

            ' m_visualStatusMap is filled only by UpdateFromModelview. Until then it holds
            ' whatever that method last left, which may be empty.
            _engine3D.ApplyPropertiesToRbc(m_visualStatusMap)

        End Sub


#End Region

    End Class
End Namespace
