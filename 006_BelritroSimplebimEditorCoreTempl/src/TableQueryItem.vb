' Resolves a table query's source settings: each Resolved property returns the item's own value
' when it is not Nothing and otherwise falls back to the defaults on Header.ModelGroup, with both
' key properties sharing DefaultTableSourceIdentityKey. An empty string counts as set and is kept.
' The If operator short-circuits, so Header is read only when a fallback is needed. An unset
' AllowUpdate resolves to True.
Partial Public Class TemplateEngine

    Partial Public Class TableQueryItem

        Public Sub New()
            MyBase.New()
        End Sub

        Public ReadOnly Property SourceWorkbookResolved As String
            Get
                Return If(Me.SourceWorkbook, Me.Header.ModelGroup.DefaultTableSourceWorkbook)
            End Get
        End Property
        Public ReadOnly Property SourceWorkbookKeyResolved As String
            Get
                Return If(Me.SourceWorkbookKey, Me.Header.ModelGroup.DefaultTableSourceIdentityKey)
            End Get
        End Property
        Public ReadOnly Property SourceWorksheetResolved As String
            Get
                Return If(Me.SourceWorksheet, Me.Header.ModelGroup.DefaultTableSourceWorksheet)
            End Get
        End Property
        Public ReadOnly Property SourceWorksheetKeyResolved As String
            Get
                Return If(Me.SourceWorksheetKey, Me.Header.ModelGroup.DefaultTableSourceIdentityKey)
            End Get
        End Property
        Public ReadOnly Property AllowUpdateResolved As Boolean
            Get
                Return If(Me.AllowUpdate, True)
            End Get
        End Property

    End Class

End Class
