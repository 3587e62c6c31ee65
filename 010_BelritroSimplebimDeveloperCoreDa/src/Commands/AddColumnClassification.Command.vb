' Assigns a classification to the column that a table holds under a given identity. The
' constructor stores the table, the identity and the classification but leaves _Column as Nothing.
' Because of this, Column resolves the column from the table by the identity's key each time it is
' read. Table and Column fall back on each other through If, so either stored reference is enough
' for both. The command is not undoable and has no undo.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Namespace Commands

    ''' <summary>
    ''' Assign <see cref="DataCube.Identification.ClassificationBase"/> to <see cref="DataModel.ColumnBase"/>
    ''' </summary>
    Public Class AddColumnClassification
        Inherits ModelSchemaCommandBase
        Public ReadOnly Property Table As DataModel.Table
            Get
                ' _Table wins whenever it is set. Only when it is Nothing is the column's own
                ' table used.
                Return If(_Table, _Column.Table)
            End Get
        End Property
        Dim _Table As Table
        Public ReadOnly Property Column As DataModel.ColumnBase
            Get
                ' With _Column left as Nothing, this lookup runs on every read, so it returns
                ' whatever column the table holds under that key at that moment.
                Return If(_Column, _Table.Columns(_Column_Identity.Key))
            End Get
        End Property
        Dim _Column As DataModel.ColumnBase
        Public ReadOnly Property Classification As DataCube.Identification.ClassificationBase
            Get
                Return _Classification
            End Get
        End Property
        Dim _Classification As DataCube.Identification.ClassificationBase

        Dim _Column_Identity As IdentityBase

        ''' <summary>The column of the table with the given identity gets the classification.</summary>
        Public Sub New(table As DataModel.Table, columnIdentity As IdentityBase, classification As ClassificationBase)
            _Table = table
            _Column_Identity = columnIdentity
            _Classification = classification
        End Sub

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
    End Class

End Namespace
