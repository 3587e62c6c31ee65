' Describes a request to make one identity the unique default ID of a table view, holding the
' target table view and the planned identity. Undo support depends on the previous default
' identity being recorded into a Friend property. Once it is recorded, the undo is another
' instance of this class that applies that earlier identity to the same table view.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
''' <summary>
''' Set the unique default ID of a tableview.
''' </summary>
Partial Public NotInheritable Class SetDefaultTableViewIdentity
    Inherits ModelViewCommandBase
#Region " Properties "
    Private ReadOnly _tableView As TableView
    Private ReadOnly _tableIdentity As IdentityBase
    ''' <summary>
    ''' Friend so that code in the same assembly can record the default identity that was replaced;
    ''' nothing in this class assigns it, and while it is Nothing the command is not undoable.
    ''' </summary>
    Friend Property _undoDefaultTableIdentity As IdentityBase

    Public Sub New(tableView As TableView, identity As IdentityBase)
        _tableView = tableView
        _tableIdentity = identity
    End Sub

    ''' <summary>
    ''' The tableview to change.
    ''' </summary>
    Public ReadOnly Property Table As TableView
        Get
            Return _tableView
        End Get
    End Property
    ''' <summary>
    ''' The planned unique default ID.
    ''' </summary>
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return _tableIdentity
        End Get
    End Property
#End Region
#Region " Overrides "
    ''' <inheritdoc />
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            ' Is undoable if command performed a change:
            Return _undoDefaultTableIdentity IsNot Nothing
        End Get
    End Property
    ''' <inheritdoc />
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            If Not IsUndoable Then
                Return Nothing
            End If
            ' The inverse is the same command type on the same table view with the recorded old
            ' identity; its own undo field starts as Nothing.
            Return New SetDefaultTableViewIdentity(Table, _undoDefaultTableIdentity)
        End Get
    End Property
    ''' <inheritdoc />
    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
        Get
            ' The model view comes straight from the target table view.
            Return Table.ModelView
        End Get
    End Property
#End Region
End Class
End Namespace
