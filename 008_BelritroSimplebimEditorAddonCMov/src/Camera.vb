' Turns a time-ordered list of key values into a per-call rotation step for a 3D viewer.
' AddKeyFrame keeps frames ordered by time, Configure sets the total minutes that scale the step,
' and RotateViewToTime asks TryInterpolateValue for the step at a moment and applies it only when
' one is returned. Configure must run with a nonzero length before interpolating, since the step
' divides by it.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

Namespace Belritro.Simplebim.Editor.Addon.CMovie

Public Class Camera
    Private _keyFrames As New LinkedList(Of CameraKeyFrame)
    Private _currentAngle As Integer
    Private _totalMinutes As Integer

    Friend Sub Configure(pathDurationInMinutes As Integer)
        _currentAngle = 0
        _totalMinutes = pathDurationInMinutes
    End Sub

    ''' <summary>
    ''' Times before the first frame, or at or after the last, return no step, so the view stays as
    ''' it is.
    ''' </summary>
    Friend Sub RotateViewToTime(ByVal viewer As Belritro.Simplebim.Developer.Desktop.Geometry3D.palette3DBase, d As DateTime)
        Dim angle As Double

        angle = 0
        If TryInterpolateValue(d, angle) Then
            viewer.RotateView(0, angle, True)
        End If
    End Sub

    ''' <summary>
    ''' The scan keeps the list in ascending time order, which TryInterpolateValue relies on; a
    ''' frame with the same time as existing ones lands after them.
    ''' </summary>
    Friend Sub AddKeyFrame(d As DateTime, value As Double)
        Dim node As LinkedListNode(Of CameraKeyFrame) = Nothing

        node = _keyFrames.First
        If node Is Nothing Then
            _keyFrames.AddFirst(New CameraKeyFrame(d, value))
            Return
        End If

        While node IsNot Nothing
            ' The frame goes before the first node, counted from the front, whose time is later
            ' than d. If no node is later than d, the frame goes at the end.
            If node.Value.Time > d Then
                _keyFrames.AddBefore(node, New CameraKeyFrame(d, value))
                Return
            End If
            node = node.Next
        End While
        _keyFrames.AddLast(New CameraKeyFrame(d, value))
    End Sub

    Friend Function TryInterpolateValue(d As DateTime, ByRef value As Double) As Boolean
        Dim lowerKeyFrame As CameraKeyFrame
        Dim upperKeyFrame As CameraKeyFrame

        lowerKeyFrame = Nothing
        upperKeyFrame = Nothing

        Dim keyFrame As LinkedListNode(Of CameraKeyFrame) = _keyFrames.First
        ' The last node from the front with a time at or before d becomes the lower frame, and
        ' its successor becomes the upper. With no such node, or no successor, this returns False
        ' and value 0.
        While keyFrame IsNot Nothing
            If keyFrame.Value.Time <= d AndAlso (keyFrame.Next Is Nothing OrElse keyFrame.Next.Value.Time > d) Then
                lowerKeyFrame = keyFrame.Value
                If keyFrame.Next Is Nothing Then
                    Exit While
                End If
                upperKeyFrame = keyFrame.Next.Value
                Exit While
            End If
            keyFrame = keyFrame.Next
        End While

        If lowerKeyFrame Is Nothing OrElse upperKeyFrame Is Nothing Then
            value = 0
            Return False
        End If

        Dim pathDuration As TimeSpan
        Dim pathDistance As Double
        Dim currentMinutes As TimeSpan

        Dim degreesPerMinute As Double
        Dim anglePerDateRequested As Double

        pathDuration = upperKeyFrame.Time - lowerKeyFrame.Time
        pathDistance = upperKeyFrame.Value - lowerKeyFrame.Value
        currentMinutes = d - lowerKeyFrame.Time

        ' The result is a fixed step of pathDistance / _totalMinutes, not an angle for d. With
        ' frames 10:00 → 0 and 11:00 → 90, _totalMinutes 30 and d 10:20: step 90 / 30 = 3, target
        ' (20 / 60) * 90 = 30, and 0 + 3 < 30, so value is 3 and True. At 10:01 the target is 1.5,
        ' so it returns False with 0.
        degreesPerMinute = pathDistance / _totalMinutes
        anglePerDateRequested = (currentMinutes.TotalMinutes / pathDuration.TotalMinutes) * pathDistance

        If _currentAngle + degreesPerMinute < anglePerDateRequested Then
            value = degreesPerMinute
            Return True
        End If

        value = 0
        Return False
    End Function

End Class

Partial Public Class CameraKeyFrame
    ''' <summary>
    ''' Time sets the frame's place in the list; Value is the quantity interpolated between
    ''' neighbouring frames.
    ''' </summary>
    Public Property Time As DateTime
    Public Property Value As Double

    Public Sub New(time As DateTime, value As Double)
        Me.Time = time
        Me.Value = value
    End Sub
End Class

End Namespace
