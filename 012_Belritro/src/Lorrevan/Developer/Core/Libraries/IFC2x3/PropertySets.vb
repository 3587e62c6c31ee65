' Declares a partial class that outside code cannot instantiate.
Namespace Lorrevan.Developer.Core.Libraries.IFC2x3
Partial Public Class PropertySets

    ''' <summary>
    ''' Private, so only the class's own members can create instances.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
End Namespace
