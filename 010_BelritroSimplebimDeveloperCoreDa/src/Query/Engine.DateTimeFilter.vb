' Selects the rows whose date/time cells meet a date/time query criterion. GetRowsByDateTimeValue
' takes its candidate columns from Engine.GetColumns and keeps only single-aggregation DateTime
' columns, further narrowed to tables in the current selection when one is given. It then reads
' each row's value in those columns and tests it with the operator held by the query item, a
' DateTimeValueQueryItem. Rows that pass are gathered into a new RowCollection and returned. With
' a list of values, Equal and the SameCalendar operators need one listed value to match, while the
' ordering and NotEqual operators need every listed value to agree.
Imports Belritro.Simplebim.Developer.Core.Application.BackgroundJob
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Entities
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Loaders
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Rows
Imports Belritro.Simplebim.Developer.Core.DataCube.Query.Criterion
Imports Belritro.Simplebim.Developer.Core.DataCube.Query.Items
Imports Belritro.Simplebim.Developer.Core.DataCube.Query.Steps
Imports Belritro.Simplebim.Developer.Core.DataCube.Query.Strategies
Imports Belritro.Simplebim.Developer.Core.Math.Decimator
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Query
    Partial Public NotInheritable Class Engine
        ''' <summary>
        ''' The parameters are typed Object, but every operator branch casts openTableQueryItem to
        ''' DateTimeValueQueryItem. That cast first runs inside the row loop, so a query item of
        ''' another type fails only once a qualifying column has at least one row. When no column
        ''' qualifies, the method returns an empty collection without ever casting.
        ''' </summary>
        Private Shared Function GetRowsByDateTimeValue(ByVal openTableQueryItem As Object, ByVal selectionBeforeFiltering As Object, ByVal currentSelection As Object) As RowCollection

            ' One DateTimeValue variable is shared by every row and column. Its contents are read
            ' only after TryGetDateTimeValue reports success, so a value left over from an earlier
            ' row never reaches a comparison.
            Dim value As DateTimeValue = Nothing

            ' A fresh collection is filled in scan order: column by column, and within each column
            ' in the table's own row order.
            Dim rows As New RowCollection

            Dim columns As ColumnCollection

            ' The same three arguments are passed through unchanged, so GetColumns decides the
            ' candidate set before any date/time filtering is applied here.
            columns = Engine.GetColumns(openTableQueryItem, selectionBeforeFiltering, currentSelection)

            ' Each qualifying column is scanned on its own. A table with two qualifying DateTime
            ' columns therefore has its rows tested, and possibly added, once per column.
            For Each column As ColumnBase In columns
                Dim columnWanted As Boolean = False
                ' Only DateTime columns with Single aggregation can be tested, because the row
                ' lookup below reads one date/time value per row.
                If column.ColumnType = ColumnType.DateTime AndAlso column.AggregationType = AggregationType.[Single] Then
                    ' A missing or empty selection means no table restriction. Otherwise the
                    ' column's table must be in the selection. For example, with a selection
                    ' holding only table A, a DateTime column of table B is skipped entirely.
                    If currentSelection Is Nothing OrElse currentSelection.Count = 0 Then
                        columnWanted = True
                    Else
                        columnWanted = currentSelection.Contains(column.Table)
                    End If
                End If

                If columnWanted Then
                    ' Every row of the column's table is visited, so a row without a value for
                    ' this column is still seen here, which NotEqual and NotExist depend on.
                    For Each row As Row In DirectCast(column.Table.Rows, TableRowCollection)
                        ' First get the value
                        ' Then evaluate the criterion

                        Dim hasReasonToAddRow As Boolean = False

                        ' testValue is meaningful only when valueWasFound is True. Every
                        ' comparison branch checks that flag before reading it.
                        Dim testValue As Date

                        Dim valueWasFound As Boolean

                        ' The returned flag tells a missing cell apart from a present one. Exist,
                        ' NotExist and NotEqual rely on that difference rather than on any default
                        ' date.
                        valueWasFound = row.TryGetDateTimeValue(column, value)
                        If valueWasFound Then
                            testValue = value.Value
                        End If

                        ' The query item's operator picks the test. There is no Case Else, so an
                        ' operator not listed here leaves hasReasonToAddRow False and no row is
                        ' ever added.
                        Select Case DirectCast(openTableQueryItem, DateTimeValueQueryItem).DateTimeOperator
                            ' Equal accepts the row when the value matches the single value, or
                            ' any entry of the list. For example, with a list of {1 Jan, 5 Jan}, a
                            ' cell holding 5 Jan passes on the second entry.
                            Case DateTimeOperator.Equal
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If testValue = DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        ' The loop stops at the first matching entry, since one
                                        ' match is enough.
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If testValue = DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' With a list, GreaterThan starts as True and is cleared by the first
                            ' entry that is greater than or equal to the cell value. The value
                            ' must therefore exceed every entry, meaning it must exceed the
                            ' largest one. For example, with {1 Jan, 1 Mar}, a cell holding 1 Feb
                            ' fails on 1 Mar.
                            Case DateTimeOperator.GreaterThan
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If testValue > DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        hasReasonToAddRow = True
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If testValue <= DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i) Then
                                                hasReasonToAddRow = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' The rule is the same all-entries rule as GreaterThan, except that
                            ' equality is allowed. The cell must be at or after the latest listed
                            ' date.
                            Case DateTimeOperator.GreaterThanOrEqualTo
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If testValue >= DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        hasReasonToAddRow = True
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If testValue < DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i) Then
                                                hasReasonToAddRow = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' With a list, the cell must be earlier than every entry, meaning
                            ' earlier than the smallest one. The first entry that is less than or
                            ' equal to the cell value rejects the row.
                            Case DateTimeOperator.LessThan
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If testValue < DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        hasReasonToAddRow = True
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If testValue >= DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i) Then
                                                hasReasonToAddRow = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' The cell must be at or before the earliest listed date. Any entry
                            ' strictly smaller than the cell value rejects the row.
                            Case DateTimeOperator.LessThanOrEqualTo
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If testValue <= DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        hasReasonToAddRow = True
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If testValue > DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i) Then
                                                hasReasonToAddRow = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' With a list, NotEqual requires the cell to differ from every entry,
                            ' so a single equal entry rejects the row. This is the opposite of
                            ' Equal's any-match rule.
                            Case DateTimeOperator.NotEqual
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If testValue <> DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        hasReasonToAddRow = True
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If testValue = DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i) Then
                                                hasReasonToAddRow = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    ' A row with no value in this column counts as not equal. It
                                    ' is the only comparison operator that adds rows lacking a
                                    ' value.
                                    hasReasonToAddRow = True
                                End If
                            ' The comparison is delegated to IsSameCalendarDay. As with Equal, a
                            ' list passes when any one entry shares the calendar day, and rows
                            ' without a value are never added.
                            Case DateTimeOperator.SameCalendarDay
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If IsSameCalendarDay(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value) Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If IsSameCalendarDay(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i)) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' This is the same any-match pattern as SameCalendarDay, with the test
                            ' done by IsSameCalendarHour.
                            Case DateTimeOperator.SameCalendarHour
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If IsSameCalendarHour(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value) Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If IsSameCalendarHour(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i)) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' This is the same any-match pattern, with the test done by
                            ' IsSameCalendarMonth.
                            Case DateTimeOperator.SameCalendarMonth
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If IsSameCalendarMonth(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value) Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If IsSameCalendarMonth(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i)) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' This is the same any-match pattern, with the test done by
                            ' IsSameCalendarQuarter.
                            Case DateTimeOperator.SameCalendarQuarter
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If IsSameCalendarQuarter(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value) Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If IsSameCalendarQuarter(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i)) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' This is the same any-match pattern, with the test done by
                            ' IsSameCalendarWeek.
                            Case DateTimeOperator.SameCalendarWeek
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If IsSameCalendarWeek(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value) Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If IsSameCalendarWeek(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i)) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' This is the same any-match pattern, with the test done by
                            ' IsSameCalendarYear.
                            Case DateTimeOperator.SameCalendarYear
                                If valueWasFound Then
                                    ' Test the value
                                    If DirectCast(openTableQueryItem, DateTimeValueQueryItem).IsSingleValue Then
                                        If IsSameCalendarYear(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Value) Then
                                            hasReasonToAddRow = True
                                        End If
                                    Else
                                        For i As Integer = 0 To DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values.Count - 1
                                            If IsSameCalendarYear(testValue, DirectCast(openTableQueryItem, DateTimeValueQueryItem).Values(i)) Then
                                                hasReasonToAddRow = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            ' Exist ignores Value and Values completely. Any row that holds a
                            ' value in the column is added.
                            Case DateTimeOperator.Exist
                                If valueWasFound Then
                                    hasReasonToAddRow = True
                                End If
                            ' NotExist is the exact complement of Exist. Only rows whose lookup
                            ' found no value are added.
                            Case DateTimeOperator.NotExist
                                If Not valueWasFound Then
                                    hasReasonToAddRow = True
                                End If
                        End Select

                        ' The decision is made once per row and column pair, after the operator
                        ' branch has run.
                        If hasReasonToAddRow Then
                            rows.Add(row)
                        End If

                    Next row
                End If
            Next column

            ' The result may be empty when no column qualifies or no row passes. It holds
            ' references to the table's existing Row objects.
            Return rows
        End Function

    End Class

End Namespace
