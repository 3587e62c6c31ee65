Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ' The palette's view state that its constructor (palette3DBase.Constructor.vb) starts with; written from
    ' those assignments, typed by the values they get.
    Private _tempFolder As String
    ''' <summary>
    ''' Until assigned, each field here holds its type's default: 0 for every Integer and False for
    ''' every Boolean flag.
    ''' </summary>
    Private _selectedRowCount As Integer
    Private _visibleObjectCount As Integer
    Private _isLoading As Boolean
    Private _isDragging As Boolean
    Private _isRendering As Boolean
    Private _activeViewport As Integer
    Private _selectionChanging As Boolean
    Private _mouseDown As Boolean
    Private _mouseMoved As Boolean
    Private _ctrlPressed As Boolean
    Private _shiftPressed As Boolean
    Private _altPressed As Boolean
    Private _rowsSelected As Boolean
    Private _suspendRefresh As Boolean
    Private _dragStarted As Boolean
    Private _dropAllowed As Boolean
    Private _cameraInitialized As Boolean
    ''' <summary>
    ''' Typed Object, so it can hold a value of any type, and it is Nothing until assigned.
    ''' </summary>
    Private _lastHitObject As Object
    Private _viewportsCreated As Boolean
    Private _showAxes As Boolean
    ''' <summary>
    ''' The Color fields hold Color.Empty until the constructor gives them a value.
    ''' </summary>
    Private _textColor As Color
    Private _landingZoneColor As Color
    Private _landingZoneFontColor As Color
    Private _wireframe As Boolean
    ''' <summary>
    ''' It is Nothing, not an empty string, until assigned.
    ''' </summary>
    Private _statusText As String
    Private _closing As Boolean
    Private _alternateRowColor As Color
    Private _rowSelectedColor As Color
    Private _disabledFontColor As Color
    Private _bucketHeaderColor As Color
    Private _bucketFontColor As Color
    Private _fontColor As Color
    Private _borderColor As Color
    Private _labelColor As Color
    Private _backgroundColor As Color
    Private _refreshPending As Boolean
    ''' <summary>
    ''' It starts at 0.0 until assigned.
    ''' </summary>
    Private _zoomLevel As Double

End Class
End Namespace
