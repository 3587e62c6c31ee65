' Non-undoable schema command that pairs a column with an identity. The table is always read from
' the column rather than stored on its own.
Namespace Commands

    Public NotInheritable Class AddColumnIdentity : Inherits ModelSchemaCommandBase

        Public ReadOnly Property Table As DataModel.Table

            Get

                ' The table comes from the column, so it always matches it, and m_Column must be
                ' set.
                Return Me.m_Column.Table

            End Get
        End Property

        Public ReadOnly Property Column As DataModel.ColumnBase

            Get

                Return Me.m_Column

            End Get
        End Property

        Private ReadOnly m_Column As DataModel.ColumnBase

        Public ReadOnly Property Identity As Identification.IdentityBase

            Get

                Return Me.m_Identity

            End Get
        End Property

        Private ReadOnly m_Identity As Identification.IdentityBase

        ''' <summary>
        ''' Never undoable, which matches Undo returning Nothing.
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
