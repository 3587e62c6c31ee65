Namespace ReferenceGeometry
    ''' <summary>
    ''' Arguments for the Actor2DTransFormationChanged event.
    ''' </summary>
    Public Class Actor2DTransformationChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Set only by the Friend constructor and read-only afterwards, so every handler sees the
        ''' same actor.
        ''' </summary>
        Private _actor As Actor2D

        Friend Sub New(actor As Actor2D)
            _actor = actor
        End Sub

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
