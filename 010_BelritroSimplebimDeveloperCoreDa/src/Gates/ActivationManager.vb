''' <summary>
''' Stand-in for the activation (licence) gate that ModelView names and no file defines. The gate
''' stays in force: no feature id is activated.
''' </summary>
Friend NotInheritable Class ActivationManager

    Private Shared ReadOnly _instance As New ActivationManager()

    Friend Shared ReadOnly Property Instance As ActivationManager
        Get
            Return _instance
        End Get
    End Property

    Friend Function IsActivated(ByVal featureId As Integer) As Boolean
        Return False
    End Function

End Class
