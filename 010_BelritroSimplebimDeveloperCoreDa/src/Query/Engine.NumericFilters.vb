' Filters rows of a data model by comparing the integer or double cells of numeric columns against
' one filter's operator and value. Each function asks GetCollectionOfNumericColumns for candidate
' columns and keeps only single-aggregation columns of its own numeric type, optionally limited to
' the tables in object3. It then walks every row of each kept column's table and adds matching
' rows to a new RowCollection. The double version can also round cell values and match within a
' tolerance range.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Query.Facts


Namespace Query
Partial Public NotInheritable Class Engine

#Region "Private Methods"
    ''' <summary>
    ''' Integer counterpart of FilterDoubleCollection, with exact comparisons only; object1 supplies
    ''' the operator and value, and object2 is only passed on to GetCollectionOfNumericColumns.
    ''' </summary>
    Private Shared Function FilterIntegerCollection(object1 As Object, object2 As Object, object3 As Object) As RowCollection
        Dim result As RowCollection = Nothing
        Dim rowValue As CellValues.IntegerValue = Nothing
        Dim evaluation As Boolean
        Dim value As Integer
        Dim comparison As NumericOperator

        result = New RowCollection
        Dim columns As ColumnCollection = GetCollectionOfNumericColumns(object1, object2, object3)

        For Each column As ColumnBase In columns
            Dim include As Boolean = False
            ' A column qualifies only if it is an Integer column with Single aggregation; a null
            ' or empty object3 means every table is allowed, otherwise the column's table must be
            ' in object3.
            If column.ColumnType = ColumnType.Integer AndAlso column.AggregationType = AggregationType.Single Then
                If object3 Is Nothing OrElse object3.Count = 0 Then
                    include = True
                Else
                    include = object3.Contains(column.Table)
                End If
            End If

            If include Then
                ' Rows are scanned once per qualifying column, so Add is called once per matching
                ' column for a row whose table has several such columns.
                For Each row As Row In column.Table.Rows
                    ' evaluation records whether the row has a value in this column; value is only
                    ' refreshed when it does, so every branch below checks evaluation before
                    ' reading value.
                    If row.Helper.TryGetIntegerValue(column, rowValue) Then
                        evaluation = True
                        value = rowValue.Value
                    Else
                        evaluation = False
                    End If

                    comparison = object1.[Operator]

                    ' Each test puts the filter value on the left, so GreaterThan with Value 5 and
                    ' a cell of 7 evaluates 5 < 7 and adds the row.
                    Select Case comparison
                        Case NumericOperator.Equal
                            If evaluation AndAlso object1.Value = value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.NotEqual
                            ' A row with no value counts as not equal, so NotEqual adds both
                            ' missing and differing cells.
                            If Not evaluation Then
                                result.Add(row)
                            ElseIf object1.Value <> value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.GreaterThan
                            If evaluation AndAlso object1.Value < value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.GreaterThanOrEqualTo
                            If evaluation AndAlso object1.Value <= value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.LessThan
                            If evaluation AndAlso object1.Value > value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.LessThanOrEqualTo
                            If evaluation AndAlso object1.Value >= value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.Exist
                            If evaluation Then
                                result.Add(row)
                            End If
                        Case NumericOperator.NotExist
                            ' NotExist is the only other operator that adds rows lacking a value.
                            If Not evaluation Then
                                result.Add(row)
                            End If
                    End Select
                Next
            End If
        Next

        Return result
    End Function


    ''' <summary>
    ''' Same flow as FilterIntegerCollection but for Double columns, adding optional rounding of the
    ''' cell value and tolerance-based Equal and NotEqual.
    ''' </summary>
    Private Shared Function FilterDoubleCollection(object1 As Object, object2 As Object, object3 As Object) As RowCollection
        Dim result As RowCollection = Nothing
        Dim rowValue As CellValues.DoubleValue = Nothing
        Dim evaluation As Boolean
        Dim value As Double
        Dim comparison As NumericOperator

        result = New RowCollection
        Dim columns As ColumnCollection = GetCollectionOfNumericColumns(object1, object2, object3)

        For Each column As ColumnBase In columns
            Dim include As Boolean = False
            If column.ColumnType = ColumnType.Double AndAlso column.AggregationType = AggregationType.Single Then
                If object3 Is Nothing OrElse object3.Count = 0 Then
                    include = True
                Else
                    include = object3.Contains(column.Table)
                End If
            End If

            If include Then
                For Each row As Row In column.Table.Rows
                    If row.Helper.TryGetDoubleValue(column, rowValue) Then
                        evaluation = True
                        ' Only the cell value is rounded, to object1.Decimals places with banker's
                        ' rounding; with 0 decimals, 2.5 becomes 2 and 3.5 becomes 4.
                        If object1.RoundValues Then
                            value = System.Math.Round(rowValue.Value, object1.Decimals, MidpointRounding.ToEven)
                        Else
                            value = rowValue.Value
                        End If
                    Else
                        evaluation = False
                    End If

                    comparison = object1.[Operator]

                    Select Case comparison
                        Case NumericOperator.Equal
                            If evaluation Then
                                ' With tolerance, Equal is an inclusive range test: LowerValue 9.9
                                ' and UpperValue 10.1 match a cell of 10.1 but not 10.11.
                                If object1.UseTolerance Then
                                    If object1.LowerValue <= value AndAlso object1.UpperValue >= value Then
                                        result.Add(row)
                                    End If
                                ElseIf object1.Value = value Then
                                    result.Add(row)
                                End If
                            End If
                        Case NumericOperator.NotEqual
                            If Not evaluation Then
                                result.Add(row)
                            ElseIf object1.UseTolerance Then
                                If Not (object1.LowerValue <= value AndAlso object1.UpperValue >= value) Then
                                    result.Add(row)
                                End If
                            ElseIf object1.Value <> value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.GreaterThan
                            ' Ordering operators ignore tolerance and compare against Value
                            ' directly, after any rounding.
                            If evaluation AndAlso object1.Value < value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.GreaterThanOrEqualTo
                            If evaluation AndAlso object1.Value <= value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.LessThan
                            If evaluation AndAlso object1.Value > value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.LessThanOrEqualTo
                            If evaluation AndAlso object1.Value >= value Then
                                result.Add(row)
                            End If
                        Case NumericOperator.Exist
                            If evaluation Then
                                result.Add(row)
                            End If
                        Case NumericOperator.NotExist
                            If Not evaluation Then
                                result.Add(row)
                            End If
                    End Select
                Next
            End If
        Next

        ' The result may be empty when no column qualifies or no row matches.
        Return result
    End Function

#End Region

End Class
End Namespace
