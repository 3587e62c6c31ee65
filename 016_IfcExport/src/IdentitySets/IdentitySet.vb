' Holds identities as dictionary keys, with a dirty flag fixed at construction. The dictionary
' starts empty, so HasIdentities returns False until a caller adds entries.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace IdentitySets

    Friend Class IdentitySet
        Friend Dirty As Boolean
        Friend Identities As Dictionary(Of IdentityBase, Boolean)

        Friend Sub New(ByVal dirty As Boolean)
            Me.Dirty = dirty
            Identities = New Dictionary(Of IdentityBase, Boolean)()
        End Sub

        Friend Function HasIdentities() As Boolean
            ' Checks for Nothing because the field can be reassigned from outside the class.
            If Identities IsNot Nothing AndAlso Identities.Count > 0 Then
                Return True
            End If

            Return False
        End Function

    End Class
End Namespace
