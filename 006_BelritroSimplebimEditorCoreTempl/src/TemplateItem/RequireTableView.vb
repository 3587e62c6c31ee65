Namespace TemplateItem

    '-- Sets a table as required.
    Public Class RequireTableView

        Inherits ValidationItemBase

        Private _tableKeyOrName As String
        Private _require As RequireType

        Public ReadOnly Property TableKeyOrName As String
            Get
                Return _tableKeyOrName
            End Get
        End Property

        Public ReadOnly Property RequireResolved As RequireType
            Get
                Return _require
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                ' Only the table name is checked; the RequireType setting never affects validity.
                Return (Not String.IsNullOrEmpty(Me.TableKeyOrName))
            End Get
        End Property

    End Class

End Namespace
