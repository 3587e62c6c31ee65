Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Data
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Exceptions
Imports Belritro.Simplebim.Developer.Core.Library
Imports Belritro.Simplebim.Developer.Core.Math.Interval
Imports Belritro.Simplebim.Developer.Core.Math.Matrix
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D


Namespace Geometry3D

    <CLSCompliant(False)>
    Partial Public Class Bucket3D
        Implements IDisposable

#Region "Constructor"

        ''' <summary>
        ''' Starts the bucket empty, with the actor count shown in Name, object selection mode, no
        ''' painting or triangulation, and no peeling (level 0, step 1). The model view and engine
        ''' are held until Unload.
        ''' </summary>
        Public Sub New(ByVal modelview As Core.DataCube.DataModelView.ModelView, ByVal engine3D As I3DComponent, ByVal initialBucketNumber As Integer)
            _isSpecialBucket = False
            _classification = Nothing
            _isUpdating = False
            _isPeeling = False
            _peelLevel = 0
            _peelStep = 1
            _painting = False
            _showBorders = False
            _showActorCount = True
            _representationStyle = RepresentationStyleType.Selection
            _selectionMode = Geometry3D.SelectionMode.SELECTOBJECTS
            _status = StatusType.NotDefined
            _modelview = modelview
            _engine3D = engine3D
            _bucketNumber = initialBucketNumber
            ' Each actor set starts empty here and is set to Nothing in Unload, so the Has, Is and
            ' Contains members below work only between these two points.
            _included = New Identification.ActorKeyValueCollection()
            _visible = New Identification.ActorKeyValueCollection()
            _selected = New Identification.ActorKeyValueCollection()
            _highlighted = New Identification.ActorKeyValueCollection()
            _peeled = New Identification.ActorKeyValueCollection()
            _colors = New Dictionary(Of Integer, ActorMaterials)()
            _rewinder = New Rewinder(10)
            _representationStyle = RepresentationStyleType.Selection
            _status = StatusType.NotDefined
            _increment = 1
            _triangulating = False
            _offsetVector = New Core.Math.Double.Vector3()
        End Sub
#End Region

#Region "Unload"

        ''' <summary>
        ''' Drops every reference the bucket holds, so its leftover geometry no longer keeps the
        ''' model view, the engine or the actor sets alive. Any member that reads the actor sets or
        ''' colours afterwards meets Nothing.
        ''' </summary>
        Public Sub Unload() Implements IDisposable.Dispose
            ' remove reference to modelview to improve performance
            ' in Engine3D.ReleaseReferences in cases where the modelview gets gargabe collected already
            ' but still tons of geometry is left in bucket referencing moldelview. Unloading of
            ' geometry would take forever as each access to ModelView.ActorIndexLookup was very slow
            ' This fix improves the time needed to unload models with >2M actors from 5min to a few secs!
            _modelview = Nothing
            _engine3D = Nothing
            _included = Nothing
            _visible = Nothing
            _selected = Nothing
            _highlighted = Nothing
            _peeled = Nothing
            _colors = Nothing
            _rewinder = Nothing
            ' The row cursor is reset together with the row it pointed at, so neither keeps a
            ' stale position or row.
            _currentRowIndex = 0
            _currentRow = Nothing
        End Sub
#End Region

        Public Property IsSpecialBucket As Boolean
            Get
                Return _isSpecialBucket
            End Get
            Set(ByVal value As Boolean)
                _isSpecialBucket = value
            End Set
        End Property

        ''' <summary>
        ''' Set to False by the constructor. It only changes through IsSpecialBucket.
        ''' </summary>
        Private _isSpecialBucket As Boolean

#Region "Culling"

        Public Property CullingIdentity As Identification.IdentityBase
            Get
                Return _cullingIdentity
            End Get
            Set(ByVal value As Identification.IdentityBase)
                _cullingIdentity = value
            End Set
        End Property

        Private _cullingIdentity As Identification.IdentityBase

        Public Property CullingValue As String
            Get
                Return _cullingValue
            End Get
            Set(ByVal value As String)
                _cullingValue = value
            End Set
        End Property

        Private _cullingValue As String

        Public Property DragAndDropTitle As String
            Get
                Return _dragAndDropTitle
            End Get
            Set(ByVal value As String)
                _dragAndDropTitle = value
            End Set
        End Property

        Private _dragAndDropTitle As String

#End Region

#Region "Classification Property"

        Public Property Name As String
            Get
                ' With _showActorCount on (the constructor default), the included count is
                ' appended: _name "Walls" with 12 included actors gives "Walls (12)".
                If _showActorCount Then
                    If _included.Count <> 0 Then
                        Return String.Format("{0} ({1})", _name, _included.Count)
                    End If
                    ' An empty bucket shows "NA" instead of 0, e.g. "Walls (NA)". The count is
                    ' never shown as zero.
                    Return String.Format("{0} ({1})", _name, "NA")
                End If
                ' This path is the only one that does not read _included, so it is the only one
                ' that still works after Unload.
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>	The name of the classification. 	</summary>
        Private _name As String

#End Region

#Region "Viewer Properties"

        Private _painting As Boolean

        Public Property Painting() As Boolean
            Get
                Return _painting
            End Get
            Set(ByVal value As Boolean)
                _painting = value
            End Set
        End Property

        ''' <summary>    The bucket number (unique in modelview). </summary>
        Private _bucketNumber As Integer

        Private _showBorders As Boolean

        Private _showActorCount As Boolean

        ''' <summary>
        ''' Not set in the constructor, so labels start off (False).
        ''' </summary>
        Private _showLabels As Boolean

        Private _documentFlags As Dictionary(Of String, Boolean)

        Private _languageKey As String

        Private _currentRow As RowView

        Private _representationStyle As RepresentationStyleType

        ''' <summary>    The bucket number (unique in modelview). </summary>
        Public Property BucketNumber() As Integer
            Get
                Return _bucketNumber
            End Get
            Set(ByVal value As Integer)
                ' The constructor's initial number can be replaced later. Nothing in this class
                ' checks that the new value stays unique.
                _bucketNumber = value
            End Set
        End Property

        ''' <summary>    The classification represented by the bucket </summary>
        Public Property Classification() As ClassificationBase
            Get
                Return _classification
            End Get
            Set(ByVal value As ClassificationBase)
                _classification = value
            End Set
        End Property

        Private _classification As ClassificationBase

        ''' <summary>    The ActorKeys of included Actors in this bucket. </summary>
        Private _included As ActorKeyValueCollection

        ''' <summary>    The ActorKeys of visible actors in this bucket. </summary>
        Private _visible As ActorKeyValueCollection

        ''' <summary>    The ActorKeys of selected actors in this bucket. </summary>
        Private _selected As ActorKeyValueCollection

        ''' <summary>    The ActorKeys of hightlighted actors in this bucket. </summary>
        Private _highlighted As ActorKeyValueCollection

        ''' <summary>    The ActorKeys of peeled actors in this bucket. </summary>
        Private _peeled As ActorKeyValueCollection

        Private _colors As Dictionary(Of Integer, ActorMaterials)

        ''' <summary>    The ActorKeys of included Actors in this bucket. </summary>
        Public ReadOnly Property Included() As ActorKeyValueCollection
            Get
                Return _included
            End Get
        End Property

        ''' <summary>    The ActorKeys of visible Actors in this bucket. </summary>
        Public ReadOnly Property Visible() As ActorKeyValueCollection
            Get
                Return _visible
            End Get
        End Property

        ''' <summary>    The ActorKeys of selected actors in this bucket. </summary>
        Public ReadOnly Property Selected() As ActorKeyValueCollection
            Get
                Return _selected
            End Get
        End Property

        ''' <summary>    The ActorKeys of highlighted actors in this bucket. </summary>
        Public ReadOnly Property Highlighted() As ActorKeyValueCollection
            Get
                Return _highlighted
            End Get
        End Property

        ''' <summary>    The ActorKeys of peeled actors in this bucket. </summary>
        Public ReadOnly Property Peeled() As ActorKeyValueCollection
            Get
                Return _peeled
            End Get
        End Property

        Public ReadOnly Property Colors() As Dictionary(Of Integer, ActorMaterials)
            Get
                Return _colors
            End Get
        End Property

        Private _isModified As Boolean

        Private _stateFlags As Dictionary(Of String, Boolean)

        Private _startIndex As Integer

        Private _endIndex As Integer

        Private _increment As Integer

        Private _rewinder As Rewinder

        Private _currentRowIndex As Integer

        Public Property LabelPropertyIdentity() As Identification.IdentityBase
            Get
                Return _labelPropertyIdentity
            End Get
            Set(ByVal value As Identification.IdentityBase)
                _labelPropertyIdentity = value
            End Set
        End Property

        Private _labelPropertyIdentity As Identification.IdentityBase

        Public Property SelectionMode() As SelectionMode
            Get
                Return _selectionMode
            End Get
            Set(ByVal value As SelectionMode)
                _selectionMode = value
            End Set
        End Property

        Private _selectionMode As SelectionMode

        Private _status As StatusType

        Private _lowerBounds As [Double]()

        Private _upperBounds As [Double]()

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' True only while at least one actor key is included. Like the other Has checks on actor
        ''' sets, it needs the set created in the constructor.
        ''' </summary>
        Public Function HasObjects() As Boolean
            Return (If(_included.Count > 0, True, False))
        End Function

        Public Function HasVisibleObjects() As Boolean
            Return (If(_visible.Count > 0, True, False))
        End Function

        Public Function HasSelectedObjects() As Boolean
            Return (If(_selected.Count > 0, True, False))
        End Function

        Public Function HasHighlightedObjects() As Boolean
            Return (If(_highlighted.Count > 0, True, False))
        End Function

        Public Function HasClassification() As Boolean
            Return ((Nothing IsNot _classification))
        End Function

        Public Function HasCullingIdentityAndValue() As Boolean
            ' An empty culling value counts the same as a missing one. Both the identity and a
            ' non-empty value are required.
            Return ((Nothing IsNot _cullingIdentity AndAlso String.IsNullOrEmpty(_cullingValue) = False))
        End Function

        Public Function HasCullingIdentity() As Boolean
            ' Unlike the check above, this one ignores the culling value.
            Return ((Nothing IsNot _cullingIdentity))
        End Function

        ''' <summary>
        ''' Membership is tested by Int32 actor key. Each Is check reads only its own set and never
        ''' consults _included, so nothing here ties visible, selected or highlighted keys to
        ''' included ones.
        ''' </summary>
        Public Function ContainsActor(ByVal actorKey As Int32) As Boolean
            Return _included.Contains(actorKey)
        End Function

        Public Function IsVisibleActor(ByVal actorKey As Int32) As Boolean
            Return _visible.Contains(actorKey)
        End Function

        Public Function IsSelectedActor(ByVal actorKey As Int32) As Boolean
            Return _selected.Contains(actorKey)
        End Function

        Public Function IsHighlightedActor(ByVal actorKey As Int32) As Boolean
            Return _highlighted.Contains(actorKey)
        End Function

#End Region

#Region "private fields"

        ''' <summary>
        ''' Declared WithEvents, so assigning Nothing in Unload also detaches any handlers bound to
        ''' it through Handles clauses.
        ''' </summary>
        Private WithEvents _modelview As Core.DataCube.DataModelView.ModelView


        ''' <summary>
        ''' The 3d engine of the bucket
        ''' </summary>
        Private _engine3D As I3DComponent

        Private _scaleX As Double

        Private _scaleY As Double

        Private _scaleZ As Double

        Private _peelLevel As Integer

        Private _peelStep As Integer

        Private _isUpdating As Boolean


        ''' <summary>
        ''' used to avoid recursive loops on peeling
        ''' </summary>
        Private _isPeeling As Boolean

        ''' <summary>
        ''' Indicates whether a triangulation process is running. This is relevant since the triangulation
        ''' is performed in a separate thread but the painting only takes place after a return to the main thread.
        ''' Thus we need to make sure that at the time we perform the repaint operation, the bool triangulating is
        ''' set to false.
        ''' </summary>
        Private _triangulating As Boolean

        Private _originPoint As Double()

        Private _offsetVector As Core.Math.Double.Vector3

#End Region

    End Class

End Namespace
