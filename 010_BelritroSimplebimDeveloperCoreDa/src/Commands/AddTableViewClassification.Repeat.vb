' A model-view command for adding a classification to a table view. Its undo is built on demand as
' the removal of the same classification from the same table. The model view it affects comes from
' that table.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands
Public NotInheritable Class AddTableViewClassification
    Inherits ModelViewCommandBase

#Region "Properties"
    Private ReadOnly _table As TableView
    Public ReadOnly Property Table As TableView
        Get
            Return _table
        End Get
    End Property

    Private ReadOnly _classification As ClassificationBase
    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return _classification
        End Get
    End Property


    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A new removal command is created on each read, so repeated reads return distinct objects.
    ''' </summary>
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return New RemoveTableViewClassification(_table, _classification)
        End Get
    End Property

    Public Overrides ReadOnly Property ModelView As ModelView
        Get
            Return _table.ModelView
        End Get
    End Property
#End Region

End Class
End Namespace
