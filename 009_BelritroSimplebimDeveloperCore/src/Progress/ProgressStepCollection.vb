Namespace Progress
    ''' <summary>A typed list of <see cref="ProgressStep"/> objects.</summary>
    Public NotInheritable Class ProgressStepCollection
        Inherits List(Of ProgressStep)
    End Class
End Namespace
