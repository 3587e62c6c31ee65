Namespace Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc2x3

    Partial Public Class Factory
        Private Sub New()
#Disable Warning BC40008 ' Type or member is obsolete
            ' Hands Nothing to the other constructor; its obsolete warning is silenced.
            Me.New(Nothing)
#Enable Warning BC40008 ' Type or member is obsolete
        End Sub

    End Class


End Namespace
