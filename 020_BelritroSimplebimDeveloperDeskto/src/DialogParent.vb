''' <summary>
''' Stores one owner form and shows any given form as a modal dialog centered over that owner.
''' </summary>
Public Class DialogParent

    Private owner As Form


    Sub New(ByVal parent As Form)
        owner = parent
    End Sub


    Public Sub ShowDialog(ByVal dialog As Form)

        dialog.StartPosition = FormStartPosition.CenterParent
        dialog.ShowDialog(owner)

    End Sub

End Class
