Namespace TemplateItem

    ''' <summary>
    ''' Describes a table-view rule that includes or excludes rows by testing one column against a
    ''' logical value, adding a column to search, a value that falls back to TRUE, and a validity
    ''' check requiring that column.
    ''' </summary>
    Public Class IncludeExcludeRowViewsBasedOnBooleanValue
        Inherits IncludeExcludeTableView

        Public Property FindColumnKeyOrName As String
        Public Property FindValue As String
        ''' <summary>
        ''' Empty or unrecognised FindValue defaults to matching rows whose value is TRUE.
        ''' </summary>
        Public ReadOnly Property FindValueResolved As Developer.Core.DataCube.LogicalType
            Get
                ' The raw text goes to ResolveLogical on every read and nothing is cached, so
                ' changing FindValue takes effect on the next read.
                Dim resolvedValue = ResolveLogical(FindValue)

                If resolvedValue Is Nothing Then
                    Return Developer.Core.DataCube.LogicalType.TRUE
                Else
                    Return resolvedValue
                End If
            End Get
        End Property

        ''' <summary>
        ''' Needs the base table name plus the column to search. FindValue may be empty because it
        ''' has a default.
        ''' </summary>
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If MyBase.IsValid Then
                    ' String.IsNullOrEmpty treats Nothing and an empty string alike, so either
                    ' leaves the rule invalid; whitespace-only text still counts as set.
                    If Not String.IsNullOrEmpty(FindColumnKeyOrName) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Get
        End Property

        Public Sub New(tableKeyOrName As String, includeOrExclude As String, findColumnKeyOrName As String, findValue As String)
            MyBase.New(tableKeyOrName, includeOrExclude)
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindValue = findValue
        End Sub

        ''' <summary>
        ''' Same as the first constructor, but also passes a colour to the base class.
        ''' </summary>
        Public Sub New(tableKeyOrName As String, includeOrExclude As String, findColumnKeyOrName As String, findValue As String, color As Drawing.Color)
            MyBase.New(tableKeyOrName, includeOrExclude, color)
            Me.FindColumnKeyOrName = findColumnKeyOrName
            Me.FindValue = findValue
        End Sub
    End Class

End Namespace
