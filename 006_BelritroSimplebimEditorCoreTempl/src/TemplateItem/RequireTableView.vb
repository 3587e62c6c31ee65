Namespace TemplateItem

    '-- Sets a table as required.
    Public Class RequireTableView

        Inherits ValidationItemBase

        ''' <summary>
        ''' Both fields are set only by the constructors and exposed read-only, so an instance
        ''' cannot change after creation.
        ''' </summary>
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


        ''' <summary>
        ''' Takes both values as is; a null or empty table name is stored here and only reported
        ''' through IsValid.
        ''' </summary>
        Public Sub New(tableKeyOrName As String, require As RequireType)
            _tableKeyOrName = tableKeyOrName
            _require = require
        End Sub

        ''' <summary>
        ''' Chains to the typed constructor with NoRequirement as the default, then replaces it only
        ''' when the text resolves to a boolean.
        ''' </summary>
        Public Sub New(tableKeyOrName As String, require As String)
            Me.New(tableKeyOrName, RequireType.NoRequirement)
            Dim resolved = ResolveBoolean(require)
            ' A resolved True gives MustHaveObjects and False gives MustNotHaveObjects; when
            ' ResolveBoolean returns no value, the NoRequirement default from the chained call
            ' stays.
            If resolved.HasValue Then _require = If(resolved.Value, RequireType.MustHaveObjects, RequireType.MustNotHaveObjects)
        End Sub
    End Class

End Namespace
