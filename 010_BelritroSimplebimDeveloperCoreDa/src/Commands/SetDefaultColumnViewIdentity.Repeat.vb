' Describes a command that makes an identity the default for a column view, and keeps the identity
' it replaces so the change can be reversed. OriginalIdentity starts as Nothing and has a Friend
' setter; until it is assigned, IsUndoable is false and Undo returns Nothing. Once assigned, Undo
' builds a new command of the same type for the same column view with the original identity, so
' running that command restores the earlier default.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
    ''' <summary>
    ''' Command for setting a column by its identity as default column for collection columns.
    ''' </summary>
    Partial Public NotInheritable Class SetDefaultColumnViewIdentity
        Inherits ModelViewCommandBase

        Private mCollection As ColumnView

        Private mIdentity As IdentityBase
        ''' <summary>
        ''' Holds the identity that was in effect before the change; Undo passes it on as the
        ''' identity to set.
        ''' </summary>
        Private mOriginalIdentity As IdentityBase

        Public ReadOnly Property Column As ColumnView
            Get
                Return mCollection
            End Get
        End Property
        Public ReadOnly Property Identity As IdentityBase
            Get
                Return mIdentity
            End Get
        End Property

        Friend Property OriginalIdentity As IdentityBase
            Get
                Return mOriginalIdentity
            End Get
            Set(value As IdentityBase)
                mOriginalIdentity = value
            End Set
        End Property

        Public Overrides ReadOnly Property IsUndoable As Boolean
            Get
                Return Not Me.OriginalIdentity Is Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Undo As CommandBase
            Get
                If Me.OriginalIdentity Is Nothing Then
                    Return Nothing
                Else
                    Return New SetDefaultColumnViewIdentity(Me.Column, Me.OriginalIdentity)
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ModelView As ModelView
            Get
                ' The model view is reached through the column view's table, so the column view
                ' must already belong to a table when this is read.
                Return mCollection.Table.ModelView
            End Get
        End Property
    End Class
End Namespace
