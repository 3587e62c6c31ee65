Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace ReferenceGeometry

    ''' <summary>
    ''' Reference Geometry Entity
    ''' </summary>
    Public NotInheritable Class ReferenceGeometry2D
        Inherits ReferenceGeometryBase
#Region " Types & objects "
        Private m_actors As Actor2DCollection
        Private m_geometryNodes As Geometry2DNodeCollection
        Private m_triangulator As Geometry2DTriangulator
        Private m_disposing As Boolean
        Private m_items As Geometry2DItemCollection
#End Region

#Region " Constructors / initializers / finalizers "
        Private Sub Initialize()
            ' Each collection and the triangulator receive this instance as their owner.
            m_actors = New Actor2DCollection(Me)
            m_geometryNodes = New Geometry2DNodeCollection(Me)
            m_triangulator = New Geometry2DTriangulator(Me)
            m_items = New Geometry2DItemCollection(Me)
        End Sub

        ''' <summary>
        ''' A key of -1 takes a new key; a stream reader passes the stored one (written for part 010
        ''' from ReferenceGeometryCollection's calls, as ReferenceGeometry3D's).
        ''' </summary>
        Friend Sub New(ByVal parent As ReferenceGeometryCollection, ByVal lengthUnit As Units.LengthUnit, Optional ByVal keyValue As Integer = -1)
            MyBase.New(parent, lengthUnit, keyValue)
            Initialize()
        End Sub

#End Region


        ''' <summary>
        ''' The 2D geometry items the nodes refer to.
        ''' </summary>
        Friend ReadOnly Property Items As Geometry2DItemCollection
            Get
                Return m_items
            End Get
        End Property

        Public ReadOnly Property Actors() As Actor2DCollection
            Get
                Return m_actors
            End Get
        End Property


        ''' <summary>
        ''' Every data model linked to this geometry drops the actor; with no linked models nothing
        ''' happens.
        ''' </summary>
        Friend Sub HandleActorDelete(actor As Actor2D)
            For Each model In Me.DatamodelReferences
                model.RemoveActor(actor)
            Next
        End Sub

        ''' <summary>
        ''' Forwards the change to each linked model, in the order DataModels yields them.
        ''' </summary>
        Friend Sub HandleActorChange(actor As Actor2D, changeType As ActorChangeType)
            For Each model In Me.DatamodelReferences
                model.OnActor2DGeometryChanged(actor, changeType)
            Next

        End Sub

        ''' <summary>
        ''' Tells every model using this geometry that the actor's transformation changed (Actor2D
        ''' calls it after setting or clearing its matrix; written for part 010 from those calls).
        ''' </summary>
        Friend Sub SetDirty(actor As Actor2D)
            For Each model In Me.DatamodelReferences
                model.OnActor2DTransformationChanged(actor)
            Next
        End Sub

        <CLSCompliant(False)>
        Public ReadOnly Property Nodes() As Geometry2DNodeCollection
            Get
                Return m_geometryNodes
            End Get
        End Property

        Friend ReadOnly Property Triangulator() As Geometry2DTriangulator
            Get
                Return m_triangulator
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty() As Boolean
            Get
                ' True only when actors, nodes and triangulator are all empty; a single entry in
                ' any of them makes the geometry non-empty.
                Return Me.m_actors.Count = 0 _
                    AndAlso Me.m_geometryNodes.Count = 0 _
                    AndAlso Me.m_triangulator.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Clears actors and triangulator; Actors returns Nothing afterward.
        ''' </summary>
        Protected Overrides Sub DisposeChild()
            Me.m_actors = Nothing
            Me.m_triangulator = Nothing
        End Sub
    End Class
End Namespace
