' A schema-level command for adding an identity to a table, with both exposed as read-only values.
' It reports that it cannot be undone and returns no undo command, so callers cannot reverse it
' through the command.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Public NotInheritable Class AddTableIdentity
    Inherits ModelSchemaCommandBase

#Region "Properties"
    Private ReadOnly _table As Table
    Public ReadOnly Property Table As Table
        Get
            Return _table
        End Get
    End Property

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
