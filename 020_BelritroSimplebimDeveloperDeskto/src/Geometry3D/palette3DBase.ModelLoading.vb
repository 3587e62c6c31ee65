' Holds the 3D palette's viewing modes (clipping, fly, shoot, drag-and-drop, measure) and the
' load, reload and unload steps of the model view. Most mode setters follow one order: record the
' value in the configuration if it has the matching key, then update the ribbon button and engine
' only when ModelReady is true and the button exists, and store the backing field last. loadModel
' builds the context menu and landing zone on the model player's cube player, places the overlay
' controls, starts listening to input and signals the engine. unLoad3DBase takes these down and
' clears the references, so later setter calls skip the engine. AvailableHeight reports the height
' left beside the tree view.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Engine3D.Engines
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.ComData
Imports Belritro.Simplebim.Developer.Core.Events3D
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Math.Primitives
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Units
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.Runtime

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl


        Private _comListener As BucketManager
        Private _Ghosted As Boolean
        Private _Fly As Boolean
        Private _shoot As Boolean
        Private _measure As Boolean


        Private _assignClippingPlane As RibbonToggleButton
        Private _fly_button As RibbonToggleButton
        Private _move_cloud_button As RibbonToggleButton
        Private _redraw_button As RibbonButton
        Private _viewAreaButton As RibbonButton
        Private _renderingRibbonOptionSet As RibbonOptionSet
        ''' <summary>
        ''' Set in loadModel to 250 metres expressed in the model's length unit.
        ''' </summary>
        Private _linearMeasurementValue As Double
        Private _stopwatch As Stopwatch


        Protected Property Ghosted As Boolean
            Get
                Return _Ghosted
            End Get
            Set
                ' The configuration is written even before the model is ready, so a value set
                ' during loading is kept in the configuration even though the engine is not
                ' touched.
                Dim cfg = Me.Configuration
                If cfg.Contains(CubistConfiguration.Enable_clipping) Then
                    If Value Then
                        CFGsetEnabled(cfg, CubistConfiguration.Enable_clipping, True)
                    Else
                        CFGsetEnabled(cfg, CubistConfiguration.Enable_clipping, False)
                    End If
                End If

                ' The button and engine are changed only after loading finishes and while both
                ' exist; otherwise only the configuration and the backing field change.
                If ModelReady Then
                    If Me._assignClippingPlane IsNot Nothing Then
                        If Me.Engine3D IsNot Nothing Then
                            If Value Then
                                _assignClippingPlane.IsOn = True
                                bucketManager.SetClippingEnabled(Me.Engine3D, True)
                            Else
                                _assignClippingPlane.IsOn = False
                                bucketManager.SetClippingEnabled(Me.Engine3D, False)
                            End If
                            ' Redraws the view so the new clipping state appears at once.
                            Me.Engine3D.Refresh()
                        End If
                    End If
                End If

                ' The field is stored last, so the getter still returns the old value while the
                ' setter runs.
                _Ghosted = Value
            End Set
        End Property

        Public Property Fly As Boolean
            Get
                Return _Fly
            End Get
            Set
                Dim cfg = Me.Configuration
                If cfg.Contains(CubistConfiguration.Enable_fly) Then
                    If Value Then
                        CFGsetEnabled(cfg, CubistConfiguration.Enable_fly, True)
                    Else
                        CFGsetEnabled(cfg, CubistConfiguration.Enable_fly, False)
                    End If
                End If

                If ModelReady Then
                    If Me._fly_button IsNot Nothing Then
                        ' The bounding box and its diagonal length d are passed to the navigation
                        ' mode; for example, min (0,0,0) and max (3,4,0) give d = 5.
                        Dim modelBoundingBox = bucketManager.GetModelAABB(Me.Engine3D)
                        Dim Mincoord As New Vector3(modelBoundingBox.XMin, modelBoundingBox.YMin, modelBoundingBox.ZMin)
                        Dim d = ((New Vector3(modelBoundingBox.XMax, modelBoundingBox.YMax, modelBoundingBox.ZMax)) - Mincoord).Length
                        ' False selects FixedUP navigation and True selects Fly, with the button's
                        ' IsOn set to match.
                        If Not Value Then
                            _fly_button.IsOn = False
                            Me.Engine3D.SetNavigationMode(NavigationModeType.FixedUP, modelBoundingBox, d)
                        Else
                            _fly_button.IsOn = True
                            Me.Engine3D.SetNavigationMode(NavigationModeType.Fly, modelBoundingBox, d)
                        End If
                        If Me.Engine3D IsNot Nothing Then
                            Me.Engine3D.Refresh()
                        End If
                    End If
                End If
                _Fly = Value
            End Set
        End Property


        Protected Property Shoot As Boolean
            Get
                Return _shoot
            End Get
            Set
                ' Unlike Ghosted and Fly, Shoot only changes the configuration and the field, with
                ' no engine call.
                Dim cfg = Me.Configuration
                If cfg.Contains(CubistConfiguration.Enable_shoot) Then
                    If Value Then
                        CFGsetEnabled(cfg, CubistConfiguration.Enable_shoot, True)
                    Else
                        CFGsetEnabled(cfg, CubistConfiguration.Enable_shoot, False)
                    End If
                End If
                _shoot = Value
            End Set
        End Property

        Protected Property DragAndDropMode As DragAndDropMode
            Get
                Return _DragAndDropMode
            End Get
            Set
                Dim cfg = Me.Configuration
                If cfg.Contains(CubistConfiguration.Enable_drag_and_drop) Then
                    ' The mode is saved as its name string; a value outside these three cases
                    ' leaves the configuration unchanged, but the field is still updated.
                    Select Case Value
                        Case Geometry3D.DragAndDropMode.Tooltip
                            CFGsetEnabled(cfg, CubistConfiguration.Enable_drag_and_drop, "Tooltip")

                        Case Geometry3D.DragAndDropMode.Objects
                            CFGsetEnabled(cfg, CubistConfiguration.Enable_drag_and_drop, "Objects")

                        Case Geometry3D.DragAndDropMode.Data
                            CFGsetEnabled(cfg, CubistConfiguration.Enable_drag_and_drop, "Data")
                    End Select
                End If
                _DragAndDropMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Measure writes nothing to the configuration and makes no engine call.
        ''' </summary>
        Friend Property Measure As Boolean
            Get
                Return _measure
            End Get
            Set
                _measure = Value
            End Set
        End Property

        ''' <summary>
        ''' Loads model
        ''' </summary>
        Protected Overridable Sub loadModel()
            ' ModelReady stays False for the whole load, so mode setters called meanwhile skip the
            ' engine and buttons; this method never sets it back to True.
            _unloaded = False
            ModelReady = False

            ' Both are bound to ModelPlayer.CubePlayer, so ModelPlayer must be set before this
            ' method is called.
            _contextMenu = New ContextMenu(Me.ModelPlayer.CubePlayer)
            Me.LandingZone1 = New LandingZone(Me.ModelPlayer.CubePlayer)

            ' Layout is suspended while the tooltip button and landing zone get fixed pixel
            ' positions and sizes, then applied once.
            Me.SuspendLayout()

            Me._tooltipbutton.Location = New System.Drawing.Point(18, 86)
            Me._tooltipbutton.Name = "_tooltipbutton"
            Me._tooltipbutton.Size = New Size(120, 135)
            Me._tooltipbutton.TabIndex = 10
            Me._tooltipbutton.Visible = False

            Me.LandingZone1.Location = New System.Drawing.Point(347, 86)
            Me.LandingZone1.Name = "LandingZone1"
            Me.LandingZone1.Size = New System.Drawing.Size(120, 120)
            Me.LandingZone1.TabIndex = 8

            Me.Controls.Add(Me._tooltipbutton)
            Me.Controls.Add(Me.LandingZone1)
            Me.ResumeLayout(False)
            Me.PerformLayout()

            ' The landing zone is initialized only after it has been added to Controls.
            Me.LandingZone1.initialize(Me)
            ListenInputEvents()
            Me._usb3DPalette.Panels.Clear()
            UpdateCursor()

            ' Example: if the model's length unit is the millimetre, 250 m converts to 250000.
            _linearMeasurementValue = ConvertLength(250.0, New LengthUnit(DimensionalUnitName.Metre), Me.Model.Units.LengthUnit)

            Me.Engine3D.setMouseMode(ConfigurationObject.MouseModeValueGlobal)
            ' The tree view must already contain a node keyed "Model"; its Tag now refers to the
            ' loaded model.
            Me.ControlTreeView.Nodes("Model").Tag = Me.Model

            ' The engine is told initialization is finished only after the controls, input events,
            ' cursor and mouse mode are set up.
            Engine3D.InitializationReady()
        End Sub

        Protected Overridable Sub ReloadModel()
            ' Turns off the clipping button first, then clears ModelReady so mode setters leave
            ' the engine alone while the viewport layout changes to the current
            ' _numberOfViewports.
            TurnOffClippingPlaneButtonAndSaveClippingPlaneConfigurations(False)
            ModelReady = False
            Me.Engine3D.ChangeViewportConfiguration(_numberOfViewports)
        End Sub


        ''' <summary>
        ''' Unloads 3D component
        ''' </summary>
        Protected Sub unLoad3DBase()
            ' ModelReady is cleared first so any mode change during teardown does not reach the
            ' engine or buttons being released.
            ModelReady = False

            If Me.LandingZone1 IsNot Nothing Then
                Me.LandingZone1.releaseControl()
                Me.LandingZone1 = Nothing
            End If

            If bucketManager IsNot Nothing Then
                bucketManager.Unload()
            End If

            If Me._navigationPanel IsNot Nothing Then
                Me._navigationPanel.Dispose()
                Me._navigationPanel = Nothing
            End If

            ' Disabling the control stops user interaction while its child controls are disposed.
            Me.Enabled = False

            If Me._overlayPanel IsNot Nothing Then
                Me._overlayPanel.Dispose()
                Me._overlayPanel = Nothing
            End If

            If Me.ControlTreeView IsNot Nothing Then
                Me.ControlTreeView.Dispose()
                Me.ControlTreeView = Nothing
            End If

            ' Only references are cleared here; ModelPlayer and the tooltip and zoom buttons are
            ' not disposed in this method.
            Me.ModelPlayer = Nothing
            Me.LandingZone1 = Nothing
            Me._tooltipbutton = Nothing
            Me._zoomExtentButton = Nothing
            _stopwatch = Nothing

            ' Input events stop before the bucket manager is unloaded.
            StopListeningInputEvents()

            If bucketManager IsNot Nothing Then
                bucketManager.Unload()
                bucketManager = Nothing
            End If

            ' With the ribbon button fields set to Nothing, the Ghosted and Fly setters skip their
            ' engine updates after unload.
            Me._redraw_button = Nothing
            Me._fly_button = Nothing
            Me._assignClippingPlane = Nothing
            Me._ribbonTab = Nothing
            _move_cloud_button = Nothing
            Me._viewAreaButton = Nothing
            Me._renderingRibbonOptionSet = Nothing
        End Sub

        ''' <summary>
        ''' Example: a control height of 600 with a visible 150-pixel tree view gives 450; when the
        ''' tree view is hidden, the full 600 is returned.
        ''' </summary>
        Public ReadOnly Property AvailableHeight As Integer
            Get
                Dim _availableHeight As Integer
                Dim _containerSize As System.Drawing.Size

                If Me.ControlTreeView.Visible Then
                    _containerSize = Me.Size
                    _availableHeight = _containerSize.Height - Me.ControlTreeView.Height
                Else
                    _containerSize = Me.Size
                    _availableHeight = _containerSize.Height
                End If

                Return _availableHeight
            End Get
        End Property


    End Class
End Namespace
