' Tells handlers of a model view activation whether a model change was performed, as a flag the
' Friend constructor sets once.
Namespace Players

    Public Class ModelViewActivateEventArgs
        Inherits EventArgs

        Private m_IsChangedModelPerformed As Boolean

        Friend Sub New(ByVal modelChanged As Boolean)
            MyBase.New()
            m_IsChangedModelPerformed = modelChanged
        End Sub

        Public ReadOnly Property ModelChanged() As Boolean
            Get
                Return m_IsChangedModelPerformed
            End Get
        End Property
    End Class
End Namespace
