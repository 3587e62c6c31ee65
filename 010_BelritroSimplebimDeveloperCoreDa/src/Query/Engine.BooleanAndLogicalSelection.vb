' Shared helpers of the Engine query class that select rows by the state of Boolean and Logical
' cells. Both select functions get their candidate columns from m_GetColumns. They keep only
' single-aggregation columns of the matching type, optionally limited to the tables passed in
' rowValue. They then test every row of each kept column's parent table against the operator in
' columnValue and collect matches into a new RowCollection. The private helpers filter a row
' collection to given tables in place and gather rows whose cell in an identified column is not
' Available.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Extensibility
Imports Belritro.Simplebim.Developer.Core.Math

Namespace Query
Partial Public NotInheritable Class Engine

    ''' <summary>
    ''' Set on the first read of Comparison so that the cached value is assigned only once.
    ''' </summary>
    Private Shared m_ComparisonInitialized As Boolean
    Private Shared m_ComparisonValue As StringComparison

#Region " Private methods "

    ''' <summary>
    ''' Returns a one-character string or Nothing. A length-1 text is returned whole, a length-2
    ''' text gives its second character, and longer text gives the first non-whitespace character
    ''' from index 1 on. For example, "x  y" gives "y". Nothing comes back for Nothing, an empty
    ''' text, or text that is all whitespace after the first character.
    ''' </summary>
    Friend Shared Function m_ExtractTableName(ByVal columnWithTable As Object) As String

        Dim result As String = Nothing
        Dim text As String
        Dim lastIndex As Integer, index As Integer

        If columnWithTable IsNot Nothing Then

            ' The argument is an Object, so CStr applies Visual Basic's conversion rules to
            ' whatever it holds.
            text = CStr(columnWithTable)

            Select Case text.Length

                Case 1

                    result = CStr(columnWithTable)

                Case 2

                    result = CStr(text.Chars(1))

                Case Is > 2

                    lastIndex = text.Length - 1

                    'Take the first character after the leading one that is not white space
                    For index = 1 To lastIndex

                        ' Each character is turned into a one-character string so
                        ' String.IsNullOrWhiteSpace can test it.
                        If Not String.IsNullOrWhiteSpace(CStr(text.Chars(index))) Then
                            result = CStr(text.Chars(index))
                            Exit For
                        End If

                    Next

            End Select

        End If

        Return result

    End Function

    ''' <summary>
    ''' Lazily set to OrdinalIgnoreCase on the first read and returned unchanged on every later
    ''' read.
    ''' </summary>
    Private Shared ReadOnly Property Comparison As StringComparison
        Get

            If Not m_ComparisonInitialized Then
                m_ComparisonValue = StringComparison.OrdinalIgnoreCase
                m_ComparisonInitialized = True
            End If

            Return m_ComparisonValue

        End Get
    End Property

    ''' <summary>
    ''' rows must be a RowCollection and tables an IEnumerable(Of Table). Rows whose ParentTable is
    ''' not in tables are removed in place, so an empty tables sequence empties rows.
    ''' </summary>
    Private Shared Sub m_RemoveRowsOutsideTables(ByVal rows As Object,
                                                 ByVal tables As Object)

        Dim currentRow As Row
        Dim toRemove As RowCollection

        ' Removals are gathered first and applied after the loop so rows is not modified while it
        ' is being enumerated.
        toRemove = New RowCollection

        For Each currentRow In DirectCast(rows, RowCollection)

            If Not DirectCast(tables, IEnumerable(Of Table)).Contains(currentRow.ParentTable) Then
                toRemove.Add(currentRow)
            End If

        Next

        DirectCast(rows, RowCollection).RemoveRange(toRemove)

    End Sub

    ''' <summary>
    ''' With an empty tables sequence, every table of the Model passed as selectedColumn is
    ''' searched; otherwise only the given tables are. Each table adds its non-Available rows to one
    ''' shared result.
    ''' </summary>
    Private Shared Function m_EnsureAllRowSelected(ByVal rowValue As Object,
                                                   ByVal tables As IEnumerable(Of Table),
                                                   ByVal selectedColumn As Object) As RowCollection

        Dim result As New RowCollection

        If tables.Count = 0 Then

            For Each table In DirectCast(selectedColumn, Model).Tables

                m_GetTableFromColumn(rowValue, table, result)

            Next

        Else

            For Each table In tables

                m_GetTableFromColumn(rowValue, table, result)

            Next

        End If

        Return result

    End Function

    ''' <summary>
    ''' Looks up the column identified by rowValue (an IdentityBase) in the table. If found, it adds
    ''' the row of every cell whose status is not Available to the RowCollection passed as
    ''' selectedColumn. A table lacking the column adds nothing.
    ''' </summary>
    Private Shared Sub m_GetTableFromColumn(ByVal rowValue As Object,
                                            ByVal table As Object,
                                            ByVal selectedColumn As Object)

        Dim _Column As ColumnBase = Nothing

        If DirectCast(table, Table).TryGetColumn(DirectCast(rowValue, IdentityBase), _Column) Then

            With _Column

                For Each Item In DirectCast(.Cells, ColumnCellCollection)

                    If Item.Status <> CellStatus.Available Then
                        DirectCast(selectedColumn, RowCollection).Add(Item.Row)
                    End If

                Next

            End With

        End If

    End Sub

#End Region

#Region " Select "

    ''' <summary>
    ''' rowValue serves both as an argument to m_GetColumns and as the table filter. Nothing or an
    ''' empty sequence means no table restriction.
    ''' </summary>
    Private Shared Function m_SelectBooleanColumnsRows(ByVal columnValue As Object,
                                                       ByVal columns As Object,
                                                       ByVal rowValue As Object) As RowCollection

        Dim Result As RowCollection
        Dim SelectedColumns As ColumnCollection
        Dim Value As BooleanValue
        Dim BoolValue As Boolean
        Dim Found As Boolean
        Dim Operation As LogicalOperator

        Value = Nothing
        Result = New RowCollection
        SelectedColumns = m_GetColumns(columnValue, columns, rowValue)

        For Each Item In SelectedColumns

            ' Reset for each column so that a previous column's decision does not carry over.
            Dim Include As Boolean = False

            ' Only Single values
            If Item.Type = ColumnType.Boolean AndAlso Item.Aggregation = AggregationType.Single Then

                If rowValue Is Nothing OrElse DirectCast(rowValue, IEnumerable(Of Table)).Count = 0 Then
                    Include = True
                Else
                    Include = DirectCast(rowValue, IEnumerable(Of Table)).Contains(Item.ParentTable)
                End If

            End If

            If Include Then

                ' Every row of the parent table is tested, so a row can be added once for each
                ' qualifying column it matches.
                For Each Row In CType(Item.ParentTable, Table).Rows

                    ' Found and BoolValue are recomputed for each row. BoolValue is only read when
                    ' Found is True.
                    If CType(Row, RowHelper).TryGetBooleanValue(Item, Value) Then
                        Found = True
                        BoolValue = Value.Value
                    Else
                        Found = False
                    End If

                    ' columnValue is typed Object, so Operator and Value are resolved by late
                    ' binding at run time.
                    Operation = columnValue.Operator

                    ' An operator other than these four adds no rows.
                    Select Case Operation
                        Case LogicalOperator.Exist
                            ' Exist
                            If Found Then
                                Result.Add(Row)
                            End If

                        Case LogicalOperator.NoExist
                            ' Not Exist
                            If Not Found Then
                                Result.Add(Row)
                            End If

                        Case LogicalOperator.Equal
                            ' Equal To
                            If Found AndAlso CBool(columnValue.Value) = BoolValue Then
                                Result.Add(Row)
                            End If

                        ' Rows with no value count as not equal, so Equal and NotEqual split every
                        ' row. With a target of True, a True cell matches Equal, while a False
                        ' cell or a missing value matches NotEqual.
                        Case LogicalOperator.NotEqual
                            ' Not Equal To
                            If Not Found OrElse CBool(columnValue.Value) <> BoolValue Then
                                Result.Add(Row)
                            End If

                    End Select

                Next

            End If

        Next

        Return Result

    End Function

    ''' <summary>
    ''' Same flow as the Boolean selection, but for Logical columns whose cells hold a LogicalType
    ''' compared against columnValue.Value.
    ''' </summary>
    Private Shared Function m_SelectLogicalColumnsRows(ByVal columnValue As Object,
                                                       ByVal columns As Object,
                                                       ByVal rowValue As Object) As RowCollection

        Dim result As RowCollection
        Dim SelectedColumns As ColumnCollection
        Dim Value As LogicalValue
        Dim cellType As LogicalType
        Dim Found As Boolean
        Dim Operation As LogicalOperator

        Value = Nothing
        result = New RowCollection
        SelectedColumns = m_GetColumns(columnValue, columns, rowValue)

        For Each Item In SelectedColumns

            Dim Include As Boolean = False

            ' Only for Single Values
            If Item.Type = ColumnType.Logical AndAlso Item.Aggregation = AggregationType.Single Then

                If rowValue Is Nothing OrElse DirectCast(rowValue, IEnumerable(Of Table)).Count = 0 Then
                    Include = True
                Else
                    Include = DirectCast(rowValue, IEnumerable(Of Table)).Contains(Item.ParentTable)
                End If

            End If

            If Include Then

                For Each Row In CType(Item.ParentTable, Table).Rows

                    ' cellType is only refreshed when the value is found and is only read in that
                    ' case.
                    If CType(Row, RowHelper).TryGetLogicalValue(Item, Value) Then
                        Found = True
                        cellType = Value.Value
                    Else
                        Found = False
                    End If

                    Operation = columnValue.Operator

                    Select Case Operation
                        Case LogicalOperator.Exist
                            ' Exist
                            If Found Then
                                result.Add(Row)
                            End If

                        ' A missing value counts as not equal, mirroring the Boolean case, so
                        ' Equal and NotEqual together cover every row of an included column.
                        Case LogicalOperator.NotEqual
                            ' Not Equal
                            If Not Found OrElse CType(columnValue.Value, LogicalType) <> cellType Then
                                result.Add(Row)
                            End If

                        Case LogicalOperator.Equal
                            ' Equal
                            If Found AndAlso CType(columnValue.Value, LogicalType) = cellType Then
                                result.Add(Row)
                            End If

                        Case LogicalOperator.NoExist
                            ' Not Exist
                            If Not Found Then
                                result.Add(Row)
                            End If

                    End Select

                Next

            End If

        Next

        Return result

    End Function

#End Region

End Class
End Namespace
