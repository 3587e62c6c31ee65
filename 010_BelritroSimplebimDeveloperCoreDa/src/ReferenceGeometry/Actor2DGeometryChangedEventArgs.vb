Namespace ReferenceGeometry
    ''' <summary>
    ''' Arguments for the Actor2DGeometryChanged event.
    ''' </summary>
    Public Class Actor2DGeometryChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Both values are set only by the Friend constructor, so only this assembly creates these
        ''' arguments. They cannot change after construction.
        ''' </summary>
        Private _actor As Actor2D
        Private _changeType As ActorChangeType

        Friend Sub New(actor As Actor2D, changeType As ActorChangeType)
            _changeType = changeType
            _actor = actor
        End Sub

        ''' <summary>
        ''' Returns the kind of change.
        ''' </summary>
        Public ReadOnly Property ChangeType As ActorChangeType
            Get
                Return _changeType
            End Get
        End Property

        ''' <summary>
        ''' Returns the changed actor.
        ''' </summary>
        Public ReadOnly Property Actor As Actor2D
            Get
                Return _actor
            End Get
        End Property
    End Class
End Namespace
