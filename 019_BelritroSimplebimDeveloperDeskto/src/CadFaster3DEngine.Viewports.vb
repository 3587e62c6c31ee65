' Sets up and lays out the viewports of the embedded 3D control, and routes clipping-plane,
' measurement and edge-display requests to the viewport they name. createWebStep builds and hosts
' the control. createViewPorts then reads the control's window size, clears the old viewports and
' picks a layout routine by count. Each layout routine splits the window into corner rectangles
' and can record the created viewports in _viewPorts under their index. Viewport-specific calls
' activate the target viewport first, and clipping-plane data is offset by the per-viewport shift
' held in _viewPortShifts.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports System.Math
Imports Belritro.Simplebim.Developer.Cf3D

Partial Public Class CadFaster3DEngine
    Implements Geometry3D.I3DComponent
    Implements WebStep.ICF_NotificationEvent
    Implements WebStep.ICF_Notification

    ''' <summary>
    ''' Offset per viewport, indexed by viewport number, that is added back onto clipping-plane
    ''' coordinates read from that viewport.
    ''' </summary>
    Private _viewPortShifts() As Vector3

    Public Sub EndClippingPlaneEditing() Implements Geometry3D.I3DComponent.EndClippingPlaneEditing

        ' Does nothing when no clipping plane is active, so calling it outside editing leaves the
        ' mouse setup untouched.
        If _clippingPlaneActive Then
            _isClippingEditing = False

            ' A custom camera gets its stored button logic reinstalled, while the default camera
            ' rebuilds its logic from the current mouse mode.
            If _isCustomCamera Then
                _wepstepWindow.setActiveMouseButtonLogic(_mouseButtonLogic)
            Else
                ApplyMouseMode()
            End If

            ' Forces a redraw so the view no longer shows the editing state.
            InvalidateWindow()
        End If

    End Sub

    Public Function TryGetClippingPlaneParameters(ByVal viewport As Integer, clippingPlaneID As String, ByRef params() As Double) As Boolean Implements Geometry3D.I3DComponent.TryGetClippingPlaneParameters

        ' The control fills params, and entries 3 to 5 are then moved by the viewport's shift, so
        ' params must hold at least six entries after this call. For example, a value of 2.0 in
        ' entry 3 with a shift mX of 10.0 returns 12.0. The result is True whatever the control
        ' returned.
        _viewPorts(viewport).getClippingPlaneInfo(clippingPlaneID, params)
        params(3) = params(3) + _viewPortShifts(viewport).mX
        params(4) = params(4) + _viewPortShifts(viewport).mY
        params(5) = params(5) + _viewPortShifts(viewport).mZ

        Return True

    End Function

    Public Sub Measure(value As Boolean) Implements Geometry3D.I3DComponent.Measure

        ' The scale is set with the model's length-unit symbol and a factor of 1 before the tool
        ' is switched on, so readings show in model units. Passing 1 turns the tool on and 0 turns
        ' it off.
        If value Then

            _wepstepWindow.setScale(GetLengthUnitSymbol(), 1)
            Call _wepstepWindow.enableMeasurementTool(1)

        Else

            Call _wepstepWindow.enableMeasurementTool(0)

        End If

    End Sub

    Public Sub RemoveMeasurement(viewport As Integer, id As String) Implements Geometry3D.I3DComponent.RemoveMeasurement

        ' The measurement calls act on the active viewport, so the target viewport is activated
        ' first. Measurement operations are reached through the IImport interface of the window.
        setActiveViewPort(viewport)
        CType(_wepstepWindow, WebStep.IImport).removeMeasurement(id)

    End Sub

    Public Function AddMeasurement(viewport As Integer, id As String, startPoint As Vector3, endPoint As Vector3) As Boolean Implements Geometry3D.I3DComponent.AddMeasurement

        ' Activates the target viewport and shows the measurement with this id. The point
        ' arguments are not used here.
        setActiveViewPort(viewport)

        CType(_wepstepWindow, WebStep.IImport).showMeasurement(id)

        Return False

    End Function


    Public Sub ShowMeasurement(viewport As Integer, id As String) Implements Geometry3D.I3DComponent.ShowMeasurement

        setActiveViewPort(viewport)
        CType(_wepstepWindow, WebStep.IImport).showMeasurement(id)

    End Sub

    Public Sub HideMeasurement(viewport As Integer, id As String) Implements Geometry3D.I3DComponent.HideMeasurement

        setActiveViewPort(viewport)
        CType(_wepstepWindow, WebStep.IImport).hideMeasurement(id)

    End Sub

    ''' <summary>
    ''' Walks the host palette's active model view down to its length unit. A Nothing anywhere in
    ''' that chain raises a NullReferenceException.
    ''' </summary>
    Private Function GetLengthUnitSymbol() As String

        Return _hostPalette.ModelPlayer.ActiveModelView.ModelView.Model.Units.LengthUnit.UnitSymbol

    End Function

    Public Sub ShowEdges(value As Boolean) Implements Geometry3D.I3DComponent.ShowEdges

        ' True switches the whole window to wireframe display and False to filled display.
        If value Then
            _wepstepWindow.mDisplayType = WebStep.WSDisplayType._WSWireframeMode
        Else
            _wepstepWindow.mDisplayType = WebStep.WSDisplayType._WSFillMode
        End If


    End Sub

    Protected Overridable Sub createWebStep()

        ' The new control is set up between BeginInit and EndInit and between SuspendLayout and
        ' ResumeLayout, so its properties are applied together and the host lays out once.
        _wepstepControl = New BelritroWepStep()

        CType(_wepstepControl, System.ComponentModel.ISupportInitialize).BeginInit()
        _hostPalette.SuspendLayout()
        '
        '_wepstepWindow
        '
        _wepstepControl.Enabled = True
        _wepstepControl.AllowDrop = False
        ' With no docking, the control keeps the size set below: the host's width and its
        ' available height at creation time.
        _wepstepControl.Dock = System.Windows.Forms.DockStyle.None
        _wepstepControl.Location = New System.Drawing.Point(0, 0)
        _wepstepControl.Name = "_wepstepWindow"
        _wepstepControl.Size = New System.Drawing.Size(_hostPalette.Size.Width, _hostPalette.AvailableHeight)
        _wepstepControl.TabIndex = 1

        _hostPalette.Controls.Add(_wepstepControl)

        CType(_wepstepControl, System.ComponentModel.ISupportInitialize).EndInit()
        _hostPalette.ResumeLayout()
        ' Placed behind the host's other controls so they stay visible on top of the 3D view.
        _wepstepControl.SendToBack()

    End Sub

    Protected Overridable Sub createViewPorts(numberOfViewports As Integer, addToDictionary As Boolean)

        Dim width, height As UInteger

        ' The layout routines split this window size into viewport rectangles.
        _wepstepWindow.getWindowSize(width, height)

        RemoveAllViewports()

        ' Counts 1 to 4, 9 and 10 build viewports in the routines below, and 10 selects the
        ' half-and-grid layout.
        Select Case numberOfViewports
            Case 1
                CreateSingleViewport(width, height, addToDictionary)
            Case 2
                CreateTwoViewports(width, height, addToDictionary)
            Case 3
                CreateThreeViewports(width, height, addToDictionary)
            Case 4
                CreateFourViewports(width, height, addToDictionary)
            Case 5
                CreateFiveViewports(width, height, addToDictionary)
            Case 6
                CreateSixViewports(width, height, addToDictionary)
            Case 7
                CreateSevenViewports(width, height, addToDictionary)
            Case 8
                CreateEightViewports(width, height, addToDictionary)
            Case 9
                CreateNineViewports(width, height, addToDictionary)
            Case 10
                CreateGridViewports(width, height, addToDictionary)
        End Select

        ' After layout, viewport 0 is made active and recorded as the current one.
        _wepstepWindow.setActiveViewport(_viewPorts(0).getID)
        CurrentViewPort = 0
    End Sub

    Private Sub CreateSingleViewport(width As UInteger, height As UInteger, addToDictionary As Boolean)

        ' Each routine sets _viewportToBeCreated to the index of the viewport about to be created,
        ' so it matches the dictionary key used for that viewport.
        _viewportToBeCreated = 0

        If Not addToDictionary Then
            _wepstepWindow.createViewport(0, 0, width, height)
        Else
            _viewPorts.Add(0, _wepstepWindow.createViewport(0, 0, width, height))
        End If

    End Sub

    Private Sub CreateTwoViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)

        _viewportToBeCreated = 0

        If Not addToDictionary Then
            ' createViewport takes two corner coordinates, not a size. The "/" operator yields a
            ' Double that is rounded when passed as UInteger, so with an odd width the halves meet
            ' at a rounded column.
            _wepstepWindow.createViewport(0, 0, width / 2, height)
            _viewportToBeCreated = 1
            _wepstepWindow.createViewport(width / 2, 0, width, height)
        Else
            _viewPorts.Add(0, _wepstepWindow.createViewport(0, 0, width / 2, height))
            _viewportToBeCreated = 1
            _viewPorts.Add(1, _wepstepWindow.createViewport(width / 2, 0, width, height))
        End If

    End Sub

    Private Sub CreateThreeViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)

        _viewportToBeCreated = 0

        If Not addToDictionary Then
            ' Viewport 0 takes the left two thirds at full height, and the right third is split
            ' into top and bottom halves. For a width of 900 and height of 600, viewport 1 is
            ' 600..900 by 0..300.
            _wepstepWindow.createViewport(0, 0, 2 * (width / 3), height)
            _viewportToBeCreated = 1
            _wepstepWindow.createViewport(2 * (width / 3), 0, width, height / 2)
            _viewportToBeCreated = 2
            _wepstepWindow.createViewport(2 * (width / 3), height / 2, width, height)
        Else
            _viewPorts.Add(0, _wepstepWindow.createViewport(0, 0, 2 * (width / 3), height))
            _viewportToBeCreated = 1
            _viewPorts.Add(1, _wepstepWindow.createViewport(2 * (width / 3), 0, width, height / 2))
            _viewportToBeCreated = 2
            _viewPorts.Add(2, _wepstepWindow.createViewport(2 * (width / 3), height / 2, width, height))
        End If

    End Sub

    Private Sub CreateFourViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)

        _viewportToBeCreated = 0

        If Not addToDictionary Then
            ' The four viewports are numbered left to right, then top to bottom, in two rows.
            _wepstepWindow.createViewport(0, 0, width / 2, height / 2)
            _viewportToBeCreated = 1
            _wepstepWindow.createViewport(width / 2, 0, width, height / 2)
            _viewportToBeCreated = 2
            _wepstepWindow.createViewport(0, height / 2, width / 2, height)
            _viewportToBeCreated = 3
            _wepstepWindow.createViewport(width / 2, height / 2, width, height)
        Else
            _viewPorts.Add(0, _wepstepWindow.createViewport(0, 0, width / 2, height / 2))
            _viewportToBeCreated = 1
            _viewPorts.Add(1, _wepstepWindow.createViewport(width / 2, 0, width, height / 2))
            _viewportToBeCreated = 2
            _viewPorts.Add(2, _wepstepWindow.createViewport(0, height / 2, width / 2, height))
            _viewportToBeCreated = 3
            _viewPorts.Add(3, _wepstepWindow.createViewport(width / 2, height / 2, width, height))
        End If

    End Sub

    Private Sub CreateFiveViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)
    End Sub

    Private Sub CreateSixViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)
    End Sub

    Private Sub CreateSevenViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)
    End Sub

    Private Sub CreateEightViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)
    End Sub

    Private Sub CreateNineViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)
        Dim i, j As Integer
        Dim suma As Integer


        ' Viewports are numbered row by row, so index = j * 3 + i. For a 900 by 600 window, index
        ' 4 (i=1, j=1) covers 300..600 by 200..400.
        For j = 0 To 2
            For i = 0 To 2
                _viewportToBeCreated = suma
                If addToDictionary Then
                    _viewPorts.Add(suma, _wepstepWindow.createViewport(i * (width / 3), j * (height / 3), (i + 1) * (width / 3), (j + 1) * (height / 3)))
                Else
                    _wepstepWindow.createViewport(i * (width / 3), j * (height / 3), (i + 1) * (width / 3), (j + 1) * (height / 3))
                End If
                suma = suma + 1
            Next
        Next


    End Sub

    Private Sub CreateGridViewports(width As UInteger, height As UInteger, addToDictionary As Boolean)
        Dim halfWidth As UInteger
        Dim i, j As Integer
        Dim suma As Integer

        ' Viewport 0 fills the left half at full height, and a 3 by 3 grid fills the right half as
        ' indices 1 to 9. For a 1200 by 900 window, viewport 1 is 600..800 by 0..300 and viewport
        ' 9 is 1000..1200 by 600..900.
        halfWidth = width / 2

        _viewportToBeCreated = 0
        If addToDictionary Then
            _viewPorts.Add(suma, _wepstepWindow.createViewport(0, 0, halfWidth, height))
        Else
            _wepstepWindow.createViewport(0, 0, halfWidth, height)
        End If
        suma = suma + 1

        For j = 0 To 2
            For i = 0 To 2
                _viewportToBeCreated = suma
                If addToDictionary Then
                    _viewPorts.Add(suma, _wepstepWindow.createViewport(halfWidth + i * (halfWidth / 3), j * (height / 3), halfWidth + (i + 1) * (halfWidth / 3), (j + 1) * (height / 3)))
                Else
                    _wepstepWindow.createViewport(halfWidth + i * (halfWidth / 3), j * (height / 3), halfWidth + (i + 1) * (halfWidth / 3), (j + 1) * (height / 3))
                End If
                suma = suma + 1
            Next
        Next

    End Sub

    Private Function GetViewportScale(ByVal i As Integer) As Double
        Dim width, height As UInteger
        ' The scale depends on the window's aspect ratio and on how many viewports _viewPorts
        ' holds. A window that is not wider than tall, or any other count, gives 1.
        _wepstepWindow.getWindowSize(width, height)

        If width > height Then
            Select Case _viewPorts.Count
                Case 1
                    ' Each case is the width-to-height ratio of viewport i, halved. For a 1600 by
                    ' 800 window, one viewport gives 1, two or four give 0.5, and nine give about
                    ' 0.333.
                    Return width / height / 2
                Case 2
                    Return width / 2 / height / 2
                Case 3
                    If i = 0 Then
                        ' In the three-view layout, viewport 0 spans two thirds of the width. For
                        ' 1600 by 800 this gives about 0.667, and the other two viewports give
                        ' about 0.333.
                        Return (2 / 3) * width / height / 2
                    End If
                    Return (1 / 3) * width / height / 2
                Case 4
                    Return width / 2 / height / 2
                Case 9
                    Return width / 3 / height / 2
                Case 10
                    ' In the grid layout, viewport 0 is the left half, and the grid viewports each
                    ' take a third of the right half's width.
                    If i = 0 Then
                        Return width / 2 / height / 2
                    End If
                    Return (width / 2 / 3 / height / 2)
            End Select
        End If

        Return 1
    End Function

End Class
