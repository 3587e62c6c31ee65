' Describes including or excluding a whole table, with an optional highlight color. The table and
' include strings are read-only and fixed at construction. The include text resolves through
' ResolveBoolean to TRUE, FALSE or UNDEFINED. The color is kept in a nullable field so that "no
' color" stays distinct from every real color. IncludeExcludeRowViewsBasedOnStringValues builds on
' this class and reuses its table check.
Namespace TemplateItem

    Public Class IncludeExcludeTableView
        Inherits ModelViewItemBase

        ''' <summary>
        ''' This stays Nothing unless the three-argument constructor sets it; HasColor and Color
        ''' both read it.
        ''' </summary>
        Private _Colorn As Drawing.Color?

        Public ReadOnly Property TableKeyOrName As String
        Public ReadOnly Property IncludeOrExclude As String
        Public ReadOnly Property IncludeResolved As Developer.Core.DataCube.LogicalType
            Get
                Dim resolvedValue = ResolveBoolean(IncludeOrExclude)

                If resolvedValue Is Nothing Then
                    ' Unlike the column view, missing or unrecognised text stays UNDEFINED here
                    ' instead of defaulting to TRUE.
                    Return Developer.Core.DataCube.LogicalType.UNDEFINED
                Else
                    If resolvedValue Then
                        Return Developer.Core.DataCube.LogicalType.TRUE
                    Else
                        Return Developer.Core.DataCube.LogicalType.FALSE
                    End If
                End If
            End Get
        End Property
        ''' <summary>
        ''' is there a color used to highlight rows in the Bim spreadsheet app?
        ''' </summary>
        Public ReadOnly Property HasColor As Boolean
            Get
                Return _Colorn.HasValue
            End Get
        End Property
        Public ReadOnly Property Color As Drawing.Color
            Get
                If Not HasColor Then
                    ' White is only a fallback for callers that skip HasColor; check HasColor to
                    ' tell an explicitly chosen white from no color.
                    Return Drawing.Color.White
                Else
                    Return _Colorn.Value
                End If
            End Get
        End Property
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                If String.IsNullOrEmpty(TableKeyOrName) Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public Sub New(tableKeyOrName As String, includeOrExclude As String)
            _TableKeyOrName = tableKeyOrName
            _IncludeOrExclude = includeOrExclude
        End Sub

        Public Sub New(tableKeyOrName As String, includeOrExclude As String, color As Drawing.Color)
            ' Chaining to the two-argument constructor sets the strings the same way before the
            ' color is stored.
            Me.New(tableKeyOrName, includeOrExclude)
            _Colorn = color
        End Sub
    End Class

End Namespace
