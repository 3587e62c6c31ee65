' Non-undoable schema command that holds a classification together with a table and a column.
' Table and Column can each be worked out from the other: a stored column gives its table, and a
' stored table plus an identity key finds the column.
Namespace Commands

    Public Class AddColumnClassification : Inherits ModelSchemaCommandBase

        Public ReadOnly Property Table As DataModel.Table

            Get

                ' Falls back to the column's own table when no table is stored, so at least one of
                ' the two fields must be set.
                Return If(Me.m_Table, Me.m_Column.Table)

            End Get
        End Property

        Private ReadOnly m_Table As DataModel.Table

        Public ReadOnly Property Column As DataModel.ColumnBase

            Get

                ' Without a stored column, the column is looked up in the table's Columns by the
                ' identity's Key, so this path needs both m_Table and m_Identity.
                Return If(Me.m_Column, Me.m_Table.Columns(Me.m_Identity.Key))

            End Get
        End Property

        Private ReadOnly m_Column As DataModel.ColumnBase

        Private ReadOnly m_Identity As Identification.IdentityBase

        Public ReadOnly Property Classification As Identification.ClassificationBase

            Get

                Return Me.m_Classification

            End Get
        End Property

        Private ReadOnly m_Classification As Identification.ClassificationBase

        ''' <summary>
        ''' Reports no undo, and Undo below returns Nothing to match.
        ''' </summary>
        Public Overrides ReadOnly Property IsUndoable As Boolean

            Get

                Return False

            End Get
        End Property

        Public Overrides ReadOnly Property Undo As Commands.CommandBase

            Get

                Return Nothing

            End Get
        End Property

    End Class

End Namespace
