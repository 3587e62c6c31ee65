' Written for part 010 from its callers (ActorHelper.GetModelAABB in DataModel/Helpers, 020's
' palette3DBase): the 3D and 2D actors of the view's model. Nothing when the model has no such
' reference geometry.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

Namespace DataModelView
    Partial Public MustInherit Class ModelView

        Public ReadOnly Property Actors3D As Actor3DCollection
            Get
                Return Me.Model.ReferenceGeometry3D?.Actors
            End Get
        End Property

        Public ReadOnly Property Actors2D As Actor2DCollection
            Get
                Return Me.Model.ReferenceGeometry2D?.Actors
            End Get
        End Property

        Public ReadOnly Property Actor3DKeys As IEnumerable(Of Actor3DKey)
            Get
                If Me.Actors3D Is Nothing Then Return New List(Of Actor3DKey)
                Return Me.Actors3D.Select(Function(a) a.Key).ToList()
            End Get
        End Property

        Public ReadOnly Property Actor2DKeys As IEnumerable(Of Actor2DKey)
            Get
                If Me.Actors2D Is Nothing Then Return New List(Of Actor2DKey)
                Return Me.Actors2D.Select(Function(a) a.Key).ToList()
            End Get
        End Property

        ''' <summary>
        ''' The actor of the key, Nothing when the model has none.
        ''' </summary>
        Public ReadOnly Property Actor3D(key As Actor3DKey) As Actor3D
            Get
                Return Me.Actors3D?.Item(key)
            End Get
        End Property

        Public ReadOnly Property Actor2D(key As Actor2DKey) As Actor2D
            Get
                Return Me.Actors2D?.Item(key)
            End Get
        End Property
    End Class
End Namespace
