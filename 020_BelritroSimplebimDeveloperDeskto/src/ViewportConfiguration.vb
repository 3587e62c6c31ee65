' Holds the view state for one viewport so it can be stored and restored later: the camera matrix,
' per-key actor materials and clipping planes, an optional zoom level, a rotation point, a
' clipping toggle, and the set of hidden bucket keys. The first constructor records only a bucket
' number and leaves every view part empty. The second captures a matrix, materials, planes and the
' toggle, but leaves the bucket number at zero and the zoom level and rotation point unset.
' Callers use the Has* checks to apply only the parts that were captured.
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D

Public Class ViewportConfiguration
    ''' <summary>
    ''' Only the first constructor assigns this value; the second leaves it at zero.
    ''' </summary>
    Private _bucketNumber As Integer

    Public Sub New(bucketNumber As Integer)
        _bucketNumber = bucketNumber
        ' Every view part is cleared here, so each Has* check returns False until a caller assigns
        ' that part.
        _clippingPlanes = Nothing
        _modelViewMatrix = Nothing
        _visibleActorProperties = Nothing
        _zoomLevel = Nothing
        _RotationPoint = Nothing
        _clippingPlanesOn = False
    End Sub

    ''' <summary>
    ''' The zoom level and rotation point are not set here, so HasZoomLevel returns False for a
    ''' configuration built this way.
    ''' </summary>
    Public Sub New(clippingPlanes As Dictionary(Of Integer, ClippingPlane), modelViewMatrix As Matrix4, visibleActorProperties As Dictionary(Of Integer, ActorMaterials), clippingPlanesOn As Boolean)
        _clippingPlanes = clippingPlanes
        _modelViewMatrix = modelViewMatrix
        _visibleActorProperties = visibleActorProperties
        _clippingPlanesOn = clippingPlanesOn
    End Sub

#Region "View Configuration"

    Private _modelViewMatrix As Matrix4

    Public Property ModelViewMatrix As Matrix4
        Get
            Return _modelViewMatrix
        End Get
        Set(value As Matrix4)
            _modelViewMatrix = value
        End Set
    End Property

    Private _visibleActorProperties As Dictionary(Of Integer, ActorMaterials)

    Public Property VisibleActorProperties As Dictionary(Of Integer, ActorMaterials)
        Get
            Return _visibleActorProperties
        End Get
        Set(value As Dictionary(Of Integer, ActorMaterials))
            _visibleActorProperties = value
        End Set
    End Property

    Private _clippingPlanes As Dictionary(Of Integer, ClippingPlane)

    Friend Property ClippingPlanes As Dictionary(Of Integer, ClippingPlane)
        Get
            Return _clippingPlanes
        End Get
        Set(value As Dictionary(Of Integer, ClippingPlane))
            _clippingPlanes = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so "no zoom captured" stays distinct from a zoom of zero.
    ''' </summary>
    Private _zoomLevel As Double?

    Public Property ZoomLevel As Double?
        Get
            Return _zoomLevel
        End Get
        Set(value As Double?)
            _zoomLevel = value
        End Set
    End Property

    Private _RotationPoint As Vector3

    Public Property RotationPoint As Vector3
        Get
            Return _RotationPoint
        End Get
        Set(value As Vector3)
            _RotationPoint = value
        End Set
    End Property

    Private _clippingPlanesOn As Boolean

    Public Property ClippingPlanesOn As Boolean
        Get
            Return _clippingPlanesOn
        End Get
        Set(value As Boolean)
            _clippingPlanesOn = value
        End Set
    End Property

    ''' <summary>Set once the 3D palette has handed this configuration's clipping planes to the engine.</summary>
    Public Property ClippingPlanesLoaded As Boolean

    ''' <summary>Bucket keys hidden in this viewport.</summary>
    Public ReadOnly Property HiddenBuckets As New HashSet(Of Integer)

    ''' <summary>
    ''' Each check only tests for a missing value. An empty dictionary still counts as present.
    ''' </summary>
    Friend Function HasModelViewMatrix() As Boolean
        Return _modelViewMatrix IsNot Nothing
    End Function

    Friend Function HasClippingPlanes() As Boolean
        Return _clippingPlanes IsNot Nothing
    End Function

    Friend Function HasActorProperties() As Boolean
        Return _visibleActorProperties IsNot Nothing
    End Function

    Friend Function HasZoomLevel() As Boolean
        Return _zoomLevel.HasValue
    End Function

    Friend Function HasRotationPoint() As Boolean
        Return _RotationPoint IsNot Nothing
    End Function

#End Region

End Class
