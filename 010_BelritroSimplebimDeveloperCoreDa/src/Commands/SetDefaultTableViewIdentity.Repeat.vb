' Describes a command that makes an identity the default for a table view, and keeps the identity
' it replaces so the change can be reversed. OriginalRowIdentity starts as Nothing and has a
' Friend setter; until it is assigned, IsUndoable is false and Undo returns Nothing. Once
' assigned, Undo builds a new command of the same type for the same table view with that earlier
' identity, so running it restores the previous default.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
    ''' <summary>
    ''' Command for setting a table by its identity as default table for collection tablees.
    ''' </summary>
    Partial Public NotInheritable Class SetDefaultTableViewIdentity
        Inherits ModelViewCommandBase

        Private mTable As TableView

        Private mIdentity As IdentityBase
        ''' <summary>
        ''' Holds the identity in effect before the change; Undo passes it on as the identity to
        ''' set.
        ''' </summary>
        Private mOriginalRowIdentity As IdentityBase

        Public ReadOnly Property Table As TableView
            Get
                Return mTable
            End Get
        End Property
        Public ReadOnly Property Identity As IdentityBase
            Get
                Return mIdentity
            End Get
        End Property

        Friend Property OriginalRowIdentity As IdentityBase
            Get
                Return mOriginalRowIdentity
            End Get
            Set(value As IdentityBase)
                mOriginalRowIdentity = value
            End Set
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return Not Me.OriginalRowIdentity Is Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                If Me.OriginalRowIdentity Is Nothing Then
                    Return Nothing
                Else
                    Return New SetDefaultTableViewIdentity(Me.Table, Me.OriginalRowIdentity)
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ModelView As ModelView
            Get
                ' The model view comes straight from the table view, with no intermediate table
                ' lookup.
                Return mTable.ModelView
            End Get
        End Property

    End Class
End Namespace
