' Describes a request to make one identity the unique default ID of a column view, holding the
' target column view and the planned identity. Undo support depends on the previous default
' identity being recorded into a Friend property. Once it is recorded, the undo is another
' instance of this class that applies that earlier identity to the same column view.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
''' <summary>
''' Set the unique default ID of a columnview.
''' </summary>
Partial Public NotInheritable Class SetDefaultColumnViewIdentity
    Inherits ModelViewCommandBase
#Region " Properties "
    Private ReadOnly _columnView As ColumnView
    Private ReadOnly _columnIdentity As IdentityBase
    ''' <summary>
    ''' Friend so that code in the same assembly can record the default identity that was replaced;
    ''' nothing in this class assigns it, and while it is Nothing the command is not undoable.
    ''' </summary>
    Friend Property _undoDefaultColumnIdentity As IdentityBase

    Public Sub New(columnView As ColumnView, identity As IdentityBase)
        _columnView = columnView
        _columnIdentity = identity
    End Sub

    ''' <summary>
    ''' The column.
    ''' </summary>
    Public ReadOnly Property Column As ColumnView
        Get
            Return _columnView
        End Get
    End Property
    ''' <summary>
    ''' The planned unique default ID.
    ''' </summary>
    Public ReadOnly Property Identity As IdentityBase
        Get
            Return _columnIdentity
        End Get
    End Property

#End Region
#Region " Overrides "
    ''' <inheritdoc />
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            ' Is undoable if command performed a change:
            Return _undoDefaultColumnIdentity IsNot Nothing
        End Get
    End Property
    ''' <inheritdoc />
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            If Not IsUndoable Then
                Return Nothing
            End If
            ' The inverse is the same command type on the same column view with the recorded old
            ' identity; its own undo field starts as Nothing until it is recorded again.
            Return New SetDefaultColumnViewIdentity(Column, _undoDefaultColumnIdentity)
        End Get
    End Property
    ''' <inheritdoc />
    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
        Get
            ' The owning model view is found through the column's table view rather than stored on
            ' the command.
            Return Column.Table.ModelView
        End Get
    End Property
#End Region
End Class
End Namespace
