''' <summary>
''' Stand-in for the feature switch that RuleBasedRowGroup names and no file defines. The switch
''' stays in force: no feature id is enabled.
''' </summary>
Friend NotInheritable Class ApplicationConfig

    Private Shared ReadOnly _instance As New ApplicationConfig()

    Friend Shared ReadOnly Property Instance As ApplicationConfig
        Get
            Return _instance
        End Get
    End Property

    Friend Function IsEnabled(ByVal featureId As Integer) As Boolean
        Return False
    End Function

End Class
