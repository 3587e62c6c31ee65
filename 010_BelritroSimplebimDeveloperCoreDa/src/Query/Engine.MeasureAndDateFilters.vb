' Filters table rows by comparing each row's cell in eligible measure or date columns against a
' filter value and operator, and returns the passing rows in a new RowCollection. Both functions
' get candidate columns from GetColumnsByIds. They keep only single-aggregation columns of the
' right type that are unrestricted or listed in columnIds, then walk each column's rows through
' GetRowsByColumnId. Each cell is read through the row's Helper, and a missing value sets hasValue
' to False. Exist, NotExist and NotEqual treat a missing value as meaningful, while the ordered
' comparisons reject it. Measure values are brought into the filter's unit and optionally rounded
' before the comparison.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Query
Partial Public NotInheritable Class Engine

#Region "Filtering"

#Region "MeasureValue operators"

    ''' <summary>
    ''' Rows are collected column by column, so a row is tested once for each qualifying column it
    ''' belongs to. A column whose unit measures a different quantity than the filter's unit is
    ''' skipped entirely, so it adds no rows even for NotEqual or NotExist.
    ''' </summary>
    Private Shared Function GetRowsByFilterMeasureValue(measureValue As Object, table As Object, columnIds As Object) As RowCollection
        Dim rows = New RowCollection
        ' The returned candidates are checked again below for column type, aggregation and id.
        Dim columns = CType(GetColumnsByIds(measureValue, table, columnIds), ColumnCollection)
        Dim mv As MeasureValue = Nothing
        Dim hasValue As Boolean
        Dim value As Double
        For Each column In columns
            Dim match = False
            If column.ColumnType = ColumnType.MeasureValue _
           AndAlso column.Aggregation = AggregationType.Single Then
                ' An absent or empty id list lets every single-aggregation measure column pass;
                ' otherwise the column's id must be in the list.
                If columnIds Is Nothing OrElse columnIds.Count = 0 _
               OrElse columnIds.Contains(column.Id) Then
                    match = True
                End If
            End If
            If match Then
                Dim unit = DirectCast(DirectCast(column, MeasureValueColumn).Unit, UnitDefinitionBase)
                If unit.Quantity = measureValue.Unit.Quantity Then
                    ' When the units are equal, the converter is skipped. Otherwise each cell is
                    ' converted from the column unit into the filter's unit, so both sides of
                    ' every comparison are in the filter's scale.
                    Dim sameUnit As Boolean = unit.Equals(measureValue.Unit)
                    For Each row In CType(GetRowsByColumnId(column.Id), TableRowCollection)
                        If row.Helper.TryGetMeasureValue(column, mv) Then
                            hasValue = True
                            value = mv.Value
                            If Not sameUnit Then
                                value = UnitConverter.Default.Convert(value, unit, measureValue.Unit)
                            End If
                            ' Rounding uses banker's rounding at the filter's decimal count. With
                            ' 0 decimals, 2.5 becomes 2 and 3.5 becomes 4, so a cell of 2.5 equals
                            ' a filter value of 2.
                            If measureValue.Round Then
                                value = System.Math.Round(value, measureValue.Decimals, MidpointRounding.ToEven)
                            End If
                        Else
                            ' Both branches assign hasValue, so no value from the previous row
                            ' carries into this one.
                            hasValue = False
                        End If
                        Select Case measureValue.[Operator] 'Our Operator
                            Case NumericOperator.Equal
                                If hasValue Then
                                    ' Ranges are inclusive at both ends: with MinValue 10 and
                                    ' MaxValue 20, cells of 10 and 20 match and 20.01 does not.
                                    If measureValue.IsRange Then
                                        If measureValue.MinValue <= value AndAlso measureValue.MaxValue >= value Then
                                            rows.AddFast(row)
                                        End If
                                    ElseIf measureValue.Value = value Then
                                        rows.AddFast(row)
                                    End If
                                End If
                            Case NumericOperator.NotEqual
                                If hasValue Then
                                    If measureValue.IsRange Then
                                        ' On a range, NotEqual keeps only values strictly outside
                                        ' the bounds, which is exactly the complement of the
                                        ' inclusive Equal test.
                                        If measureValue.MinValue > value OrElse measureValue.MaxValue < value Then
                                            rows.AddFast(row)
                                        End If
                                    ElseIf measureValue.Value <> value Then
                                        rows.AddFast(row)
                                    End If
                                Else
                                    ' A row with no value counts as not equal and is kept, whereas
                                    ' Equal drops it.
                                    rows.AddFast(row)
                                End If
                            Case NumericOperator.Exist
                                If hasValue Then
                                    rows.AddFast(row)
                                End If
                            Case NumericOperator.NotExist
                                If Not hasValue Then
                                    rows.AddFast(row)
                                End If
                            Case NumericOperator.LessThan
                                ' The filter value is on the left, so this keeps rows where cell <
                                ' filter: a filter of 5 keeps a cell of 4 but not 5. The three
                                ' comparisons below are mirrored the same way.
                                If hasValue AndAlso measureValue.Value > value Then rows.AddFast(row)
                            Case NumericOperator.LessThanOrEqualTo
                                If hasValue AndAlso measureValue.Value >= value Then rows.AddFast(row)
                            Case NumericOperator.GreaterThan
                                If hasValue AndAlso measureValue.Value < value Then rows.AddFast(row)
                            Case NumericOperator.GreaterThanOrEqualTo
                                If hasValue AndAlso measureValue.Value <= value Then rows.AddFast(row)
                        End Select
                    Next
                End If
            End If
        Next
        ' The collection is empty when no column qualifies or no row passes.
        Return rows
    End Function

#End Region

#Region "DateValue operators"

    ''' <summary>
    ''' Column selection and the per-row flow match the measure filter, but there is no unit
    ''' conversion or rounding. Dates are compared as full Date values, including their time of day.
    ''' </summary>
    Private Shared Function GetRowsByFilterDate(dateValue As Object, table As Object, columnIds As Object) As RowCollection
        Dim rows = New RowCollection
        Dim columns = CType(GetColumnsByIds(dateValue, table, columnIds), ColumnCollection)
        Dim dateVal As DateValue = Nothing
        Dim hasValue As Boolean
        Dim value As Date
        For Each column In columns
            Dim match = False
            If column.ColumnType = ColumnType.Date _
           AndAlso column.Aggregation = AggregationType.Single Then
                If columnIds Is Nothing OrElse columnIds.Count = 0 _
               OrElse columnIds.Contains(column.Id) Then
                    match = True
                End If
            End If
            If match Then
                For Each row In CType(GetRowsByColumnId(column.Id), TableRowCollection)
                    If row.Helper.TryGetDateValue(column, dateVal) Then
                        hasValue = True
                        value = dateVal.Value
                    Else
                        hasValue = False
                    End If
                    Select Case dateValue.[Operator]
                        Case DateOperator.Equal
                            If hasValue AndAlso dateValue.Value = value Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.NotEqual
                            ' A missing date counts as not equal, so rows without a value are
                            ' kept.
                            If Not hasValue OrElse dateValue.Value <> value Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.Exist
                            If hasValue Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.NotExist
                            If Not hasValue Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.LessThan
                            ' The filter date is on the left, so this keeps cells earlier than the
                            ' filter date.
                            If hasValue AndAlso dateValue.Value > value Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.LessThanOrEqualTo
                            If hasValue AndAlso dateValue.Value >= value Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.GreaterThan
                            If hasValue AndAlso dateValue.Value < value Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.GreaterThanOrEqualTo
                            If hasValue AndAlso dateValue.Value <= value Then
                                rows.AddFast(row)
                            End If
                        Case DateOperator.SameCalendarWeek, DateOperator.SameCalendarMonth,
                             DateOperator.SameCalendarQuarter, DateOperator.SameCalendarYear
                    End Select
                Next
            End If
        Next
        Return rows
    End Function

#End Region

#End Region

End Class
End Namespace
