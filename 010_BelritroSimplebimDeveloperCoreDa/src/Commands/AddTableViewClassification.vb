' Represents adding a classification to a whole table view. It only holds the table and the
' classification, and its model view is the table's own.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace Commands

Public NotInheritable Class AddTableViewClassification
    Inherits ModelViewCommandBase

#Region "Fields"

    Private _table As TableView
    Private _classification As ClassificationBase

#End Region

#Region "Constructors"

    Public Sub New(ByVal table As TableView, ByVal classification As ClassificationBase)
        MyBase.New()
        Me._table = table
        Me._classification = classification
    End Sub

#End Region

#Region "Methods"

#End Region

#Region "Properties"
    Public ReadOnly Property Table As TableView
        Get
            Return Me._table
        End Get
    End Property
    Public ReadOnly Property Classification As ClassificationBase
        Get
            Return Me._classification
        End Get
    End Property
    Public Overrides ReadOnly Property IsUndoable As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' A new RemoveTableViewClassification for the same table and classification is built on every
    ''' read, so each call returns a separate instance that reverses this one.
    ''' </summary>
    Public Overrides ReadOnly Property Undo As CommandBase
        Get
            Return New RemoveTableViewClassification(Me.Table, Me.Classification)
        End Get
    End Property
    Public Overrides ReadOnly Property ModelView As DataModelView.ModelView
        Get
            ' Follows the table, so the command's model view is whichever one owns that table when
            ' the property is read.
            Return Me._table.ModelView
        End Get
    End Property

#End Region

End Class

End Namespace
