' Records a table and an identity to attach to it, as a schema command that only stores both and
' exposes them read-only. It reports itself as not undoable, and Undo returns Nothing.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

Public NotInheritable Class AddTableIdentity
    Inherits ModelSchemaCommandBase

#Region "Fields"
    Private _table As Table
    Private _identity As IdentityBase
#End Region

#Region "Constructors"

    Public Sub New(ByVal table As Table, ByVal identity As IdentityBase)
        Me._table = table
        Me._identity = identity
    End Sub

#End Region

#Region "Methods"

#End Region

#Region "Properties"

    Public ReadOnly Property Table As Table
        Get
            Return Me._table
        End Get
    End Property
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return Me._identity
        End Get
    End Property
    ''' <summary>
    ''' Callers that check IsUndoable get False, so no inverse is expected from Undo.
    ''' </summary>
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
