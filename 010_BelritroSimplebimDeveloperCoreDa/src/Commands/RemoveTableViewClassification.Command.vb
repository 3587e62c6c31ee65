Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace Commands
''' <summary>
''' Represents a command to remove a classification from a table view.
''' </summary>
Public NotInheritable Class RemoveTableViewClassification
    Inherits ModelViewCommandBase

#Region " Class Members "
    Private m_Table As TableView
    Private m_Classification As ClassificationBase
#End Region ' Class Members

    ''' <summary>
    ''' Creates the command to remove the classification from a table view.
    ''' </summary>
    ''' <param name="table">The table view from which the classification will be removed.</param>
    ''' <param name="classification">The classification to remove from the table view.</param>
    Public Sub New( _
                    ByVal table As TableView,
                    ByVal classification As ClassificationBase _
                    )
        MyBase.New()
        m_Table = table
        m_Classification = classification
    End Sub ' New

#Region " ModelView "
    ''' <summary>
    ''' Gets the table view from which the classification gets removed.
    ''' </summary>
    Public ReadOnly Property Table() As TableView
        Get
            Return m_Table
        End Get
    End Property ' Table

    ''' <summary>
    ''' Gets the classificaiton to remove.
    ''' </summary>
    Public ReadOnly Property Classification() As ClassificationBase
        Get
            Return m_Classification
        End Get
    End Property ' Classification
#End Region ' ModelView

#Region " Command "
    Public Overrides ReadOnly Property IsUndoable() As Boolean
        Get
            Return True
        End Get
    End Property ' IsUndoable

    Public Overrides ReadOnly Property Undo() As CommandBase
        Get
            ' A new undo command is built on every read, whether or not the removal has been
            ' applied, so two reads give two separate commands.
            Return New AddTableViewClassification(Table, Classification)
        End Get
    End Property ' Undo

    Public Overrides ReadOnly Property ModelView() As ModelView
        Get
            ' Read from the table on each call rather than stored, so it follows the table's
            ' current model view.
            Return Table.ModelView
        End Get
    End Property ' ModelView
#End Region ' Command

End Class ' RemoveTableViewClassification
End Namespace
