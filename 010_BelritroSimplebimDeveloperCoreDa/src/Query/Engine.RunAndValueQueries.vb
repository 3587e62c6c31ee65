' Evaluates a ModelRowQuery against its target model and returns the matching rows. Run first
' narrows the search to the allowed tables that hold rows. It then walks the query items: actor
' items merge the rows that reference the actor into the result, and each string, Boolean,
' logical, integer, double or measure item goes to its own Query function, whose rows are
' intersected with the result. Each Query function asks GetActualTableColumns for the columns to
' scan and tests every row of those columns' tables against the item's operator. String tests go
' through ResolveStringMatch, which is also public, and Option Compare Text makes its plain Like
' ignore case. The only shared state is the lazily filled default comparison used for
' case-insensitive tests.
Option Compare Text

Imports System.Text.RegularExpressions
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Units

Namespace Query

    ''' <summary>
    ''' Provides logic to query a model for certain data
    ''' </summary>
    Partial Public NotInheritable Class Engine

        ''' <summary>
        ''' Set on the first read of DefaultStringComparison; with _stringComparison it is Shared
        ''' state filled once for all callers and never reset here.
        ''' </summary>
        Private Shared _stringComparisonInitialized As Boolean
        Private Shared _stringComparison As StringComparison

        ''' <summary>
        ''' The private constructor keeps the class from being instantiated, since every member is
        ''' Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Runs the query on the specified model based on the current value query item type.
        ''' The query will only be performed on rows from the allowed tables of the query.
        ''' </summary>
        ''' <param name="query">The query to execute.</param>
        ''' <returns>Returns a row collection with the rows that match the query.</returns>
        Public Shared Function Run(ByVal query As ModelRowQuery) As RowCollection
            ' Set when any item is a RowQueryItem; at the end it decides whether the rows gathered
            ' from the items are kept at all.
            Dim hasRowQueryItem As Boolean
            ' Stays Nothing until an item produces rows, so the first result is taken as it is and
            ' later results are combined with it.
            Dim rows As RowCollection = Nothing
            Dim targetModel As Model = query.TargetModel

            ' An invalid query is reported as a warning instead of being thrown, and the caller
            ' gets an empty collection.
            If Not query.IsValid Then
                Application.ReportWarning(String.Format(My.Resources.Messages.ModelRowQuery_InvalidModelDetectedFormat, query.IsInvalidMessage))
                Return New RowCollection
            End If

            Dim allowedTables As TableReadOnlyCollection = query.AllowedTables
            Dim targetTables As New TableCollection

            ' Only allowed tables holding at least one row become targets. If tables were allowed
            ' but all are empty, nothing can match and an empty collection is returned at once.
            ' With no allowed tables, targetTables stays empty, which the Query functions read as
            ' no table restriction.
            If allowedTables.Count > 0 Then
                For Each allowedTable As Table In allowedTables
                    If allowedTable.Rows.Count > 0 Then targetTables.Add(allowedTable)
                Next

                If targetTables.Count = 0 Then Return New RowCollection
            End If

            For Each item As QueryItemBase In query.QueryItems
                If TypeOf item Is RowQueryItem Then hasRowQueryItem = True

                ' Actor items are merged into the result rather than intersected. An actor with no
                ' references leaves an existing result untouched but turns a Nothing result into
                ' an empty collection, so later value items then combine with that empty set.
                If TypeOf item Is ActorQueryItem Then
                    Dim references As ReferenceValueList = targetModel.GetRowsReferencingActor(CType(item, ActorQueryItem).Item)
                    If references.Count = 0 Then
                        If rows Is Nothing Then rows = New RowCollection
                    Else
                        Dim actorRows = New RowCollection(references, targetModel)

                        ' Referencing rows can lie in any table, so they are cut down to the
                        ' target tables when a restriction exists.
                        If targetTables.Count > 0 Then MergeWithTableCollection(actorRows, targetTables)

                        If rows Is Nothing Then
                            rows = actorRows
                        ElseIf actorRows.Count > 0 Then
                            rows.Merge(actorRows)
                        End If
                    End If
                ElseIf TypeOf item Is StringValueQueryItem Then
                    Dim stringValueQueryItem = CType(item, StringValueQueryItem)
                    ' String matching receives the target tables, the column identities and the
                    ' Not flag itself.
                    Dim stringRows As RowCollection = QueryStringValue(stringValueQueryItem, targetModel, targetTables)

                    ' With the Not flag, rows whose cell in any named column is not Available are
                    ' added as well. This is skipped when an empty string is among the values,
                    ' because a row without a value is tested as Nothing and the empty value
                    ' decides its fate there: NotEqual against an empty value is False for such a
                    ' row.
                    If stringValueQueryItem.HasNotOperator AndAlso Not stringValueQueryItem.Values.Contains(String.Empty) Then
                        For Each identity As IdentityBase In stringValueQueryItem.ColumnIdentities
                            stringRows.Merge(FindAvailableRows(identity, targetTables))
                        Next
                    End If

                    ' An empty item result neither replaces nor intersects the gathered rows, so
                    ' an item that matches nothing leaves earlier results as they are. The
                    ' Boolean, logical, integer, double and measure branches below follow the same
                    ' rule.
                    If stringRows.Count > 0 Then
                        If rows Is Nothing Then
                            rows = stringRows
                        Else
                            rows.Intersect(stringRows)
                        End If
                    End If
                ElseIf TypeOf item Is BooleanValueQueryItem Then
                    Dim booleanValueQueryItem = CType(item, BooleanValueQueryItem)
                    Dim booleanRows = QueryBooleanValue(booleanValueQueryItem, targetModel, targetTables)
                    If booleanRows.Count > 0 Then
                        If rows Is Nothing Then
                            rows = booleanRows
                        Else
                            rows.Intersect(booleanRows)
                        End If
                    End If
                ElseIf TypeOf item Is LogicalValueQueryItem Then
                    Dim logicalQueryItem = CType(item, LogicalValueQueryItem)
                    Dim logicalRows = QueryLogicalValue(logicalQueryItem, targetModel, targetTables)
                    If logicalRows.Count > 0 Then
                        If rows Is Nothing Then
                            rows = logicalRows
                        Else
                            rows.Intersect(logicalRows)
                        End If
                    End If
                ElseIf TypeOf item Is IntegerValueQueryItem Then
                    Dim integerRows = QueryIntegerValue(CType(item, IntegerValueQueryItem), targetModel, targetTables)
                    If integerRows.Count > 0 Then
                        If rows Is Nothing Then
                            rows = integerRows
                        Else
                            rows.Intersect(integerRows)
                        End If
                    End If
                ElseIf TypeOf item Is DoubleValueQueryItem Then
                    Dim doubleQueryItem = CType(item, DoubleValueQueryItem)
                    Dim doubleRows = QueryDoubleValue(doubleQueryItem, targetModel, targetTables)
                    If doubleRows.Count > 0 Then
                        If rows Is Nothing Then
                            rows = doubleRows
                        Else
                            rows.Intersect(doubleRows)
                        End If
                    End If
                ElseIf TypeOf item Is MeasureValueQueryItem Then
                    Dim measureQueryItem = CType(item, MeasureValueQueryItem)
                    Dim measureRows = QueryMeasureValue(measureQueryItem, targetModel, targetTables)
                    If measureRows.Count > 0 Then
                        If rows Is Nothing Then
                            rows = measureRows
                        Else
                            rows.Intersect(measureRows)
                        End If
                    End If
                End If
            Next

            ' Without a RowQueryItem, everything gathered above is discarded and replaced by every
            ' row of the target tables. With no allowed tables, targetTables is empty, so the
            ' result is an empty collection.
            If Not hasRowQueryItem Then
                rows = New RowCollection
                For Each targetTable As Table In targetTables
                    rows.Add(CType(targetTable.Rows, IEnumerable(Of Row)))
                Next
            End If

            ' Nothing here means a row query item was present but no item produced rows; callers
            ' always receive a collection, never Nothing.
            If rows Is Nothing Then rows = New RowCollection

            Return rows
        End Function

        ''' <summary>
        ''' Tests one cell text (haystack) against one query value (needle). Each negated operator
        ''' returns the inverse of its positive form, so the empty-input rules flip too: NotContains
        ''' is True for an empty haystack. Case-insensitive tests use DefaultStringComparison,
        ''' except Like, which follows Option Compare Text, and Match, which uses
        ''' RegexOptions.IgnoreCase.
        ''' </summary>
        Public Shared Function ResolveStringMatch(ByVal haystack As String, ByVal [operator] As StringOperator, ByVal caseSensitive As Boolean, ByVal needle As String) As Boolean
            Dim offset As Integer
            Dim regexMatch As Match

            Select Case [operator]
                Case StringOperator.Equal
                    ' Nothing and empty count as the same value: an empty haystack equals only an
                    ' empty needle. So NotEqual with needle "x" is True for a row with no value.
                    If String.IsNullOrEmpty(haystack) Then Return String.IsNullOrEmpty(needle)
                    If caseSensitive Then Return haystack.Equals(needle)
                    Return haystack.Equals(needle, DefaultStringComparison)

                Case StringOperator.NotEqual
                    Return Not ResolveStringMatch(haystack, StringOperator.Equal, caseSensitive, needle)

                Case StringOperator.Contains
                    ' An empty needle never matches here, unlike String.IndexOf, which reports an
                    ' empty string as found at index 0.
                    If String.IsNullOrEmpty(haystack) Then Return False
                    If String.IsNullOrEmpty(needle) Then Return False
                    ' IndexOf without a StringComparison compares by the current culture for the
                    ' case-sensitive test, while the case-insensitive test is ordinal.
                    If caseSensitive Then Return haystack.IndexOf(needle) >= 0
                    Return haystack.IndexOf(needle, DefaultStringComparison) >= 0

                Case StringOperator.NotContains
                    Return Not ResolveStringMatch(haystack, StringOperator.Contains, caseSensitive, needle)

                Case StringOperator.StartsWith
                    If String.IsNullOrEmpty(haystack) Then Return False
                    If String.IsNullOrEmpty(needle) Then Return False
                    ' A match must sit at index 0. For example, "bc" in "abc" is found at index 1,
                    ' so it fails.
                    If caseSensitive Then Return haystack.IndexOf(needle) = 0
                    Return haystack.IndexOf(needle, DefaultStringComparison) = 0

                Case StringOperator.NotStartsWith
                    Return Not ResolveStringMatch(haystack, StringOperator.StartsWith, caseSensitive, needle)

                Case StringOperator.EndsWith
                    If String.IsNullOrEmpty(haystack) Then Return False
                    If String.IsNullOrEmpty(needle) Then Return False
                    ' The needle must end exactly at the end of the haystack. For "abcbc" and
                    ' "bc", offset is 3 and LastIndexOf finds the last "bc" at 3, so it matches. A
                    ' needle longer than the haystack gives a negative offset and fails without
                    ' searching.
                    offset = haystack.Length - needle.Length
                    If offset < 0 Then Return False
                    If caseSensitive Then Return haystack.LastIndexOf(needle) = offset
                    Return haystack.LastIndexOf(needle, DefaultStringComparison) = offset

                Case StringOperator.NotEndsWith
                    Return Not ResolveStringMatch(haystack, StringOperator.EndsWith, caseSensitive, needle)

                Case StringOperator.Like
                    If String.IsNullOrEmpty(haystack) Then Return False
                    If String.IsNullOrEmpty(needle) Then Return False
                    ' Case-sensitive Like forces a binary comparison, while the plain Like below
                    ' follows Option Compare Text and ignores case. The needle is a Visual Basic
                    ' Like pattern using *, ?, # and [list].
                    If caseSensitive Then Return Microsoft.VisualBasic.CompilerServices.Operators.LikeString(haystack, needle, CompareMethod.Binary)
                    Return haystack Like needle

                Case StringOperator.NotLike
                    Return Not ResolveStringMatch(haystack, StringOperator.Like, caseSensitive, needle)

                Case StringOperator.Match
                    If String.IsNullOrEmpty(haystack) Then Return False
                    If String.IsNullOrEmpty(needle) Then Return False
                    ' The needle is used as a regular expression as it stands, and a match
                    ' anywhere in the haystack counts, because Regex.Match is not anchored unless
                    ' the pattern is. An invalid pattern makes Regex throw.
                    If caseSensitive Then
                        regexMatch = Regex.Match(haystack, needle)
                    Else
                        regexMatch = Regex.Match(haystack, needle, RegexOptions.IgnoreCase)
                    End If
                    Return regexMatch.Success

                Case StringOperator.NotMatch
                    Return Not ResolveStringMatch(haystack, StringOperator.Match, caseSensitive, needle)

                Case Else
                    ' Any operator not listed above throws instead of counting as no match.
                    Throw New ArgumentException(String.Format(My.Resources.Messages.ModelRowQuery_UnknownStringOperator, [operator]), My.Resources.Messages.Query_StringOperatorArgument)
            End Select
        End Function

        ''' <summary>
        ''' Always yields OrdinalIgnoreCase, so case-insensitive Equal, Contains, StartsWith and
        ''' EndsWith ignore culture. The value is stored in the Shared fields on first use.
        ''' </summary>
        Private Shared ReadOnly Property DefaultStringComparison As StringComparison
            Get
                If Not _stringComparisonInitialized Then
                    _stringComparison = StringComparison.OrdinalIgnoreCase
                    _stringComparisonInitialized = True
                End If
                Return _stringComparison
            End Get
        End Property

        ''' <summary>
        ''' Filters the rows in place, whatever its name suggests. Rows whose table is not among
        ''' allowedTables are collected first and then subtracted in one step, so the collection is
        ''' not changed while it is being enumerated.
        ''' </summary>
        Private Shared Sub MergeWithTableCollection(ByVal rows As RowCollection, ByVal allowedTables As TableCollection)
            Dim excludedRows = New RowCollection
            For Each currentRow As Row In rows
                If Not allowedTables.Contains(currentRow.Table) Then excludedRows.Add(currentRow)
            Next
            rows.Subtract(excludedRows)
        End Sub

        ''' <summary>
        ''' From each table that has a column for the identity, collects the rows whose cell in that
        ''' column has any status other than Available. Unlike the Query functions, it does not look
        ''' at the column's type or aggregation.
        ''' </summary>
        Private Shared Function FindAvailableRows(ByVal identity As IdentityBase, ByVal allowedTables As IEnumerable(Of Table)) As RowCollection
            Dim rows = New RowCollection
            Dim column As ColumnBase = Nothing

            For Each currentTable As Table In allowedTables
                If currentTable.TryGetColumn(identity, column) Then
                    For Each currentCell As Cell In column.Cells
                        If currentCell.Status <> CellStatus.Available Then rows.Add(currentCell.Row)
                    Next
                End If
            Next

            Return rows
        End Function

        ''' <summary>
        ''' Scans the single-valued Boolean columns chosen by GetActualTableColumns and tests every
        ''' row of each column's table. A row whose cell yields no Boolean counts as missing: it
        ''' matches NoExist and NotEqual but never Equal. Any other operator adds no rows.
        ''' </summary>
        Private Shared Function QueryBooleanValue(ByVal queryItem As BooleanValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As RowCollection
            Dim cellValue As Boolean
            Dim value As BooleanValue = Nothing
            Dim hasValue As Boolean
            Dim rows = New RowCollection
            Dim actualTableColumns = GetActualTableColumns(queryItem, targetModel, allowedTables)

            For Each column As ColumnBase In actualTableColumns
                Dim isAllowed As Boolean = False
                ' GetActualTableColumns filters by type only when the item names no columns, and
                ' by table only when it does, so both checks are repeated here for each column.
                If column.ColumnType = ColumnType.Boolean AndAlso column.AggregationType = AggregationType.Single Then
                    If allowedTables Is Nothing OrElse allowedTables.Count = 0 Then
                        isAllowed = True
                    Else
                        isAllowed = allowedTables.Contains(column.Table)
                    End If
                End If

                If isAllowed Then
                    ' hasValue is set on every row, so a value read for an earlier row never
                    ' carries over.
                    For Each currentRow As Row In column.Table.Rows
                        If currentRow.Helper.TryGetBooleanValue(column, value) Then
                            hasValue = True
                            cellValue = value.Value
                        Else
                            hasValue = False
                        End If

                        Select Case queryItem.Operator
                            Case LogicalOperator.Exist
                                If hasValue Then rows.Add(currentRow)
                            Case LogicalOperator.NoExist
                                If Not hasValue Then rows.Add(currentRow)
                            Case LogicalOperator.Equal
                                If hasValue AndAlso cellValue = queryItem.Value Then rows.Add(currentRow)
                            Case LogicalOperator.NotEqual
                                If Not hasValue OrElse cellValue <> queryItem.Value Then rows.Add(currentRow)
                        End Select
                    Next
                End If
            Next

            Return rows
        End Function

        ''' <summary>
        ''' Follows the same scheme as QueryBooleanValue for single-valued logical columns,
        ''' comparing LogicalType values; a row without a value matches NoExist and NotEqual.
        ''' </summary>
        Private Shared Function QueryLogicalValue(ByVal queryItem As LogicalValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As RowCollection
            Dim cellValue As LogicalType
            Dim hasValue As Boolean
            Dim value As LogicalValue = Nothing
            Dim rows = New RowCollection
            Dim actualTableColumns = GetActualTableColumns(queryItem, targetModel, allowedTables)

            For Each column As ColumnBase In actualTableColumns
                Dim isAllowed As Boolean = False
                If column.ColumnType = ColumnType.Logical AndAlso column.AggregationType = AggregationType.Single Then
                    If allowedTables Is Nothing OrElse allowedTables.Count = 0 Then
                        isAllowed = True
                    Else
                        isAllowed = allowedTables.Contains(column.Table)
                    End If
                End If

                If isAllowed Then
                    For Each currentRow As Row In column.Table.Rows
                        If currentRow.Helper.TryGetLogicalValue(column, value) Then
                            hasValue = True
                            cellValue = value.Value
                        Else
                            hasValue = False
                        End If

                        Select Case queryItem.Operator
                            Case LogicalOperator.Exist
                                If hasValue Then rows.Add(currentRow)
                            Case LogicalOperator.NoExist
                                If Not hasValue Then rows.Add(currentRow)
                            Case LogicalOperator.Equal
                                If hasValue AndAlso cellValue = queryItem.Value Then rows.Add(currentRow)
                            Case LogicalOperator.NotEqual
                                If Not hasValue OrElse cellValue <> queryItem.Value Then rows.Add(currentRow)
                        End Select
                    Next
                End If
            Next

            Return rows
        End Function

        ''' <summary>
        ''' The integer counterpart: the ordering operators need a value, so a row without one
        ''' matches only NotExist and NotEqual. For example, Value 5 with GreaterThanOrEqualTo keeps
        ''' cells 5 and 7 and drops 3 and empty cells.
        ''' </summary>
        Private Shared Function QueryIntegerValue(ByVal queryItem As IntegerValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As RowCollection
            Dim cellValue As Integer
            Dim hasValue As Boolean
            Dim value As IntegerValue = Nothing
            Dim rows = New RowCollection
            Dim actualTableColumns = GetActualTableColumns(queryItem, targetModel, allowedTables)

            For Each column As ColumnBase In actualTableColumns
                Dim isAllowed As Boolean = False
                If column.ColumnType = ColumnType.Integer AndAlso column.AggregationType = AggregationType.Single Then
                    If allowedTables Is Nothing OrElse allowedTables.Count = 0 Then
                        isAllowed = True
                    Else
                        isAllowed = allowedTables.Contains(column.Table)
                    End If
                End If

                If isAllowed Then
                    For Each currentRow As Row In column.Table.Rows
                        If currentRow.Helper.TryGetIntegerValue(column, value) Then
                            hasValue = True
                            cellValue = value.Value
                        Else
                            hasValue = False
                        End If

                        Select Case queryItem.Operator
                            Case NumericOperator.Exist
                                If hasValue Then rows.Add(currentRow)
                            Case NumericOperator.NotExist
                                If Not hasValue Then rows.Add(currentRow)
                            Case NumericOperator.Equal
                                If hasValue AndAlso cellValue = queryItem.Value Then rows.Add(currentRow)
                            Case NumericOperator.GreaterThan
                                If hasValue AndAlso cellValue > queryItem.Value Then rows.Add(currentRow)
                            Case NumericOperator.GreaterThanOrEqualTo
                                If hasValue AndAlso cellValue >= queryItem.Value Then rows.Add(currentRow)
                            Case NumericOperator.LessThan
                                If hasValue AndAlso cellValue < queryItem.Value Then rows.Add(currentRow)
                            Case NumericOperator.LessThanOrEqualTo
                                If hasValue AndAlso cellValue <= queryItem.Value Then rows.Add(currentRow)
                            Case NumericOperator.NotEqual
                                If Not hasValue OrElse cellValue <> queryItem.Value Then rows.Add(currentRow)
                        End Select
                    Next
                End If
            Next

            Return rows
        End Function

        ''' <summary>
        ''' Rows whose single string cell in a queried column matches one of the item's values
        ''' (any value matching is enough); with the Not flag, the rows where none matches.
        ''' </summary>
        Private Shared Function QueryStringValue(ByVal queryItem As StringValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As RowCollection
            Dim value As StringValue = Nothing
            Dim rows = New RowCollection

            For Each column As ColumnBase In GetActualTableColumns(queryItem, targetModel, allowedTables)
                ' Skips columns of another type, columns without single aggregation, and, when a
                ' restriction exists, columns outside the allowed tables.
                If column.ColumnType <> ColumnType.String OrElse column.AggregationType <> AggregationType.Single Then Continue For
                If allowedTables IsNot Nothing AndAlso allowedTables.Count > 0 AndAlso Not allowedTables.Contains(column.Table) Then Continue For

                For Each currentRow As Row In column.Table.Rows
                    ' A row with no string value is tested as Nothing, which under Equal matches
                    ' only an empty value.
                    Dim cellText As String = If(currentRow.Helper.TryGetStringValue(column, value), value.Value, Nothing)
                    ' ResolveStringMatch negates a Not operator itself, so with the Not flag a row is
                    ' kept when every value gives True, that is when none of them matches.
                    Dim matches As Func(Of String, Boolean) = Function(needle) ResolveStringMatch(cellText, queryItem.Operator, queryItem.CaseSensitive, needle)
                    ' For example, take values "A" and "B" with NotEqual and the Not flag. Cell
                    ' "A" gives False for "A", so All fails and the row is dropped, while cell "C"
                    ' gives True for both and is kept. Without the flag, Equal keeps cell "B" as
                    ' soon as one value matches.
                    If If(queryItem.HasNotOperator, queryItem.Values.All(matches), queryItem.Values.Any(matches)) Then rows.Add(currentRow)
                Next
            Next

            Return rows
        End Function

        ''' <summary>
        ''' Works like the integer query, but cells can be rounded before comparing, and Equal and
        ''' NotEqual can use a tolerance band. Comparisons are made against the item's RoundedValue,
        ''' or against its RoundedFloorValue and RoundedCeilingValue bounds.
        ''' </summary>
        Private Shared Function QueryDoubleValue(ByVal queryItem As DoubleValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As RowCollection
            Dim cellValue As Double
            Dim hasValue As Boolean
            Dim value As DoubleValue = Nothing
            Dim rows = New RowCollection
            Dim actualTableColumns = GetActualTableColumns(queryItem, targetModel, allowedTables)

            For Each column As ColumnBase In actualTableColumns
                Dim isAllowed As Boolean = False
                If column.ColumnType = ColumnType.Double AndAlso column.AggregationType = AggregationType.Single Then
                    If allowedTables Is Nothing OrElse allowedTables.Count = 0 Then
                        isAllowed = True
                    Else
                        isAllowed = allowedTables.Contains(column.Table)
                    End If
                End If

                If isAllowed Then
                    For Each currentRow As Row In column.Table.Rows
                        If currentRow.Helper.TryGetDoubleValue(column, value) Then
                            hasValue = True
                            If queryItem.HasRounding Then
                                ' Rounding uses ToEven, so with Decimals 0 a cell of 2.5 becomes 2
                                ' and 3.5 becomes 4; a midpoint moves to its even neighbour.
                                cellValue = System.Math.Round(value.Value, queryItem.Decimals, MidpointRounding.ToEven)
                            Else
                                cellValue = value.Value
                            End If
                        Else
                            hasValue = False
                        End If

                        Select Case queryItem.Operator
                            Case NumericOperator.Exist
                                If hasValue Then rows.Add(currentRow)
                            Case NumericOperator.NotExist
                                If Not hasValue Then rows.Add(currentRow)
                            Case NumericOperator.Equal
                                If hasValue Then
                                    ' With tolerance, Equal accepts the inclusive band between
                                    ' floor and ceiling: with floor 9.5 and ceiling 10.5, cells
                                    ' 9.5, 10 and 10.5 match and 10.6 does not. Without tolerance
                                    ' the test is exact, which is where rounding matters.
                                    If queryItem.HasTolerance Then
                                        If cellValue >= queryItem.RoundedFloorValue AndAlso cellValue <= queryItem.RoundedCeilingValue Then rows.Add(currentRow)
                                    ElseIf cellValue = queryItem.RoundedValue Then
                                        rows.Add(currentRow)
                                    End If
                                End If
                            Case NumericOperator.GreaterThan
                                If hasValue AndAlso cellValue > queryItem.RoundedValue Then rows.Add(currentRow)
                            Case NumericOperator.GreaterThanOrEqualTo
                                If hasValue AndAlso cellValue >= queryItem.RoundedValue Then rows.Add(currentRow)
                            Case NumericOperator.LessThan
                                If hasValue AndAlso cellValue < queryItem.RoundedValue Then rows.Add(currentRow)
                            Case NumericOperator.LessThanOrEqualTo
                                If hasValue AndAlso cellValue <= queryItem.RoundedValue Then rows.Add(currentRow)
                            Case NumericOperator.NotEqual
                                ' NotEqual is the exact complement of Equal: it keeps a missing
                                ' value, a cell outside the tolerance band, or, without tolerance,
                                ' any different value.
                                If Not hasValue Then
                                    rows.Add(currentRow)
                                ElseIf queryItem.HasTolerance Then
                                    If cellValue < queryItem.RoundedFloorValue OrElse cellValue > queryItem.RoundedCeilingValue Then rows.Add(currentRow)
                                ElseIf cellValue <> queryItem.RoundedValue Then
                                    rows.Add(currentRow)
                                End If
                        End Select
                    Next
                End If
            Next

            Return rows
        End Function

        ''' <summary>
        ''' Works like QueryDoubleValue, but scans only columns whose unit has the same unit type as
        ''' the query's unit. Each cell is converted into the query's unit before rounding and
        ''' comparing, so columns stored in different units of one type are compared on one scale.
        ''' </summary>
        Private Shared Function QueryMeasureValue(ByVal queryItem As MeasureValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As RowCollection
            Dim cellValue As Double
            Dim hasValue As Boolean
            Dim value As MeasureValue = Nothing
            Dim rows = New RowCollection
            Dim actualTableColumns = GetActualTableColumns(queryItem, targetModel, allowedTables)

            For Each column As ColumnBase In actualTableColumns
                Dim isAllowed As Boolean = False
                If column.ColumnType = ColumnType.MeasureValue AndAlso column.AggregationType = AggregationType.Single Then
                    If allowedTables Is Nothing OrElse allowedTables.Count = 0 Then
                        isAllowed = True
                    Else
                        isAllowed = allowedTables.Contains(column.Table)
                    End If
                End If

                If isAllowed Then
                    Dim measureColumn = CType(column, MeasureValueColumn)
                    Dim columnUnit = measureColumn.Unit
                    ' Columns of a different unit type are skipped entirely, so their rows match
                    ' no operator, not even NotExist.
                    If columnUnit.UnitType = queryItem.Unit.UnitType Then
                        ' Conversion is skipped for the whole column when its unit equals the
                        ' query's unit.
                        Dim isSameUnit = columnUnit = queryItem.Unit

                        For Each currentRow As Row In column.Table.Rows
                            If currentRow.Helper.TryGetMeasureValue(column, value) Then
                                hasValue = True
                                cellValue = value.Value
                                If Not isSameUnit Then cellValue = Application.UnitUtility.ConvertMeasureValue(cellValue, columnUnit, queryItem.Unit)
                                ' Rounding follows conversion, so Decimals applies in the query's
                                ' unit, not the column's.
                                If queryItem.HasRounding Then cellValue = System.Math.Round(cellValue, queryItem.Decimals, MidpointRounding.ToEven)
                            Else
                                hasValue = False
                            End If

                            Select Case queryItem.Operator
                                Case NumericOperator.Exist
                                    If hasValue Then rows.Add(currentRow)
                                Case NumericOperator.NotExist
                                    If Not hasValue Then rows.Add(currentRow)
                                Case NumericOperator.Equal
                                    If hasValue Then
                                        If queryItem.HasTolerance Then
                                            If cellValue >= queryItem.RoundedFloorValue AndAlso cellValue <= queryItem.RoundedCeilingValue Then rows.Add(currentRow)
                                        ElseIf cellValue = queryItem.RoundedValue Then
                                            rows.Add(currentRow)
                                        End If
                                    End If
                                Case NumericOperator.GreaterThan
                                    If hasValue AndAlso cellValue > queryItem.RoundedValue Then rows.Add(currentRow)
                                Case NumericOperator.GreaterThanOrEqualTo
                                    If hasValue AndAlso cellValue >= queryItem.RoundedValue Then rows.Add(currentRow)
                                Case NumericOperator.LessThan
                                    If hasValue AndAlso cellValue < queryItem.RoundedValue Then rows.Add(currentRow)
                                Case NumericOperator.LessThanOrEqualTo
                                    If hasValue AndAlso cellValue <= queryItem.RoundedValue Then rows.Add(currentRow)
                                Case NumericOperator.NotEqual
                                    If Not hasValue Then
                                        rows.Add(currentRow)
                                    ElseIf queryItem.HasTolerance Then
                                        If cellValue < queryItem.RoundedFloorValue OrElse cellValue > queryItem.RoundedCeilingValue Then rows.Add(currentRow)
                                    ElseIf cellValue <> queryItem.RoundedValue Then
                                        rows.Add(currentRow)
                                    End If
                            End Select
                        Next
                    End If
                End If
            Next

            Return rows
        End Function

        ''' <summary>
        ''' Picks the columns a value item searches. Without column identities, it takes every
        ''' single-valued column in every table of the model whose type matches the item's value
        ''' type, and measure columns only when their unit type matches; allowedTables is ignored on
        ''' this path and left to the callers. With identities, it gathers the columns using each
        ''' identity, without duplicates and limited to the allowed tables, but does not filter them
        ''' by type.
        ''' </summary>
        Private Shared Function GetActualTableColumns(ByVal queryItem As ValueQueryItem, ByVal targetModel As Model, ByVal allowedTables As TableCollection) As ColumnCollection
            Dim usedInColumns As IEnumerable(Of ColumnBase)
            Dim collection = New ColumnCollection

            If Not queryItem.HasColumnIdentities Then
                For Each currentTable As Table In targetModel.Tables
                    For Each column As ColumnBase In currentTable.Columns
                        If column.AggregationType = AggregationType.Single AndAlso column.ColumnType = queryItem.ValueType Then
                            If column.ColumnType <> ColumnType.MeasureValue Then
                                collection.Add(column)
                            ElseIf CType(column, MeasureValueColumn).UnitType = CType(queryItem, MeasureValueQueryItem).Unit.UnitType Then
                                collection.Add(column)
                            End If
                        End If
                    Next
                Next
            Else
                For Each identity As IdentityBase In queryItem.ColumnIdentities
                    usedInColumns = CType(targetModel.Identities.GetUsedInColumns(identity), IEnumerable(Of ColumnBase))

                    For Each column As ColumnBase In usedInColumns
                        ' The Contains check keeps a column used by several identities from being
                        ' scanned more than once.
                        If Not collection.Contains(column) Then
                            If allowedTables Is Nothing OrElse allowedTables.Count = 0 OrElse allowedTables.Contains(column.Table) Then collection.Add(column)
                        End If
                    Next
                Next
            End If

            Return collection
        End Function

        ''' <summary>
        ''' The text a regular-expression match yields: its first group when the pattern has one,
        ''' else the whole match; Nothing when there is no match.
        ''' </summary>
        Friend Shared Function GetMatchValue(match As System.Text.RegularExpressions.Match) As String
            If match Is Nothing OrElse Not match.Success Then Return Nothing
            ' Groups(0) is always the whole match, so a count above 1 means the pattern has a
            ' capturing group. For example, "id=(\d+)" on "id=42" yields "42", and "(a)?b" on "b"
            ' yields "b" because group 1 took no part in the match.
            If match.Groups.Count > 1 AndAlso match.Groups(1).Success Then Return match.Groups(1).Value
            Return match.Value
        End Function

    End Class
End Namespace
