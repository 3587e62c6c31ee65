Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands
''' <summary>
''' Untoggle a tableview classification. This requires an additional ModelView user command for the table view to be undoable.
''' </summary>
''' <remarks>This is not a user command.</remarks>
Public NotInheritable Class RemoveTableViewClassification
    Inherits ModelViewCommandBase
#Region " Properties "
    ''' <summary>
    ''' Kept so that Undo can re-add this classification to the same table view.
    ''' </summary>
    Private _tableView As DataModelView.TableView
    Private _classificationIdentity As ClassificationBase

    ''' <summary>
    ''' The tableview.
    ''' </summary>
    Public ReadOnly Property Table As DataModelView.TableView
        Get
            Return _tableView
        End Get
    End Property

    ''' <summary>
    ''' The classification identity.
    ''' </summary>
    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return _classificationIdentity
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            ' Use an additional user command to restore the table view identity and possibly the original sort state:
            Return True
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            ' Undo only re-adds the classification. Restoring the table view identity or sort
            ' state needs a separate ModelView user command for the table view.
            Return New AddTableViewClassification(Table, Classification)
        End Get
    End Property
#End Region
#Region " Puplic Overrides "
    ''' <inheritdoc />
    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
        Get
            ' The command acts on the model view that owns the table view.
            Return Table.ModelView
        End Get
    End Property
#End Region
End Class
End Namespace
