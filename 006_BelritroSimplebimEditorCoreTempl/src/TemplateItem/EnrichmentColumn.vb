' Describes one enrichment column by its key or name, a raw type text, an optional unit and a list
' of cell values. The type text is parsed lazily. The ColumnType setter only marks the column as
' unresolved. The first read of any resolved property then runs ResolveType, which fills the
' resolved kind, the match operator and the case sensitivity together. IsValid depends on that
' parse and on at least one value having been added to ColumnValues.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Query

Namespace TemplateItem
    Public Class EnrichmentColumn


        Public Property ColumnKeyOrName As String

        ''' <summary>
        ''' Raw type text, which only ResolveType interprets.
        ''' </summary>
        Private _ColumnType As String

        Public Property ColumnType As String
            Get
                Return Me._ColumnType
            End Get
            Set(value As String)
                ' Only a changed value marks the parse stale, so assigning the same text again
                ' keeps the cached results.
                If Me._ColumnType <> value Then
                    Me._ColumnType = value
                    Me._isUnresolved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts True so the first resolved read always parses, even when the constructor's type
        ''' text equals the field's initial value and the setter sets no flag.
        ''' </summary>
        Private _isUnresolved As Boolean = True
        ''' <summary>
        ''' Recognised forms, compared without regard to case, are "set", "info", and "match" with
        ''' an optional "=" and operator text. Any text that ResolveStringOperator maps to an
        ''' operator also counts as a match. Everything else stays Unknown.
        ''' </summary>
        Private Sub ResolveType()
            Me._isUnresolved = False

            ' Resets all three outputs first, so nothing from an earlier type text survives a
            ' reparse.
            Me._ColumnTypeResolved = EnrichmentColumnType.Unknown
            Me._MatchOperator = StringOperator.None
            Me._MatchCaseSensitive = False

            If Not String.IsNullOrEmpty(Me._ColumnType) Then
                If Me._ColumnType.Equals("set", StringComparison.OrdinalIgnoreCase) Then
                    Me._ColumnTypeResolved = EnrichmentColumnType.Set
                Else
                    If Me._ColumnType.Equals("info", StringComparison.OrdinalIgnoreCase) Then
                        Me._ColumnTypeResolved = EnrichmentColumnType.Info
                    Else
                        If Me._ColumnType.StartsWith("match", StringComparison.OrdinalIgnoreCase) Then
                            Me._ColumnTypeResolved = EnrichmentColumnType.Match
                            ' The first "=" splits the keyword from the operator text. A plain
                            ' "match" with no "=" gives a case-sensitive Equals.
                            Dim I As Integer = Me._ColumnType.IndexOf("=")

                            If I = -1 Then
                                Me._MatchOperator = StringOperator.Equals
                                Me._MatchCaseSensitive = True

                            Else
                                ' A trailing "=", as in "match=", leaves empty operator text and
                                ' is handled like having no "=" at all.
                                If I = Me._ColumnType.Length - 1 Then
                                    ' no match operator defined
                                    Me._MatchOperator = StringOperator.Equals
                                    Me._MatchCaseSensitive = True

                                Else
                                    Dim matchOperatorText As String = Me._ColumnType.Substring(I + 1)
                                    Me._MatchOperator = TemplateItemBase.ResolveStringOperator(matchOperatorText)

                                    ' The case of the operator text sets case sensitivity.
                                    ' "match=abc" and "match=ABC" both match without regard to
                                    ' case, while mixed case such as "match=Abc" matches
                                    ' case-sensitively.
                                    If matchOperatorText = matchOperatorText.ToUpper Then
                                        Me._MatchCaseSensitive = False

                                    Else
                                        If matchOperatorText = matchOperatorText.ToLower Then
                                            Me._MatchCaseSensitive = False

                                        Else
                                            Me._MatchCaseSensitive = True
                                        End If

                                    End If

                                End If

                            End If

                        Else
                            ' A bare operator name also makes a match column. Here the all-upper
                            ' or all-lower rule applies to the whole type text.
                            Dim columnOperator As StringOperator = TemplateItemBase.ResolveStringOperator(Me._ColumnType)

                            If columnOperator <> StringOperator.None Then
                                Me._ColumnTypeResolved = EnrichmentColumnType.Match
                                Me._MatchOperator = columnOperator

                                If Me._ColumnType = Me._ColumnType.ToUpper OrElse Me._ColumnType = Me._ColumnType.ToLower Then
                                    Me._MatchCaseSensitive = False
                                Else
                                    Me._MatchCaseSensitive = True
                                End If
                            End If

                        End If

                    End If

                End If

            End If

        End Sub

        Private _MatchOperator As StringOperator
        ''' <summary>
        ''' Each resolved getter parses on demand while the flag is set, so ColumnType may be
        ''' changed at any time before reading.
        ''' </summary>
        Public ReadOnly Property MatchOperatorResolved As StringOperator
            Get
                If Me._isUnresolved Then Me.ResolveType()
                Return Me._MatchOperator
            End Get
        End Property

        Private _MatchCaseSensitive As Boolean
        Public ReadOnly Property MatchCaseSensitiveResolved As Boolean
            Get
                If Me._isUnresolved Then Me.ResolveType()
                Return Me._MatchCaseSensitive
            End Get
        End Property

        Private _ColumnTypeResolved As EnrichmentColumnType
        Public ReadOnly Property ColumnTypeResolved As EnrichmentColumnType
            Get
                If Me._isUnresolved Then Me.ResolveType()
                Return Me._ColumnTypeResolved
            End Get
        End Property

        ''' <summary>
        ''' True once a unit has been assigned. The unit plays no part in parsing or in validity.
        ''' </summary>
        Public ReadOnly Property HasColumnUnit As Boolean
            Get
                Return Me._ColumnUnit IsNot Nothing
            End Get
        End Property

        Private _ColumnUnit As Developer.Core.Units.UnitDefinitionBase
        Public Property ColumnUnit As Developer.Core.Units.UnitDefinitionBase
            Get
                Return Me._ColumnUnit
            End Get
            Set(value As Developer.Core.Units.UnitDefinitionBase)
                Me._ColumnUnit = value
            End Set
        End Property

        ''' <summary>
        ''' Created empty in the constructor and never replaced, so callers fill it through the
        ''' read-only property and it is never Nothing.
        ''' </summary>
        Private _ColumnValues As List(Of CellValue)

        Public ReadOnly Property ColumnValues As List(Of CellValue)
            Get
                Return Me._ColumnValues
            End Get
        End Property

        ''' <summary>
        ''' Requires a name, a recognised type and at least one value. Reading ColumnTypeResolved
        ''' here triggers the parse if it is still pending.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                If String.IsNullOrEmpty(Me.ColumnKeyOrName) Then
                    Return False
                Else
                    If Me.ColumnTypeResolved = EnrichmentColumnType.Unknown Then
                        Return False
                    Else
                        If Me.ColumnValues.Count = 0 Then
                            Return False

                        Else
                            Return True
                        End If
                    End If
                End If
            End Get
        End Property



        ''' <summary>
        ''' ColumnType is set through its setter, so a new column's type is parsed only on its first
        ''' resolved read.
        ''' </summary>
        Public Sub New(columnKeyOrName As String, columnType As String)
            Me.ColumnKeyOrName = columnKeyOrName
            Me.ColumnType = columnType
            _ColumnValues = New List(Of CellValue)
        End Sub
    End Class
End Namespace
