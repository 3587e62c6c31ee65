' Supplies the query engine's private helpers for comparing dates at a chosen granularity and for
' narrowing the rows of a data model. The DateTime checks nest, with each finer unit first
' requiring the coarser one to match. Column selection feeds the time-of-day row filter, which
' tests every row of each qualifying column's table against the query item's operator and value.
' Expression matching either uses a given row set or gathers rows from the model's tables. In
' every helper here, a tableFilter that is Nothing or empty places no restriction on tables.
Imports System.Globalization
Imports Belritro.Simplebim.Core.Common
Imports Belritro.Simplebim.Core.Extensions
Imports Belritro.Simplebim.Developer.Core.DataCube.Enums
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification.IdenityMaps
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers

Namespace Query
    Partial Public NotInheritable Class Engine

#Region "Private Methods"
        Private Shared Function IsSameYear(first As DateTime, second As DateTime) As Boolean
            Return first.Year = second.Year
        End Function

        ''' <summary>
        ''' Quarters are fixed calendar blocks of months 1–3, 4–6, 7–9 and 10–12. For example, March
        ''' and April of the same year give False, because the first month is below 4 but the second
        ''' is not.
        ''' </summary>
        Private Shared Function IsSameQuarter(first As DateTime, second As DateTime) As Boolean
            If Not IsSameYear(first, second) Then
                Return False
            End If
            If first.Month < 4 Then
                Return second.Month < 4
            ElseIf first.Month < 7 Then
                Return second.Month > 3 AndAlso second.Month < 7
            ElseIf first.Month < 10 Then
                Return second.Month > 6 AndAlso second.Month < 10
            Else
                Return second.Month > 9
            End If
        End Function

        Private Shared Function IsSameMonth(first As DateTime, second As DateTime) As Boolean
            If IsSameYear(first, second) Then
                Return first.Month = second.Month
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Week numbers come from the current culture's calendar and its first day of the week,
        ''' using CalendarWeekRule.FirstDay. The result can therefore differ between cultures.
        ''' </summary>
        Private Shared Function IsSameWeek(first As DateTime, second As DateTime) As Boolean
            ' Comparing years first keeps equal week numbers from different years from matching.
            ' It also means Dec 31 and Jan 1 give False even when they fall in the same calendar
            ' week.
            If IsSameYear(first, second) Then
                Dim culture As CultureInfo = CultureInfo.CurrentCulture
                Dim firstWeek As Integer = culture.Calendar.GetWeekOfYear(first, CalendarWeekRule.FirstDay, culture.DateTimeFormat.FirstDayOfWeek)
                Dim secondWeek As Integer = culture.Calendar.GetWeekOfYear(second, CalendarWeekRule.FirstDay, culture.DateTimeFormat.FirstDayOfWeek)
                Return firstWeek = secondWeek
            Else
                Return False
            End If
        End Function

        Private Shared Function IsSameDay(first As DateTime, second As DateTime) As Boolean
            ' Only the date parts are compared, so any two times on the same calendar day match.
            ' DateTime.Compare looks at ticks alone, so DateTimeKind is not considered.
            Return DateTime.Compare(first.Date, second.Date) = 0
        End Function

        ''' <summary>
        ''' Hour, minute and second checks each call the next coarser check first. For example,
        ''' 10:30 on two different days fails at IsSameDay, even though the hours are equal.
        ''' </summary>
        Private Shared Function IsSameHour(first As DateTime, second As DateTime) As Boolean
            If IsSameDay(first, second) Then
                Return first.Hour = second.Hour
            Else
                Return False
            End If
        End Function

        Private Shared Function IsSameMinute(first As DateTime, second As DateTime) As Boolean
            If IsSameHour(first, second) Then
                Return first.Minute = second.Minute
            Else
                Return False
            End If
        End Function

        Private Shared Function IsSameSecond(first As DateTime, second As DateTime) As Boolean
            If IsSameMinute(first, second) Then
                Return first.Second = second.Second
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns rows whose time-of-day cell satisfies the query item's operator. The query item
        ''' is late-bound, so it must expose Operator and Value members at run time.
        ''' </summary>
        Private Shared Function GetFilteredRowsForTimeOfDay(queryItem As Object, viewCollection As DataModel.Model, tableFilter As Object) As RowCollection
            Dim result As RowCollection
            Dim filterColumns As ColumnCollection
            Dim ton As TimeOfDayValue = Nothing
            Dim hasTimeOfDay As Boolean
            Dim currentTimeOfDay As DataModel.CellValues.TimeOfDay = Nothing
            Dim timeOfDayOperator As TimeOfDayOperator

            result = New RowCollection()
            filterColumns = GetColumnsForQueryItem(queryItem, viewCollection, tableFilter)
            For Each column As ColumnBase In filterColumns
                Dim filterOnThisColumn As Boolean = False
                ' Only single-aggregation TimeOfDay columns are tested. The identity path of
                ' GetColumnsForQueryItem does not check column type or aggregation itself.
                If column.ColumnType = ColumnType.TimeOfDay AndAlso column.AggregationType = AggregationType.[Single] Then
                    ' The table filter is checked again here because GetColumnsForQueryItem
                    ' applies it only on its identity path, not when it scans by column type.
                    If tableFilter Is Nothing OrElse tableFilter.Count = 0 Then
                        filterOnThisColumn = True
                    Else
                        filterOnThisColumn = tableFilter.Contains(column.Table)
                    End If
                End If
                If filterOnThisColumn Then
                    For Each row As DataModel.Row In column.Table.Rows
                        ' The flag and value are reset on every row so that a missing value is
                        ' never read from the previous row.
                        If row.Helper.TryGetTimeOfDayValue(column, ton) Then
                            hasTimeOfDay = True
                            currentTimeOfDay = ton.Value
                        Else
                            hasTimeOfDay = False
                        End If
                        timeOfDayOperator = queryItem.Operator
                        Select Case timeOfDayOperator
                            Case TimeOfDayOperator.Exist
                                If hasTimeOfDay Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.NotExist
                                If Not hasTimeOfDay Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.Equal
                                ' The query value sits on the left, so the comparison signs below
                                ' read in reverse. For example, GreaterThan keeps rows whose time
                                ' is later than the query value.
                                If hasTimeOfDay AndAlso queryItem.Value = currentTimeOfDay Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.NotEqual
                                ' NotEqual is the only value comparison that also keeps rows with
                                ' no time-of-day value.
                                If Not hasTimeOfDay OrElse Not (queryItem.Value = currentTimeOfDay) Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.GreaterThan
                                If hasTimeOfDay AndAlso queryItem.Value < currentTimeOfDay Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.GreaterThanOrEqualTo
                                If hasTimeOfDay AndAlso queryItem.Value <= currentTimeOfDay Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.LessThan
                                If hasTimeOfDay AndAlso queryItem.Value > currentTimeOfDay Then
                                    result.Add(row)
                                End If
                            Case TimeOfDayOperator.LessThanOrEqualTo
                                If hasTimeOfDay AndAlso queryItem.Value >= currentTimeOfDay Then
                                    result.Add(row)
                                End If
                            ' An operator not listed here adds no rows.
                            Case Else
                                Exit Select
                        End Select
                    Next
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Runs the filter's expression through ExpressionEngine. If the filter has no expression,
        ''' the result is an empty collection.
        ''' </summary>
        Private Shared Function GetMatchedRowsFromViews(expressionFilter As Object, viewCollection As DataModel.Model, filteredRows As RowCollection, tableFilter As Object) As RowCollection
            Dim result As New RowCollection()
            If expressionFilter.HasExpression Then
                ' When filteredRows is supplied, it is used as given, without the table filter.
                ' Otherwise, rows are gathered from every table that passes the filter.
                Dim rowCollection = If(filteredRows Is Nothing, New RowCollection(), filteredRows)
                If filteredRows Is Nothing Then
                    For Each table As DataModel.Table In viewCollection.Tables
                        If tableFilter Is Nothing OrElse tableFilter.Count = 0 OrElse tableFilter.Contains(table) Then
                            rowCollection.Merge(table.Rows)
                        End If
                    Next
                End If
                Dim expressionEngine As New ExpressionEngine()
                ' The expression is converted with CStr before it is passed, and the model is
                ' passed along with the rows so the expression can be evaluated.
                result = expressionEngine.GetMatchingRows(CStr(expressionFilter.Expression), rowCollection, viewCollection)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Columns come either from the query item's column identities or from a scan of all tables
        ''' by column type.
        ''' </summary>
        Private Shared Function GetColumnsForQueryItem(queryItem As Object, viewCollection As DataModel.Model, tableFilter As Object) As ColumnCollection
            Dim result As ColumnCollection
            Dim identityColumns As ColumnCollection

            result = New ColumnCollection()
            If queryItem.UsesColumnIdentities Then
                ' This path requires the query item to be a ValueQueryItem; any other type makes
                ' the DirectCast throw.
                For Each identity As IdentityBase In DirectCast(queryItem, ValueQueryItem).ColumnIdentities
                    identityColumns = viewCollection.ColumnIdentityMap.GetColumns(identity)
                    For Each column As ColumnBase In identityColumns
                        ' One column can be reached through more than one identity, so the
                        ' Contains check keeps each column only once.
                        If Not result.Contains(column) Then
                            If tableFilter Is Nothing OrElse tableFilter.Count = 0 OrElse tableFilter.Contains(column.Table) Then
                                result.Add(column)
                            End If
                        End If
                    Next
                Next
            Else
                ' This scan visits each column once, so it needs no duplicate check. It also does
                ' not apply tableFilter.
                For Each table As DataModel.Table In viewCollection.Tables
                    For Each column As ColumnBase In table.Columns
                        If column.AggregationType = AggregationType.[Single] AndAlso column.ColumnType = queryItem.ColumnType Then
                            ' For measure value columns, the column type alone is not enough. The
                            ' measure id must also match the query item's measure, which requires
                            ' the query item to be a MeasureValueQueryItem.
                            If column.ColumnType = ColumnType.MeasureValue Then
                                If DirectCast(column, MeasureValueColumn).MeasureId = DirectCast(queryItem, MeasureValueQueryItem).Measure.Id Then
                                    result.Add(column)
                                End If
                            Else
                                result.Add(column)
                            End If
                        End If
                    Next
                Next
            End If
            Return result
        End Function
#End Region

    End Class
End Namespace
