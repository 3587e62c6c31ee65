Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinStatusBar
Imports System.Timers

' Members of palette3DBase.viewmodel from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

        Private Sub _authorizedScroll()

            '__get the current 2DView ID
            Dim n2DvwID As Integer
            Dim oNewModelViewMatrix As Matrix4 = Nothing

            'If we're not connected to the control, waste no time
            If Engine3D Is Nothing Then
                Return
            End If

            n2DvwID = Engine3D.CurrentLayerDef

            ' If no matrix is found for the current layer, the view is left unchanged.
            If Not Engine3D.TryGetModelViewMatrix(n2DvwID, oNewModelViewMatrix) Then
                Return
            End If

            'Scroll Time Control
            Dim dScrollDistance As Double = 0

            If sw IsNot Nothing Then

                'A bigger scroll distance if more than 1000 ms have passed
                If sw.ElapsedMilliseconds > 1000 Then
                    ' After more than one second of holding, the step is ten times the base frame,
                    ' e.g. dTimeFrame 0.5 gives 5 per tick instead of 0.5.
                    dScrollDistance = dTimeFrame * 10
                Else
                    dScrollDistance = dTimeFrame
                End If
            Else
                ' Without a stopwatch the base step is always used.
                dScrollDistance = dTimeFrame
            End If

            '__move the model in the opposite direction of the mouse click
            oNewModelViewMatrix(13) = (oNewModelViewMatrix(13) - (dScrollDistance))

            ' The matrix must be written back, since only this call changes the view.
            Engine3D.SetModelViewMatrix(n2DvwID, oNewModelViewMatrix)

            ' Redraw after the new matrix is set, so the next paint shows the moved model.
            Engine3D.InvalidateModel(n2DvwID)

        End Sub

        Private Sub _authorizedScrollDown()

            '__get the current 2DView ID
            Dim n2DvwID As Integer
            Dim oNewModelViewMatrix As Matrix4 = Nothing

            'If we're not connected to the control, waste no time
            If Engine3D Is Nothing Then
                Return
            End If

            n2DvwID = Engine3D.CurrentLayerDef

            If Not Engine3D.TryGetModelViewMatrix(n2DvwID, oNewModelViewMatrix) Then
                Return
            End If

            'Scroll Time Control
            Dim dScrollDistance As Double = 0

            If sw IsNot Nothing Then

                'A bigger scroll distance if more than 1000 ms have passed
                If sw.ElapsedMilliseconds > 1000 Then
                    dScrollDistance = dTimeFrame * 10
                Else
                    dScrollDistance = dTimeFrame
                End If
            Else
                dScrollDistance = dTimeFrame
            End If

            'get what's in cell 13, increment by a value, replace it back
            oNewModelViewMatrix(13) = oNewModelViewMatrix(13) + (dScrollDistance)

            Engine3D.SetModelViewMatrix(n2DvwID, oNewModelViewMatrix)

            Engine3D.InvalidateModel(n2DvwID)

        End Sub

        Private Sub _authorizedScrollLeft_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            _authorizedScrollLeft()
        End Sub

        Private Sub _authorizedScrollRight_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            _authorizedScrollRight()
        End Sub

        Private Sub _timeElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)

            ' Stop first so this timer fires the refresh only once per start.
            If otm_TimeElapsed IsNot Nothing Then
                otm_TimeElapsed.Stop()
            End If

            Call _refresh()

        End Sub

        Private Sub _refresh()

            UpdateStatus(StatusType.NotDefined)

            _refreshView()

            ' Data loading is turned off only after the view refresh, so the refresh still runs
            ' with the earlier loading setting.
            Engine3D.IsDataLoadingEnabled = False

        End Sub

        Private Sub _authorizedScroll_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            _authorizedScroll()
        End Sub

        Private Sub _authorizedScrollDown_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)
            _authorizedScrollDown()
        End Sub

End Class
End Namespace
