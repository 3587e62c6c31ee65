Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Namespace DataModel.Helpers
    ''' <summary>
    ''' This class contains a collection of all functions for a table
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class TableHelper

#Region "Properites"
        ''' <summary>
        ''' A reference to the table object
        ''' </summary>
        ''' <remarks></remarks>
        Private tbl As Table
#End Region
#Region "Ctor"
        ''' <summary>
        '''  Instanciates a new TableHelper for the given table object
        ''' </summary>
        ''' <param name="parentTable">The table object (reference)</param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal parentTable As Table)
            ' The helper keeps this table for its whole lifetime. Every column and row passed in
            ' later is compared by key against it.
            tbl = parentTable
        End Sub
#End Region
#Region "Functions"
        ''' <summary>
        ''' Clears all the cells of the given column for all rows
        ''' </summary>
        ''' <param name="key">The column key to clear all the cells of.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal key As String) As Boolean
            ' Clears the column over every row of this table, with the same rules as the overload
            ' that takes rows.
            Return Me.ClearColumnCells(key, tbl.Rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for all rows
        ''' </summary>
        ''' <param name="key">The column key to clear all the cells of.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal key As IdentityKey) As Boolean
            Return Me.ClearColumnCells(key, tbl.Rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for all rows
        ''' </summary>
        ''' <param name="item">The column to clear all the cells of.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal item As IdentityBase) As Boolean
            Return Me.ClearColumnCells(item.Key, tbl.Rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for all rows
        ''' </summary>
        ''' <param name="key">The column key to clear all the cells of.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal key As ColumnKey) As Boolean
            Return Me.ClearColumnCells(key, tbl.Rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for all rows
        ''' </summary>
        ''' <param name="item">The column to clear all the cells of.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal item As ColumnBase) As Boolean
            ' The column object is used directly without a lookup by key. Its table must still
            ' match this table, or the result is False.
            Return Me.ClearColumnCells(item, tbl.Rows)
        End Function

        ''' <summary>
        ''' Clears all the cells of the given column for the provides rows
        ''' </summary>
        ''' <param name="key">The column key to clear all the cells of.</param>
        ''' <param name="rows">The rows to remove the cells for.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal key As String, ByVal rows As IEnumerable(Of Row)) As Boolean
            ' A key with no matching column in this table gives False before any row is read.
            Dim col = tbl.Columns(key)
            If col Is Nothing Then Return False
            Return Me.ClearColumnCells(col, rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for the provides rows
        ''' </summary>
        ''' <param name="key">The column key to clear all the cells of.</param>
        ''' <param name="rows">The rows to remove the cells for.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal key As IdentityKey, ByVal rows As IEnumerable(Of Row)) As Boolean
            ' A key with no matching column in this table gives False before any row is read.
            Dim col = tbl.Columns(key)
            If col Is Nothing Then Return False
            Return Me.ClearColumnCells(col, rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for the provides rows
        ''' </summary>
        ''' <param name="item">The column to clear all the cells of.</param>
        ''' <param name="rows">The rows to remove the cells for.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal item As IdentityBase, ByVal rows As IEnumerable(Of Row)) As Boolean
            ' The item's key is looked up again in this table, so an item that has no column here
            ' gives False.
            Return Me.ClearColumnCells(item.Key, rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for the provides rows
        ''' </summary>
        ''' <param name="key">The column key to clear all the cells of.</param>
        ''' <param name="rows">The rows to remove the cells for.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal key As ColumnKey, ByVal rows As IEnumerable(Of Row)) As Boolean
            ' A key with no matching column in this table gives False before any row is read.
            Dim col = tbl.Columns(key)
            If col Is Nothing Then Return False
            Return Me.ClearColumnCells(col, rows)
        End Function
        ''' <summary>
        ''' Clears all the cells of the given column for the provides rows
        ''' </summary>
        ''' <param name="item">The column to clear all the cells of.</param>
        ''' <param name="rows">The rows to remove the cells for.</param>
        ''' <returns><c>False</c> if the column was not found, otherwise <c>True</c></returns>
        ''' <remarks></remarks>
        Public Function ClearColumnCells(ByVal item As ColumnBase, ByVal rows As IEnumerable(Of Row)) As Boolean
            ' Only a column of this same table is cleared; a column from another table gives False
            ' without touching any row. The result is also False when no row had a cell for the
            ' column, so an empty rows collection gives False as well.
            If Not item.Table.Key = tbl.Key Then Return False
            Dim suspended As Boolean
            ' If the caller already suspended the model's events, they are left suspended and not
            ' resumed here. Otherwise this call suspends them for the whole loop and resumes them
            ' once at the end, so every removal is covered by a single suspension.
            If tbl.Model.IsSuspendedEvents Then
                suspended = True
            Else
                tbl.Model.SuspendEvents(True)
            End If
            Dim hasDeleteAny As Boolean = False
            For Each row In rows
                ' A row without a cell for this column does not count. True is returned as soon as
                ' at least one row lost its cell.
                If row.Cells.Remove(item.Key) Then hasDeleteAny = True
            Next
            If (Not suspended) Then tbl.Model.ResumeEvents()
            Return hasDeleteAny
        End Function


        ''' <summary>
        ''' Replaces all the old string values with the new value
        ''' </summary>
        ''' <param name="column">The column to replace all values for.</param>
        ''' <param name="oldValue">The old value.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <returns>The number of changed values, -1 if an error occured, 0 if nothing replaced</returns>
        ''' <remarks></remarks>
        Public Function ReplaceStringValues(ByVal column As ColumnBase, ByVal oldValue As String, ByVal newValue As String) As Integer
            ' Runs the replacement over every row of this table.
            Return Me.ReplaceStringValues(column, oldValue, newValue, tbl.Rows)
        End Function

        ''' <summary>
        ''' Replaces all the old string values with the new value
        ''' </summary>
        ''' <param name="column">The column to replace all values for.</param>
        ''' <param name="oldValue">The old value.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <param name="rows">The collection of the rows to replace.</param>
        ''' <returns>The number of changed values, <c>-1</c> if an error occured, <c>0</c> if nothing replaced</returns>
        ''' <remarks></remarks>
        Public Function ReplaceStringValues(ByVal column As ColumnBase, ByVal oldValue As String, ByVal newValue As String, ByVal rows As IEnumerable(Of Row)) As Integer
            If column Is Nothing Then Throw New ArgumentNullException("column", "The column cannot be null.")
            If column.ColumnType <> ColumnType.String Then Throw New ArgumentNullException("column", "The column is not a string column.")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", "The column is not a single value column.")

            If rows Is Nothing Then Throw New ArgumentNullException("rows", "The rows collection cannot be null.")
            ' Null is treated the same as an empty string for both values, so null and "" give the
            ' same result.
            If oldValue Is Nothing Then oldValue = String.Empty
            If newValue Is Nothing Then newValue = String.Empty
            ' A column from another table gives -1 and no row is touched. The type and aggregation
            ' checks above run first and throw before any row is read.
            If Not column.Table.Key = tbl.Key Then Return -1
            Dim result As Integer = 0
            Dim checkCellValue As Boolean
            Dim tmpStrValue As String = Nothing
            For Each row In rows
                ' Rows are checked one at a time inside the loop, so rows placed before a row from
                ' another table have already been changed when this throws.
                If Not row.Table.Key = tbl.Key Then Throw New ArgumentException("The rows collection contains rows that are not part of the rows of this object.")
                checkCellValue = True
                ' An empty or null oldValue also matches rows whose cell is not Available, and
                ' each such row is written with newValue and counted. This happens even when
                ' newValue is empty, so those rows get an empty text cell rather than no cell.
                If String.IsNullOrEmpty(oldValue) AndAlso row.Cells(column.Key).Status <> CellStatus.Available Then
                    row.Cells.Add(column.Key, newValue)
                    result += 1
                    ' The row was already counted above, so the value comparison is skipped to
                    ' avoid counting it twice.
                    checkCellValue = False
                End If
                ' A cell equal to oldValue is removed when newValue is empty, otherwise it is
                ' written with newValue. For example, three rows holding "A" with "A" replaced by
                ' "" gives 3 and leaves those rows without the cell.
                If checkCellValue AndAlso row.Helper.TryGetString(column, tmpStrValue) AndAlso tmpStrValue = oldValue Then
                    If String.IsNullOrEmpty(newValue) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue)
                    End If
                    result += 1
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new string value to the cells for the column for the collection of rows. A value of null stands for removing the cell.
        ''' </summary>
        ''' <param name="column">The column to set all values for.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <param name="rows">The collection of the rows to set the value.</param>
        ''' <returns>The number of changed values, <c>-1</c> if an error occured, <c>0</c> if nothing has changed</returns>
        ''' <remarks></remarks>
        Public Function SetStringValueForRows(ByVal column As ColumnBase, ByVal newValue As String, ByVal rows As IEnumerable(Of Row)) As Integer
            If column Is Nothing Then Throw New ArgumentNullException("column", "The column cannot be null.")
            If column.ColumnType <> ColumnType.String Then Throw New ArgumentNullException("column", "The column is not a string column.")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", "The column is not a single value column.")

            If rows Is Nothing Then Throw New ArgumentNullException("rows", "The rows collection cannot be null.")
            ' A column from another table gives -1 and no row is touched.
            If Not column.Table.Key = tbl.Key Then Return -1
            Dim result As Integer = 0
            For Each row In rows
                ' Rows placed before a row from another table have already been written when this
                ' throws.
                If Not row.Table.Key = tbl.Key Then Throw New ArgumentException("The rows collection contains rows that are not part of the rows of this object.")
                ' A null and an empty string both remove the cell, so an empty text value can
                ' never be stored this way.
                If String.IsNullOrEmpty(newValue) Then
                    row.Cells.Remove(column.Key)
                Else
                    row.Cells.Add(column.Key, newValue)
                End If
                ' Every row visited is counted, whether or not its value was already newValue or
                ' the cell was missing. The result is therefore the number of rows given, for
                ' example 4 rows gives 4 and an empty collection gives 0.
                result += 1
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new boolean value to the cells for the column for the collection of rows. A value of null stands for removing the cell.
        ''' </summary>
        ''' <param name="column">The column to set all values for.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <param name="rows">The collection of the rows to set the value.</param>
        ''' <returns>The number of changed values, <c>-1</c> if an error occured, <c>0</c> if nothing has changed</returns>
        ''' <remarks></remarks>
        Public Function SetBooleanValueForRows(ByVal column As ColumnBase, ByVal newValue As Boolean?, ByVal rows As IEnumerable(Of Row)) As Integer
            If column Is Nothing Then Throw New ArgumentNullException("column", "The column cannot be null.")
            If column.ColumnType <> ColumnType.Boolean Then Throw New ArgumentNullException("column", "The column is not a boolean column.")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", "The column is not a single value column.")

            If rows Is Nothing Then Throw New ArgumentNullException("rows", "The rows collection cannot be null.")
            If Not column.Table.Key = tbl.Key Then Return -1
            Dim result As Integer = 0
            For Each row In rows
                If Not row.Table.Key = tbl.Key Then Throw New ArgumentException("The rows collection contains rows that are not part of the rows of this object.")
                ' A Nothing newValue removes the cell, while False is stored as a value. Every row
                ' is counted, whatever it held before.
                If Not newValue.HasValue Then
                    row.Cells.Remove(column.Key)
                Else
                    row.Cells.Add(column.Key, newValue.Value)
                End If
                result += 1
            Next
            Return result
        End Function
        ''' <summary>
        ''' Sets a new double value to the cells for the column for the collection of rows. A value of null stands for removing the cell.
        ''' </summary>
        ''' <param name="column">The column to set all values for.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <param name="rows">The collection of the rows to set the value.</param>
        ''' <returns>The number of changed values, <c>-1</c> if an error occured, <c>0</c> if nothing has changed</returns>
        ''' <remarks></remarks>
        Public Function SetDoubleValueForRows(ByVal column As ColumnBase, ByVal newValue As Double?, ByVal rows As IEnumerable(Of Row)) As Integer
            If column Is Nothing Then Throw New ArgumentNullException("column", "The column cannot be null.")
            If column.ColumnType <> ColumnType.Double Then Throw New ArgumentNullException("column", "The column is not a double column.")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", "The column is not a single value column.")

            If rows Is Nothing Then Throw New ArgumentNullException("rows", "The rows collection cannot be null.")
            If Not column.Table.Key = tbl.Key Then Return -1
            Dim result As Integer = 0
            For Each row In rows
                If Not row.Table.Key = tbl.Key Then Throw New ArgumentException("The rows collection contains rows that are not part of the rows of this object.")
                ' A Nothing newValue removes the cell, while 0 is stored as a value. Every row is
                ' counted, so the result equals the number of rows given.
                If Not newValue.HasValue Then
                    row.Cells.Remove(column.Key)
                Else
                    row.Cells.Add(column.Key, newValue.Value)
                End If
                result += 1
            Next
            Return result
        End Function
        ''' <summary>
        ''' Sets a new integer value to the cells for the column for the collection of rows. A value of null stands for removing the cell.
        ''' </summary>
        ''' <param name="column">The column to set all values for.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <param name="rows">The collection of the rows to set the value.</param>
        ''' <returns>The number of changed values, <c>-1</c> if an error occured, <c>0</c> if nothing has changed</returns>
        ''' <remarks></remarks>
        Public Function SetIntegerValueForRows(ByVal column As ColumnBase, ByVal newValue As Integer?, ByVal rows As IEnumerable(Of Row)) As Integer
            If column Is Nothing Then Throw New ArgumentNullException("column", "The column cannot be null.")
            If column.ColumnType <> ColumnType.Integer Then Throw New ArgumentNullException("column", "The column is not an integer column.")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", "The column is not a single value column.")

            If rows Is Nothing Then Throw New ArgumentNullException("rows", "The rows collection cannot be null.")
            ' A column from another table gives -1 and no row is touched.
            If Not column.Table.Key = tbl.Key Then Return -1
            Dim result As Integer = 0
            For Each row In rows
                If Not row.Table.Key = tbl.Key Then Throw New ArgumentException("The rows collection contains rows that are not part of the rows of this object.")
                ' A Nothing newValue removes the cell, while 0 is stored as a value. Every row is
                ' counted, so the result equals the number of rows given.
                If Not newValue.HasValue Then
                    row.Cells.Remove(column.Key)
                Else
                    row.Cells.Add(column.Key, newValue.Value)
                End If
                result += 1
            Next
            Return result
        End Function

        ''' <summary>
        ''' Sets a new measure value to the cells for the column for the collection of rows. A value of null stands for removing the cell.
        ''' </summary>
        ''' <param name="column">The column to set all values for.</param>
        ''' <param name="newValue">The new value.</param>
        ''' <param name="rows">The collection of the rows to set the value.</param>
        ''' <returns>The number of changed values, <c>-1</c> if an error occured, <c>0</c> if nothing has changed</returns>
        ''' <remarks></remarks>
        Public Function SetMeasureValueForRows(ByVal column As ColumnBase, ByVal newValue As MeasureValue, ByVal rows As IEnumerable(Of Row)) As Integer
            If column Is Nothing Then Throw New ArgumentNullException("column", "The column cannot be null.")
            If column.ColumnType <> ColumnType.MeasureValue Then Throw New ArgumentNullException("column", "The column is not a measuremental column.")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", "The column is not a single value column.")

            If rows Is Nothing Then Throw New ArgumentNullException("rows", "The rows collection cannot be null.")
            If Not column.Table.Key = tbl.Key Then Return -1
            Dim result As Integer = 0
            For Each row In rows
                If Not row.Table.Key = tbl.Key Then Throw New ArgumentException("The rows collection contains rows that are not part of the rows of this object.")
                ' A Nothing newValue removes the cell. Otherwise the same newValue object is
                ' passed to every row, and every row is counted.
                If newValue Is Nothing Then
                    row.Cells.Remove(column.Key)
                Else
                    row.Cells.Add(column.Key, newValue)
                End If
                result += 1
            Next
            Return result
        End Function


#End Region

    End Class

End Namespace
