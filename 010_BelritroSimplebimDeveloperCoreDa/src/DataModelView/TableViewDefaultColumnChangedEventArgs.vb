' Event data for a change of a table view's default column, holding the previous and the new
' column, either of which may be absent.
Namespace DataModelView
    Public Class TableViewDefaultColumnChangedEventArgs
        Inherits EventArgs

        Friend Sub New(oldColumn As ColumnView, newColumn As ColumnView)
            Me.OldColumn = oldColumn
            Me.NewColumn = newColumn
        End Sub

        ''' <summary>
        ''' Derived from the new column, so it throws when HasNewColumn is false; the old column is
        ''' not consulted.
        ''' </summary>
        Public ReadOnly Property Table As TableView
            Get
                Return Me.NewColumn.Table
            End Get
        End Property

        Public ReadOnly Property HasOldColumn As Boolean
            Get
                Return Me.OldColumn IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property OldColumn As ColumnView

        Public ReadOnly Property HasNewColumn As Boolean
            Get
                Return Me.NewColumn IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property NewColumn As ColumnView

    End Class
End Namespace
