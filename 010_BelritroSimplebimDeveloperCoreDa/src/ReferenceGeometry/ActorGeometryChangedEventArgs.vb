Namespace ReferenceGeometry
    ''' <summary>
    ''' Once any of the geometry related properties <see cref="Actor3D.VertexCount"/>, <see cref="Actor3D.TriangleCount"/>
    ''' or <see cref="Actor3D.VerticesHaveNormals"/> has changed, this event occurs. 
    ''' </summary>
    Public Class ActorGeometryChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The actor whose geometry related properties have changed.
        ''' </summary>
        Private _actor As Actor3D

        ''' <summary>
        ''' Initialises this instance.
        ''' </summary>
        ''' <param name="actor">The actor whose geometry related properties have changed.</param>
        Friend Sub New(actor As Actor3D)
            ' Keeps the given actor reference as it is. Nothing here checks it or copies it.
            _actor = actor
        End Sub

        ''' <summary>
        ''' Gets the actor whose geometry related properties have changed.
        ''' </summary>
        Public ReadOnly Property Actor As Actor3D
            Get
                ' Returns the same instance that was passed to the constructor.
                Return _actor
            End Get
        End Property
    End Class
End Namespace
