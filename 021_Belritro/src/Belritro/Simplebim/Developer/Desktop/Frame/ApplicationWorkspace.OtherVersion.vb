Imports Belritro.Simplebim.Developer.Desktop.Workspace

' Members of ApplicationWorkspace that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace Belritro.Simplebim.Developer.Desktop.Frame
Public Class ApplicationWorkspace

        Public Function TryGetCurrentLayout(ByRef item As FreeWorkspaceLayout) As Boolean
            'Returns the workspace current layout
            Return Me._manager.AsFreeWorkspaceLayout(item)
        End Function

        Public Sub SetWorkspaceFromLayout(item As FreeWorkspaceLayout)
            'Sets the current layout to match the layout indicated by 'item.'
            Me._manager.SetWorkspaceFromLayout(item)
        End Sub

End Class
End Namespace
