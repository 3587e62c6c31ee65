Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D

    ' Members the 3D palette's own pieces call and no piece holds (they stood in other versions of the
    ' palette), written from their callers: the ribbon groups GetRibbonTab builds carry the keys that
    ' RibbonToolClick handles; the remaining ones act on the engine, the bucket manager and the
    ' configuration that this palette has.
    Partial Public MustInherit Class palette3DBase

#Region "Ribbon"

        Private _ribbonTab As RibbonTab
        Private _conditionMode As Boolean
        Private ClipButton As New RibbonCheckBox("Clip", "Clip")
        Private ClippingTool As New RibbonCheckBox("Clipping", "Clipping")
        Private BoundingBoxTool As New RibbonCheckBox("BoundingBox", "Bounding box")
        Private ClippingPlanesTool As New RibbonCheckBox("ClippingPlanes", "Clipping planes")
        Private ClippingPlaneFramesTool As New RibbonCheckBox("ClippingPlaneFrames", "Clipping plane frames")
        Private ApplyColorTool As New RibbonCheckBox("ApplyColor", "Apply colour")
        Private suppressToolEvents As Boolean
        Private clippingPending As Boolean
        Private clippingReset As Boolean

        ''' <summary>
        ''' The default configuration: a copy of the one the configuration object holds.
        ''' </summary>
        Private Function GetConfig() As ModuleConfiguration
            Dim config As New ModuleConfiguration()
            ConfigurationObject.Configuration.Copy(config)
            Return config
        End Function

        ''' <summary>
        ''' A configuration is valid unless it names a mouse mode this palette does not know.
        ''' </summary>
        Private Function IsConfigurationValid(configuration As ModuleConfiguration) As Boolean
            Dim mode As String = Nothing
            If configuration.TryGetValue(configPalette3DBase.SETTING_MOUSE_MODE, mode) Then Return [Enum].IsDefined(GetType(MouseModeType), mode)
            Return True
        End Function

        Private Sub SetConditionMode(enabled As Boolean)
            _conditionMode = enabled
        End Sub

        Private Sub UpdateRibbonTabModel(configuration As ModuleConfiguration, tab As RibbonTab)
            _ribbonTab = tab
        End Sub

        Private Sub AddGroup(tab As RibbonTab, key As String, ParamArray toolKeys() As String)
            Dim group As New RibbonGroup(key, key)
            For Each toolKey In toolKeys
                group.Tools.Add(New RibbonButton(toolKey, toolKey, RibbonButtonSize.Small))
            Next
            tab.Groups.Add(group)
        End Sub

        Private Sub AddViewGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "View", "Central", "IsoSW", "IsoSE", "Top", "Sides", "Back", "ZoomToFit", "Perspective", "Parallel", "Lines", "Ghosted", "Fly")
        End Sub

        Private Sub AddSelectionGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "Selection", "SelectObjects", "IsolateObjects", "RevealObjects", "SelRect", "SelectAllLayersInModel", "Next", "Previous")
        End Sub

        Private Sub AddVisibilityGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "Visibility", "Bottom", "Observe", "Ear", "Shoot", "CornerBBTopRight")
        End Sub

        Private Sub AddSectionGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "Section", "SetBoundingBox", "SetCuttingPlane", "CornerBBTopBack", "CornerBBTopLeft", "CornerBottomLeft", "CornerBottomRight", "UndoClipping")
        End Sub

        Private Sub AddMeasureGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "Measure", "RotPoint", "SetObjectRotationPoint", "CornerTopBack", "CornerTopLeft", "CornerTopRight", "CornerTopFront", "CornerBottomBack", "CornerBottomFront")
        End Sub

        ''' <summary>
        ''' The check tools the clipping commands keep in step go into a group of their own.
        ''' </summary>
        Private Sub FinishRibbonTab(tab As RibbonTab)
            Dim group As New RibbonGroup("Tools", "Tools")
            For Each tool As RibbonToolBase In {ClipButton, ClippingTool, BoundingBoxTool, ClippingPlanesTool, ClippingPlaneFramesTool, ApplyColorTool}
                group.Tools.Add(tool)
            Next
            tab.Groups.Add(group)
        End Sub

        Private Sub AddCameraGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "Camera", "Simplebim", "Front", "DragAndDropModeTooltip", "DragAndDropModeData", "DragAndDropModeObjects")
        End Sub

        Private Sub AddExportGroup(configuration As ModuleConfiguration, tab As RibbonTab)
            AddGroup(tab, "Export", "CopyImage")
        End Sub

        Private Sub UpdateClippingTools()
            ClippingTool.Checked = ClippingPlanes
        End Sub

        Private Sub UpdateViewTools()
            If _ribbonShowEdgesToggleButton IsNot Nothing Then _ribbonShowEdgesToggleButton.IsOn = True
        End Sub

        Private Sub TurnOffClippingPlaneButton(enable As Boolean)
            ClipButton.Checked = False
            ClipButton.Enabled = enable
        End Sub

#End Region

#Region "View"

        Private _rectSelection As Boolean
        Private lastColor As Color
        Private lastCustomColor As Color
        Private _notepad As New ToolTip()
        Private NotepadID As Integer

        Private Property RectSelection As Boolean
            Get
                Return _rectSelection
            End Get
            Set(value As Boolean)
                _rectSelection = value
                If value Then Engine3D.TurnAreaSelectionOn() Else Engine3D.TurnAreaSelectionOff()
            End Set
        End Property

        Private Property UseObjectRotationPoint As Boolean

        Private Property UseRotationPointInMovement As Boolean

        ''' <summary>
        ''' With the object rotation point on, the view turns about the middle of the model's box.
        ''' </summary>
        Private Sub UpdateRotationPoint()
            If Not UseObjectRotationPoint Then
                Engine3D.setPreviousRotationPoint()
                Return
            End If
            Dim box = bucketManager.GetModelAABB(Engine3D)
            Engine3D.setRotationPoint(Engine3D.getCurrentViewport(), New Vector3((box.XMin + box.XMax) / 2, (box.YMin + box.YMax) / 2, (box.ZMin + box.ZMax) / 2))
        End Sub

        Private Sub SetStandardView(direction As Vector3, up As Vector3)
            Dim matrix As Matrix4 = Nothing
            If CreateCameraMatrix(New Vector3(), direction, up, matrix) Then Engine3D.SetModelViewMatrix(Engine3D.getCurrentViewport(), matrix)
            Engine3D.fitViewport(Engine3D.getCurrentViewport())
        End Sub

        Private Sub SetCentralView()
            SetStandardView(New Vector3(0, 1, 0), New Vector3(0, 0, 1))
        End Sub

        Private Sub SetIsoSWView()
            SetStandardView(New Vector3(0.58, 0.58, -0.58), New Vector3(0.41, 0.41, 0.82))
        End Sub

        Private Sub SetIsoSEView()
            SetStandardView(New Vector3(-0.58, 0.58, -0.58), New Vector3(-0.41, 0.41, 0.82))
        End Sub

        Private Sub SetTopView()
            SetStandardView(New Vector3(0, 0, -1), New Vector3(0, 1, 0))
        End Sub

        Private Sub SetSidesView()
            SetStandardView(New Vector3(1, 0, 0), New Vector3(0, 0, 1))
        End Sub

        Private Sub SetBackView()
            SetStandardView(New Vector3(0, -1, 0), New Vector3(0, 0, 1))
        End Sub

        Private Function HasSelection() As Boolean
            Dim rows As RowViewCollection = Nothing
            Return bucketManager IsNot Nothing AndAlso TryGetSelectedObjects(Engine3D.getCurrentViewport(), rows)
        End Function

        Private Sub RefreshSelection()
            Engine3D.refresh()
        End Sub

        Private Sub ResetClipping()
            ClippingPlanes = False
        End Sub

        ''' <summary>
        ''' The picking commands start point picking with the status the trigger stands for.
        ''' </summary>
        Private Sub StartTrigger(trigger As TriggerType, trackingValue As Integer, actorIds As Integer(), text As String)
            Status = If(trigger = TriggerType.pickClippingPlaneStart, StatusType.PickClippingPlanes, StatusType.PickBIMBANGPOINT)
            Engine3D.beginPointPicking()
        End Sub

        Private ReadOnly Property ViewportControl As Control
            Get
                Return Engine3D.getRendererWindowControl()
            End Get
        End Property

        Private Sub ShowNotepadMessage(control As Control, id As Integer, text As String)
            If control IsNot Nothing Then _notepad.Show(text, control)
        End Sub

        Friend Sub applySelection()
            Engine3D.refresh()
        End Sub

#End Region

#Region "Load"

        Private _tooltipbutton As New Infragistics.Win.Misc.UltraButton()
        Private _zoomExtentButton As Infragistics.Win.Misc.UltraButton
        Private _navigationPanel As Panel
        Private _overlayPanel As Panel
        Private ControlTreeView As TreeView = CreateControlTreeView()
        Private _sourceOfData As Object
        Private _sourceOfDataType As DragDropContentType

        Private Shared Function CreateControlTreeView() As TreeView
            Dim tree As New TreeView() With {.Visible = False}
            tree.Nodes.Add("Model", "Model")
            Return tree
        End Function

        ''' <summary>
        ''' Writes a configuration value; a Boolean is written as its name.
        ''' </summary>
        Private Shared Sub CFGsetEnabled(configuration As ModuleConfiguration, key As String, value As Object)
            configuration.Remove(key)
            configuration.Add(key, CStr(value))
        End Sub

        Private Sub ListenInputEvents()
            If ViewportControl IsNot Nothing Then ViewportControl.Enabled = True
        End Sub

        Private Sub StopListeningInputEvents()
            If Engine3D IsNot Nothing AndAlso ViewportControl IsNot Nothing Then ViewportControl.Enabled = False
        End Sub

        Private Sub UpdateCursor()
            Me.Cursor = If(ConfigurationObject.MouseModeValueGlobal = MouseModeType.Viewer, Cursors.Hand, Cursors.Default)
        End Sub

        ''' <summary>
        ''' Keeps what the last drag carried and of which kind it was.
        ''' </summary>
        Private Sub setSourceOfData(item As Object, contentType As DragDropContentType)
            _sourceOfData = item
            _sourceOfDataType = contentType
        End Sub

#End Region

#Region "Viewports (ReUsePalette)"

        Private SaveControl As New ViewportStateControl()

        Private ReadOnly Property ViewportHost As Control
            Get
                Return ViewportControl
            End Get
        End Property

        Private ReadOnly Property Toolbar As PaletteToolbar
            Get
                Return New PaletteToolbar(_usb3DPalette)
            End Get
        End Property

        Private Sub InitializeConfigurationObject()
            _configuration = Nothing
        End Sub

        ''' <summary>
        ''' The buckets of the previous viewports are released before a new bucket manager is made.
        ''' </summary>
        Private Sub RemoveViewports()
            If bucketManager IsNot Nothing Then bucketManager.Unload()
        End Sub

        ''' <summary>
        ''' A bucket of the viewport holding, shown, the model view's 3D actors the engine rendered.
        ''' </summary>
        Private Function RetrieveBucket3D(viewport As Integer, isSpecial As Boolean) As Bucket3D
            Dim bucket As New Bucket3D(ModelView, Engine3D, viewport)
            bucket.AddToBucket(New Core.DataCube.Identification.ActorKeyValueCollection(ModelView.InScopeActors3D), True)
            Return bucket
        End Function

        Private Sub SetupViewports()
            Engine3D.ChangeViewportConfiguration(_numberOfViewports)
        End Sub

        ''' <summary>
        ''' One title label per viewport that has a bucket, showing the bucket's name.
        ''' </summary>
        Private Sub SetupViewportTitles()
            titles = New Dictionary(Of Integer, Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel)
            Dim bucket As Bucket3D = Nothing
            For viewport As Integer = 0 To _numberOfViewports - 1
                If bucketManager.TryGetBucket(viewport, bucket) Then
                    Dim title As New Infragistics.Win.FormattedLinkLabel.UltraFormattedLinkLabel() With {.Text = bucket.Name, .Tag = viewport}
                    AddHandler title.Click, AddressOf Title_Click
                    titles.Add(viewport, title)
                    Controls.Add(title)
                End If
            Next
        End Sub

        Private Sub ArrangeViewports()
            Engine3D.resize(Width, AvailableHeight)
        End Sub

        Private Sub SetupViewportLayout()
            PerformLayout()
        End Sub

        ''' <summary>
        ''' The other viewports take the view of the first one.
        ''' </summary>
        Private Sub LinkViewports()
            Dim matrix As Matrix4 = Nothing
            If Not Engine3D.TryGetModelViewMatrix(0, matrix) Then Return
            For viewport As Integer = 1 To _numberOfViewports - 1
                Engine3D.SetModelViewMatrix(viewport, matrix)
            Next
        End Sub

        ' Title labels: a click activates the title's viewport; the labels take no other input here.
        Private Sub Title_Click(sender As Object, e As EventArgs)
            Engine3D.setActiveViewPort(CInt(CType(sender, Control).Tag))
        End Sub

        Private Sub Title_MouseDown(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub Title_MouseMove(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub Title_MouseUp(sender As Object, e As MouseEventArgs)
        End Sub

        Private Sub Title_DragOver(sender As Object, e As DragEventArgs)
        End Sub

        Private Sub Title_DragDrop(sender As Object, e As DragEventArgs)
        End Sub

        Private Sub Title_EditorButtonClick(sender As Object, e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Keeps the viewport count and the saved view state the palette hands it on reuse.
    ''' </summary>
    Friend Class ViewportStateControl
        Public Property NumberOfViewports As Integer
        Public Property State As String

        Public Sub SetupNumberOfViewports(numberOfViewports As Integer)
            Me.NumberOfViewports = numberOfViewports
        End Sub

        Public Sub LoadState(state As String)
            Me.State = state
        End Sub
    End Class

    ''' <summary>
    ''' The palette's tool bar (its status bar): the settings "Hidden" hide it.
    ''' </summary>
    Friend Class PaletteToolbar
        Private ReadOnly _bar As Control

        Public Sub New(bar As Control)
            _bar = bar
        End Sub

        Public Sub ApplySettings(settings As String)
            If _bar IsNot Nothing Then _bar.Visible = Not String.Equals(settings, "Hidden", StringComparison.OrdinalIgnoreCase)
        End Sub
    End Class

    ''' <summary>
    ''' The host window the status-bar buttons of the palette are on (its status bar holds the
    ''' "ButtonNextPalette3DBase" and "ButtonCancel" panels).
    ''' </summary>
    Public Class Shell
        Inherits Form

        Public Property StatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    End Class

    ''' <summary>
    ''' The colour dialog of the colour command: a colour dialog that remembers one custom colour and
    ''' whether a colour was chosen.
    ''' </summary>
    Friend Class ColorPickerDialog
        Inherits ColorDialog

        Public Property CustomColor As Color
        Public Property ColorSelected As Boolean

        Public Overloads Function ShowDialog() As DialogResult
            If Not CustomColor.IsEmpty Then CustomColors = {ColorTranslator.ToOle(CustomColor)}
            Dim result = MyBase.ShowDialog()
            ColorSelected = (result = DialogResult.OK)
            If ColorSelected AndAlso CustomColors.Length > 0 Then CustomColor = ColorTranslator.FromOle(CustomColors(0))
            Return result
        End Function
    End Class

End Namespace
