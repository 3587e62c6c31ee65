Imports System.IO
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Runtime
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Belritro.Simplebim.Developer.Desktop.Windows.DC

Namespace Geometry3D
    Partial Public MustInherit Class palette3DBase
        Inherits UserControl
        Implements IWithRibbonTab
        Implements IWithModuleConfiguration

#Region " private vars "

        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on a thread-pool thread unless its
        ''' SynchronizingObject is set, so Elapsed handlers that touch this control must marshal
        ''' back to the UI thread.
        ''' </summary>
        Private WithEvents downTimer As System.Timers.Timer
        Private WithEvents upTimer As System.Timers.Timer
        Private WithEvents leftTimer As System.Timers.Timer
        Private WithEvents rightTimer As System.Timers.Timer
        ''' <summary>
        ''' Declared WithEvents like the four timers above, so any handler bound with Handles
        ''' attaches and detaches by itself whenever the field is reassigned.
        ''' </summary>
        Private WithEvents _dragAndDropTimer As System.Timers.Timer

#End Region

#Region " construction / finalization "

        ''' <summary>
        ''' Every field gets its default before InitializeComponent, so anything the designer code
        ''' sets off sees initialized state.
        ''' </summary>
        Public Sub New()

            ' initialize vars
            _tempFolder = Path.GetTempPath()
            ' Of the flags set in this block, only _showLandingZone,
            ' _reactToConfigurationChangeIfRowsSelected, _propertyEditingNoDefaultValue, _unloaded
            ' and _showAxes start True; every other flag starts False.
            _showStatusBarButtons = False
            _numberOfViewports = 1
            _uniqueBuckets = False
            _showTitles = False
            _showLandingZone = True
            _showClassificationNameAsTitle = False
            _showDragAndDropTitles = False
            _createClassificationsOntheFly = False
            _specialNumberOneBucket = False
            _keepSpecialBucketOntheLeft = False
            _bucketType = palette3DBase.BucketType.CONTAINER
            _showLabels = False
            _reactToConfigurationChangeIfRowsSelected = True
            _propertyEditingNoDefaultValue = True
            _defaultBucketName = String.Empty
            _showTitleButtons = False
            _selectedRowCount = 0
            _visibleObjectCount = 0
            _isLoading = False
            _isDragging = False
            _representationStyle = RepresentationStyleType.Selection
            _status = StatusType.NotDefined
            _isRendering = False
            ' The active viewport starts at -1 while _viewportsCreated is still False, so it
            ' cannot match a viewport index of zero or more.
            _activeViewport = -1
            _selectionChanging = False
            ' Mouse and modifier-key state all start released, so the first input event is read as
            ' if no button or key were held.
            _mouseDown = False
            _mouseMoved = False
            _ctrlPressed = False
            _selectionMode = SelectionMode.SELECTOBJECTS
            _shiftPressed = False
            _altPressed = False
            _rowsSelected = False
            _suspendRefresh = False
            _dragStarted = False
            _dragAndDropMode = Geometry3D.DragAndDropMode.Objects
            _dropAllowed = False
            _initialized = False
            _toolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo(String.Empty, Infragistics.Win.ToolTipImage.Default, String.Empty, Infragistics.Win.DefaultableBoolean.True)
            ' _unloaded starts True alongside _initialized False, so the control counts as not
            ' loaded until other code changes these flags.
            _unloaded = True
            _inPaletteCache = False
            _cameraInitialized = False
            _lastHitObject = Nothing
            _viewportsCreated = False
            _showAxes = True
            ' Text starts black, while the landing zone starts light gray with white text on it.
            _textColor = Color.Black
            _landingZoneColor = System.Drawing.Color.LightGray
            _landingZoneFontColor = Color.White
            _wireframe = False
            _renderer = palette3DBase.Renderer.VTK
            _statusText = String.Empty
            _closing = False
            ' FromArgb with three arguments gives fully opaque colours (alpha 255); for example
            ' 250, 250, 250 is a near-white grey for alternate rows, just off the 255, 255, 255
            ' background set below.
            _alternateRowColor = Drawing.Color.FromArgb(250, 250, 250)
            _rowSelectedColor = Drawing.Color.FromArgb(210, 210, 210)
            _disabledFontColor = Drawing.Color.FromArgb(190, 190, 190)
            _bucketHeaderColor = Drawing.Color.FromArgb(144, 181, 242)
            _bucketFontColor = Drawing.Color.FromArgb(179, 204, 246)
            _fontColor = Drawing.Color.FromArgb(107, 156, 238)
            _borderColor = Drawing.Color.FromArgb(168, 168, 168)
            _labelColor = Drawing.Color.FromArgb(127, 127, 127)
            _backgroundColor = Drawing.Color.FromArgb(255, 255, 255)
            _refreshPending = False
            ' The zoom level starts at 0.0, along with _cameraInitialized set to False above.
            _zoomLevel = 0.0

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
        End Sub

#End Region

#Region " properties "

        ''' <summary>
        ''' Reading this goes through ConfigurationObject, so it creates the settings object if none
        ''' exists yet.
        ''' </summary>
        Public ReadOnly Property Configuration As Core.ModuleConfiguration Implements IWithModuleConfiguration.Configuration
            Get
                ' The settings object's own configuration: what is changed here is kept by it.
                Return Me.ConfigurationObject.Configuration
            End Get
        End Property

        Protected ReadOnly Property ConfigurationObject() As configPalette3DBase
            Get
                ' The settings object is created on first access. If _configuration already holds
                ' an object that is not a configPalette3DBase, the CType below throws
                ' InvalidCastException.
                If Me._configuration Is Nothing Then Me._configuration = New configPalette3DBase()
                ' After the first access every caller receives this same instance, so settings
                ' written through it are seen by Configuration and by every other reader.
                Return Me._configuration
            End Get
        End Property

#End Region

#Region " methods "




#End Region

    End Class
End Namespace
