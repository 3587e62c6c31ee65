' A cube-level command for clearing an identity's metadata. It holds only the identity, reports
' that it cannot be undone and returns no undo command.
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Public NotInheritable Class ClearIdentityMetadata
    Inherits CubeCommandBase

#Region "Properties"
    Private ReadOnly _identity As IdentityBase
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return _identity
        End Get
    End Property


    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return Nothing
        End Get
    End Property
#End Region

End Class
End Namespace
