' Describes showing or hiding one column of one table, both named by key or name. All three inputs
' are raw strings fixed in the constructor. The include text is resolved through ResolveBoolean
' only when IncludeResolved is read. Validity needs both the table and the column; the include
' text plays no part in it.
Namespace TemplateItem

    Public Class IncludeExcludeColumnView
        Inherits ModelViewItemBase

        Public ReadOnly Property TableKeyOrName As String
        Public ReadOnly Property ColumnKeyOrName As String
        Public ReadOnly Property IncludeOrExclude As String
        Public ReadOnly Property IncludeResolved As Developer.Core.DataCube.LogicalType
            Get
                Dim resolvedValue = ResolveBoolean(IncludeOrExclude)

                ' Missing or unrecognised include text gives TRUE, so a column is included by
                ' default. IncludeExcludeTableView returns UNDEFINED for the same input.
                If resolvedValue Is Nothing Then
                    Return Developer.Core.DataCube.LogicalType.TRUE
                Else
                    If resolvedValue Then
                        Return Developer.Core.DataCube.LogicalType.TRUE
                    Else
                        Return Developer.Core.DataCube.LogicalType.FALSE
                    End If
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If Not String.IsNullOrEmpty(TableKeyOrName) Then
                    If Not String.IsNullOrEmpty(ColumnKeyOrName) Then
                        Return True
                    End If
                End If

                Return False
            End Get
        End Property

        Public Sub New(tableKeyOrName As String, columnKeyOrName As String, includeOrExclude As String)
            ' The backing fields are written directly because the properties are read-only.
            _TableKeyOrName = tableKeyOrName
            _ColumnKeyOrName = columnKeyOrName
            _IncludeOrExclude = includeOrExclude
        End Sub
    End Class

End Namespace
