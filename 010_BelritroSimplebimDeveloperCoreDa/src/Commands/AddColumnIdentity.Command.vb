' Pairs a column with the identity to assign to it, and exposes both read-only. The constructor
' stores only these two references. The command declares itself not undoable and returns no undo.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace Commands
    ''' <summary>
    ''' Assign <see cref="DataCube.Identification.IdentityBase"/> to <see cref="DataModel.Columns.Column"/>.
    ''' </summary>
    Public NotInheritable Class AddColumnIdentity
        Inherits ModelSchemaCommandBase

        Public ReadOnly Property Table As DataModel.Table
            Get
                ' The table is not stored but read from the column on each access, so it always
                ' matches the column's current table.
                Return _Column.Table
            End Get
        End Property
        Public ReadOnly Property Column As DataModel.ColumnBase
            Get
                Return _Column
            End Get
        End Property
        Dim _Column As ColumnBase

        Public ReadOnly Property Identity As DataCube.Identification.IdentityBase
            Get
                Return _Identity
            End Get
        End Property
        Dim _Identity As IdentityBase

        Public Sub New(column As DataModel.ColumnBase, identity As IdentityBase)
            _Column = column
            _Identity = identity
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
