' Declares the abstract base for a Windows Forms user control that takes part in a ribbon tab and
' in module configuration through the two interfaces it implements. Dispose releases the
' designer's component container before handing off to the base control. The fields hold
' Infragistics status-bar, tooltip, data-source and combo controls, ribbon buttons, colours,
' navigation timing, and option flags for viewports, titles and buckets. Derived classes must
' supply an instance Guid, a reaction to landed drag-and-drop content, and the creation of default
' palette configurations.
Imports System.Windows.Forms
Imports Belritro.Simplebim.Developer.Desktop.Interfaces
Imports Infragistics.Win.FormattedLinkLabel
Imports Belritro.Simplebim.Developer.Core.DataCube

Namespace Geometry3D

    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    <System.CLSCompliant(False)> _
    Partial Public MustInherit Class palette3DBase
        Inherits System.Windows.Forms.UserControl
        Implements Ribbon.IWithRibbonTab
        Implements Core.IWithModuleConfiguration

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Try/Finally makes the base control dispose even when releasing the component
            ' container throws.
            Try
                ' Components are released only when disposing is True, which is the explicit
                ' Dispose path; on the finalizer path, where it is False, they are left alone. The
                ' Nothing check covers a control whose designer created no container.
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Fields marked WithEvents let Handles clauses bind to them, and assigning a new object to
        ''' such a field moves those handlers from the old instance to the new one automatically.
        ''' </summary>
        Private WithEvents LandingZone1 As LandingZone

        Private WithEvents _contextMenu As ContextMenu

        Private WithEvents _usb3DPalette As Infragistics.Win.UltraWinStatusBar.UltraStatusBar

        Private WithEvents _tooltipManager As Infragistics.Win.UltraWinToolTip.UltraToolTipManager

        Private WithEvents _udsQS As Infragistics.Win.UltraWinDataSource.UltraDataSource

        Private WithEvents _ucQS As Infragistics.Win.UltraWinGrid.UltraCombo

        Private _driverGuid As String

        'Protected Declarations
        Protected _showStatusBarButtons As Boolean
        ''' <summary>
        ''' These option fields are Protected, so derived palettes read and set them directly. Until
        ''' assigned they keep the language defaults: False, zero, Nothing for the bucket name, and
        ''' the enum's zero value.
        ''' </summary>
        Protected _numberOfViewports As Integer
        Protected _uniqueBuckets As Boolean
        Protected _showTitles As Boolean
        Protected _showLandingZone As Boolean
        Protected _showClassificationNameAsTitle As Boolean
        Protected _showDragAndDropTitles As Boolean
        Protected _createClassificationsOntheFly As Boolean
        Protected _specialNumberOneBucket As Boolean
        Protected _keepSpecialBucketOntheLeft As Boolean
        Protected _bucketType As BucketType
        Protected _showLabels As Boolean
        Protected _reactToConfigurationChangeIfRowsSelected As Boolean
        Protected _speak As Boolean
        Protected _propertyEditingNoDefaultValue As Boolean
        Protected _defaultBucketName As String
        Protected _showTitleButtons As Boolean

        'Layout Elements
        Private _titles As Dictionary(Of Integer, UltraFormattedLinkLabel)

        ''' <summary>
        ''' This field, _titles and _ntCaptions all map an integer key to a formatted link label.
        ''' Each stays Nothing until a dictionary is created for it, so a lookup before then throws.
        ''' </summary>
        Private bucketsTitles As Dictionary(Of Integer, UltraFormattedLinkLabel)

        Private _ntCaptions As Dictionary(Of Integer, UltraFormattedLinkLabel)

        Private _currentRowView As DataModelView.RowViewCollection

        Private _identity As Identification.IdentityBase

        Private _bucketManager As BucketManager

        Private _minRoom As Integer

        Private _maxRoom As Integer

        Private _setPalette As Boolean

        ''' <summary>
        ''' WithEvents works on this interface-typed field too, so handlers bind to whatever
        ''' I3DComponent implementation is assigned.
        ''' </summary>
        Private WithEvents _engine3D As I3DComponent

        Private WithEvents _modelPlayer As Players.SingleModelPlayer

        Protected WithEvents _modelView As DataModelView.ModelView

        Protected WithEvents _model As DataModel.Model

        Private _initialized As Boolean

        Protected _instanceGuid As Guid

        Private WithEvents _configuration As configPalette3DBase

        Private _representationStyle As RepresentationStyleType

        Private _status As StatusType

        Private _statusSet As Boolean

        Private _configurationGuid As Guid

        Private _configurationIndex As Integer

        Private _classificationListKeyOrder As Core.DataCube.Identification.ActorKeyValueCollection

        Private _lengthUnit As LengthUnitType

        Private _ribbonToggleButton As Ribbon.RibbonToggleButton

        Private _selectionGuid As Guid

        Private _bodyLoaded As Boolean

        Private _layoutedOnce As Boolean

        Private _modelPlayerLinked As Boolean

        Private _selectionChangeReceiveLock As Boolean

        Private _reactToConfigurationChangeLock As Boolean

        Private _selectionMode As SelectionMode

        Private _engine3DLoaded As Boolean

        Private _engine2DLoaded As Boolean

        Private _modelPlayerLoaded As Boolean

        Private _mousePressed As Boolean

        Private CBG As Boolean

        Private WithEvents _visualizationButtonsToggleHandler As Ribbon.RibbonToggleButton.RibbonToggleButtonPressedEventHandler

        Private _dragAndDropMode As DragAndDropMode

        Private DragAndDropTypeSupported As Boolean

        Private _panning As Boolean

        ''' <summary>
        ''' The Post buttons are toggle buttons, which keep a pressed state, while the four Report
        ''' buttons below are plain ribbon buttons.
        ''' </summary>
        Private PostIssueButton As Ribbon.RibbonToggleButton

        Private PostRiskButton As Ribbon.RibbonToggleButton

        Private PostMeetingButton As Ribbon.RibbonToggleButton

        Private IssueReportButton As Ribbon.RibbonButton

        Private RiskReportButton As Ribbon.RibbonButton

        Private ProblemReportButton As Ribbon.RibbonButton

        Private MeetingReportButton As Ribbon.RibbonButton

        Private WithEvents _ribbonShowEdgesToggleButton As Ribbon.RibbonToggleButton

        ''' <summary>
        ''' This field and the colour fields after it are Color structures, so until assigned they
        ''' equal Color.Empty rather than Nothing.
        ''' </summary>
        Private _colorBackground As Color

        Private _transparency As Core.DataCube.ReferenceGeometry.Transparency

        Private _objectMarkerDiameter As Integer

        Private _toolTipInfo As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo

        Private _toolTipRowView As DataModelView.RowView

        Private _pickDataStyle As Query.PickDataStyle

        Private _toolTipText As String

        Private _toolTipDelay As Integer

        Protected _unloaded As Boolean

        Protected _inPaletteCache As Boolean

        Private _quickSearchLoaded As Boolean

        Private _quickSearchLock As Boolean

        ''' <summary>
        ''' The default comparer makes the string keys case-sensitive, and adding a key that already
        ''' exists throws.
        ''' </summary>
        Private _quickSearchItems As Dictionary(Of String, Infragistics.Win.ValueListItem)

        Private _ribbonOptionSet As Ribbon.RibbonOptionSet

        Private _peelingOn As Boolean

        Private _clippingOn As Boolean

        Private _measurementOn As Boolean

        Private _ribbonBackColor As Color

        Private _ribbonTextColor As Color

        Private _ribbonIconBackColor As Color

        Private _ribbonColorsSet As Boolean

        Private _tooltipsEnabled As Boolean

        Private _toolTipDisplayStyle As Infragistics.Win.ToolTipDisplayStyle

        Private _renderer As Renderer

        Private _rendererSet As Boolean

        Private _rendererName As String

        Private _rendererVersion As String

        Private _viewportConfiguration As Dictionary(Of Integer, ViewportConfiguration)

        Private _viewportsConfigured As Boolean

        Private _textMarkerForegroundColor As Color

        Private _textMarkerBackgroundColor As Color

        Private _selectionColor As Color

        Private _highlightColor As Color

        Private _hoverColor As Color

        Private _pickColor As Color

        Private _edgeColor As Color

        Private _boundingBoxColor As Color

        Private _measurementColor As Color

        Private _zoomFactor As Double

        Private _navigating As Boolean

        Private _navigationSpeed As Double

        ''' <summary>
        ''' The Stopwatch is Nothing until one is created. Once started, it reports elapsed time.
        ''' </summary>
        Private _navigationStopwatch As Stopwatch

        Private _dragStartX As Integer

        Private _dragStartY As Integer

        Public Event ModelLoaded As ModelLoadedEventHandler

        Protected MustOverride ReadOnly Property InternalInstanceGUID As Guid

        ''' <summary>
        ''' Each concrete palette decides how to react to landed drag-and-drop content, given the
        ''' wrapper's Guid and the content type.
        ''' </summary>
        Protected MustOverride Sub notifyDragAndDropLanded(ByVal DragAndDropWrapperGuid As Guid, ByVal content As DragDropContentType)

        ''' <summary>
        ''' With three MustOverride members, palette3DBase cannot be instantiated, and every
        ''' concrete subclass must implement all three.
        ''' </summary>
        Protected MustOverride Sub CreateDefaultPaletteConfigurations()

    End Class

End Namespace
