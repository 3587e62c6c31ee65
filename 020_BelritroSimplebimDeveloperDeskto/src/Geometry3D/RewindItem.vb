' Records one undoable change to a Bucket3D: the bucket it touched, the kind of change, and one or
' two handle collections. Rewinder reads these fields to reverse the change or apply it again.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification


Namespace Geometry3D
<CLSCompliant(False)> _
Public Class RewindItem
    Private _object_Handles As ActorKeyValueCollection
    ''' <summary>
    ''' Second handle set. For the set-type changes, Rewinder treats ObjectHandles as the earlier
    ''' set and this collection as the set that was applied.
    ''' </summary>
    Private _object_Handles2 As ActorKeyValueCollection
    Private _rewindType As VisualizationType

    Private _bucket As Bucket3D

    Public Sub New(ByVal bucket As Bucket3D, ByVal objectHandles As ActorKeyValueCollection, _
    ByVal objectHandles2 As ActorKeyValueCollection, ByVal rewindType As VisualizationType)
        Me._bucket = bucket
        Me._object_Handles = objectHandles
        Me._object_Handles2 = objectHandles2
        Me._rewindType = rewindType
    End Sub

    ''' <summary>
    ''' Single-set form for add and remove changes. The second collection is created empty, so
    ''' Handles2 is not Nothing when Rewinder checks its Count.
    ''' </summary>
    Public Sub New(ByVal bucket As Bucket3D, ByVal objectHandles As ActorKeyValueCollection, ByVal rewindType As VisualizationType)
        Me._bucket = bucket
        Me._object_Handles = objectHandles
        Me._object_Handles2 = New ActorKeyValueCollection
        Me._rewindType = rewindType
    End Sub

    Public ReadOnly Property Bucket() As Bucket3D
        Get
            Return _bucket
        End Get
    End Property

    Public ReadOnly Property ObjectHandles() As ActorKeyValueCollection
        Get
            Return _object_Handles
        End Get
    End Property

    Public ReadOnly Property Handles2() As ActorKeyValueCollection
        Get
            Return _object_Handles2
        End Get
    End Property

    Public ReadOnly Property RewindType1() As VisualizationType
        Get
            Return _rewindType
        End Get
    End Property

End Class
End Namespace
