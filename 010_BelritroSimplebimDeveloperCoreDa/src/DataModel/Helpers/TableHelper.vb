' TableHelper performs bulk cell operations on one table's rows: clearing a column's cells,
' replacing string values, and writing one typed value into a column across many rows. The
' ClearColumnCells overloads resolve a string, identity or column key through the parent table's
' Columns lookup and funnel into the ColumnBase-and-rows variant; overloads without rows use all
' of the parent table's rows. Every operation first compares the column's table key with the
' parent table's key. ReplaceStringValues and the setters also check each row and throw on a row
' from another table. Only ClearColumnCells suspends model events around its loop.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

Namespace DataModel.Helpers
    Public NotInheritable Class TableHelper

        ''' <summary>
        ''' The table whose Columns, Rows, Model and Key every method uses; set once by the
        ''' constructor.
        ''' </summary>
        Private m_parentTable As Table

        ''' <summary>
        ''' Friend, so only code in the same assembly can create a helper for a table.
        ''' </summary>
        Friend Sub New(parentTable As Table)
            m_parentTable = parentTable
        End Sub

#Region "Clear Cell"


        Public Function ClearColumnCells(key As String) As Boolean
            Return ClearColumnCells(key, m_parentTable.Rows)
        End Function


        Public Function ClearColumnCells(key As IdentityKey) As Boolean
            Return ClearColumnCells(key, m_parentTable.Rows)
        End Function

        ''' <summary>
        ''' Forwards the item's Key to the key overload, which looks the column up in the parent
        ''' table.
        ''' </summary>
        Public Function ClearColumnCells(item As IdentityBase) As Boolean
            Return ClearColumnCells(item.Key, m_parentTable.Rows)
        End Function

        Public Function ClearColumnCells(key As ColumnKey) As Boolean
            Return ClearColumnCells(key, m_parentTable.Rows)
        End Function

        ''' <summary>
        ''' Uses the column object directly, so the table-membership check happens in the final
        ''' overload rather than through a lookup.
        ''' </summary>
        Public Function ClearColumnCells(item As ColumnBase) As Boolean
            Return ClearColumnCells(item, m_parentTable.Rows)
        End Function

        Public Function ClearColumnCells(key As String, rows As IEnumerable(Of Row)) As Boolean
            ' A key that matches no column returns False without touching any row.
            Dim column = m_parentTable.Columns(key)
            If column Is Nothing Then Return False
            Return ClearColumnCells(column, rows)
        End Function

        Public Function ClearColumnCells(key As IdentityKey, rows As IEnumerable(Of Row)) As Boolean
            Dim column = m_parentTable.Columns(key)
            If column Is Nothing Then Return False
            Return ClearColumnCells(column, rows)
        End Function

        ''' <summary>
        ''' Goes through the key overload, so an identity whose key is not a column of this table
        ''' returns False.
        ''' </summary>
        Public Function ClearColumnCells(item As IdentityBase, rows As IEnumerable(Of Row)) As Boolean
            Return ClearColumnCells(item.Key, rows)
        End Function

        Public Function ClearColumnCells(key As ColumnKey, rows As IEnumerable(Of Row)) As Boolean
            Dim column = m_parentTable.Columns(key)
            If column Is Nothing Then Return False
            Return ClearColumnCells(column, rows)
        End Function

        ''' <summary>
        ''' Returns True if at least one row lost its cell for this column. It returns False when
        ''' nothing was removed or when the column belongs to another table. Rows themselves are not
        ''' checked against the parent table here.
        ''' </summary>
        Public Function ClearColumnCells(item As ColumnBase, rows As IEnumerable(Of Row)) As Boolean


            ' A column from another table returns False rather than throwing, and events are not
            ' suspended in that case.
            If item.Table.Key <> m_parentTable.Key Then Return False
            Dim wasSuspendedEvents As Boolean
            ' Supports nesting: if a caller already suspended events, the flag records it so this
            ' method leaves resuming to that caller; otherwise it suspends here and resumes after
            ' the loop.
            If (m_parentTable.Model.IsSuspendedEvents) Then
                wasSuspendedEvents = True
            Else
                m_parentTable.Model.SuspendEvents(True)
            End If

            ' Despite its name this is a Boolean; it turns True at the first successful Remove and
            ' never turns back.
            Dim clearedCellCount = False
            For Each row In rows
                ' A row without a cell for this column makes Remove return False, which leaves an
                ' earlier True untouched.
                If (row.Cells.Remove(item.Key)) Then clearedCellCount = True
            Next

            If Not wasSuspendedEvents Then
                m_parentTable.Model.ResumeEvents()
            End If

            Return clearedCellCount
        End Function


#End Region

        Public Function ReplaceStringValues(column As ColumnBase, oldValue As String, newValue As String) As Integer
            Return ReplaceStringValues(column, oldValue, newValue, m_parentTable.Rows)
        End Function

        ''' <summary>
        ''' Returns the number of cells written or removed, or -1 when the column belongs to another
        ''' table. The column must be a String column with Single aggregation, and the argument
        ''' checks throw before any row is touched.
        ''' </summary>
        Public Function ReplaceStringValues(column As ColumnBase, oldValue As String, newValue As String, rows As IEnumerable(Of Row)) As Integer

            If column Is Nothing Then Throw New ArgumentNullException("column", "Column cannot be Nothing")
            If column.ColumnType <> Columns.ColumnType.String Then Throw New ArgumentNullException("column", $"Column type must be {Columns.ColumnType.String.ToString()}")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", $"Column aggregation must be {AggregationType.Single.ToString()}")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "Rows cannot be Nothing")

            ' Nothing is normalised to an empty string so that the IsNullOrEmpty tests and the
            ' equality test below agree; for example, oldValue Nothing with newValue "X" takes the
            ' fill-missing branch.
            If (oldValue Is Nothing) Then oldValue = String.Empty
            If (newValue Is Nothing) Then newValue = String.Empty

            ' Checked after argument validation, so bad arguments throw even for a column of
            ' another table.
            If (column.Table.Key <> m_parentTable.Key) Then Return -1
            ' Receives the cell's current string from TryGetString and is overwritten for each
            ' row.
            Dim qourumValue As String = Nothing

            Dim count = 0

            For Each row In rows
                ' A foreign row throws mid-loop, and rows already processed keep their changes.
                If (row.Table.Key <> m_parentTable.Key) Then Throw New ArgumentException("Not my row")
                ' Cleared by the fill branch so the same row is not matched and counted a second
                ' time by the replace branch.
                Dim isAllowed = True
                ' An empty oldValue also fills every cell whose status is not Available with a
                ' non-empty newValue, so blank and missing cells are both replaced.
                If String.IsNullOrEmpty(oldValue) AndAlso Not String.IsNullOrEmpty(newValue) AndAlso row.Cells(column.Key).Status <> CellStatus.Available Then
                    ' Counts the fill, for example a missing cell with oldValue "" and newValue
                    ' "X" becomes "X" and adds 1.
                    row.Cells.Add(column.Key, newValue)
                    count += 1
                    isAllowed = False
                End If
                ' Only cells whose string can be read and equals oldValue are replaced. For
                ' example, oldValue "A" matches a cell holding "A" but not one holding "B".
                If (isAllowed AndAlso row.Helper.TryGetString(column, qourumValue) AndAlso qourumValue = oldValue) Then
                    ' An empty newValue removes the cell instead of storing an empty string.
                    If (String.IsNullOrEmpty(newValue)) Then
                        row.Cells.Remove(column.Key)
                    Else
                        row.Cells.Add(column.Key, newValue)
                    End If
                    ' Counted even when newValue equals oldValue, so replacing "A" with "A" counts
                    ' every "A" cell.
                    count += 1
                End If
            Next

            Return count
        End Function

        ''' <summary>
        ''' Встановлення коректного значення одного типу для даного стовбця в блоці рядків
        ''' </summary>
        Public Function SetStringValueForRows(column As ColumnBase, newValue As String, rows As IEnumerable(Of Row)) As Integer

            ' Writes the value into every given row without comparing it to the current contents.
            ' The count is therefore the number of rows iterated, not the number of values that
            ' changed.
            If column Is Nothing Then Throw New ArgumentNullException("column", "Column cannot be Nothing")
            If column.ColumnType <> Columns.ColumnType.String Then Throw New ArgumentNullException("column", $"Column type must be {Columns.ColumnType.String.ToString()}")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", $"Column aggregation must be {AggregationType.Single.ToString()}")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "Rows cannot be Nothing")
            ' Returns -1 before the loop, so a foreign column is distinguishable from an empty
            ' rows sequence, which returns 0.
            If (column.Table.Key <> m_parentTable.Key) Then Return -1

            Dim count = 0
            For Each row In rows
                If row.Table.Key <> m_parentTable.Key Then Throw New ArgumentException("Not my row")

                ' Nothing and an empty string both remove the cell, so an empty string is never
                ' stored.
                If String.IsNullOrEmpty(newValue) Then
                    row.Cells.Remove(column.Key)
                Else
                    row.Cells.Add(column.Key, newValue)
                End If
                count += 1
            Next

            Return count
        End Function

        ''' <summary>
        ''' Встановлення коректного значення одного типу для даного стовбця в блоці рядків
        ''' </summary>
        Public Function SetBooleanValueForRows(column As ColumnBase, newValue As Boolean?, rows As IEnumerable(Of Row)) As Integer

            ' Same validation and counting as the string setter, but the column must be a Boolean
            ' column.
            If column Is Nothing Then Throw New ArgumentNullException("column", "Column cannot be Nothing")
            If column.ColumnType <> Columns.ColumnType.Boolean Then Throw New ArgumentNullException("column", $"Column type must be {Columns.ColumnType.Boolean.ToString()}")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", $"Column aggregation must be {AggregationType.Single.ToString()}")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "Rows cannot be Nothing")
            If (column.Table.Key <> m_parentTable.Key) Then Return -1

            Dim count = 0

            For Each row In rows
                If row.Table.Key <> m_parentTable.Key Then Throw New ArgumentException("Not my row")

                ' A Nothing nullable clears the cell rather than storing a value.
                If newValue Is Nothing Then
                    row.Cells.Remove(column.Key)
                Else
                    ' Value unwraps the nullable so a plain Boolean is stored.
                    row.Cells.Add(column.Key, newValue.Value)
                End If
                count += 1
            Next

            Return count
        End Function

        ''' <summary>
        ''' Встановлення коректного значення одного типу для даного стовбця в блоці рядків
        ''' </summary>
        Public Function SetDoubleValueForRows(column As ColumnBase, newValue As Double?, rows As IEnumerable(Of Row)) As Integer

            ' Same pattern for Double columns with Single aggregation; Nothing clears and any
            ' other value is written to every row.
            If column Is Nothing Then Throw New ArgumentNullException("column", "Column cannot be Nothing")
            If column.ColumnType <> Columns.ColumnType.Double Then Throw New ArgumentNullException("column", $"Column type must be {Columns.ColumnType.Double.ToString()}")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", $"Column aggregation must be {AggregationType.Single.ToString()}")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "Rows cannot be Nothing")
            If (column.Table.Key <> m_parentTable.Key) Then Return -1

            Dim count = 0

            For Each row In rows
                If row.Table.Key <> m_parentTable.Key Then Throw New ArgumentException("Not my row")

                If newValue Is Nothing Then
                    row.Cells.Remove(column.Key)
                Else
                    ' The unwrapped Double is stored as is, including zero.
                    row.Cells.Add(column.Key, newValue.Value)
                End If
                count += 1
            Next

            Return count
        End Function

        ''' <summary>
        ''' Встановлення коректного значення одного типу для даного стовбця в блоці рядків
        ''' </summary>
        Public Function SetIntegerValueForRows(column As ColumnBase, newValue As Integer?, rows As IEnumerable(Of Row)) As Integer

            ' Same pattern for Integer columns with Single aggregation.
            If column Is Nothing Then Throw New ArgumentNullException("column", "Column cannot be Nothing")
            If column.ColumnType <> Columns.ColumnType.Integer Then Throw New ArgumentNullException("column", $"Column type must be {Columns.ColumnType.Integer.ToString()}")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", $"Column aggregation must be {AggregationType.Single.ToString()}")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "Rows cannot be Nothing")
            If (column.Table.Key <> m_parentTable.Key) Then Return -1

            Dim count = 0

            For Each row In rows
                If row.Table.Key <> m_parentTable.Key Then Throw New ArgumentException("Not my row")

                If newValue Is Nothing Then
                    row.Cells.Remove(column.Key)
                Else
                    ' The unwrapped Integer is stored; zero is written as a value, not treated as
                    ' clearing.
                    row.Cells.Add(column.Key, newValue.Value)
                End If
                count += 1
            Next

            Return count
        End Function

        ''' <summary>
        ''' Встановлення коректного значення одного типу для даного стовбця в блоці рядків
        ''' </summary>
        Public Function SetMeasureValueForRows(column As ColumnBase, newValue As MeasureValue, rows As IEnumerable(Of Row)) As Integer

            ' Same pattern for MeasureValue columns; the value is an object, so Nothing is tested
            ' by reference.
            If column Is Nothing Then Throw New ArgumentNullException("column", "Column cannot be Nothing")
            If column.ColumnType <> Columns.ColumnType.MeasureValue Then Throw New ArgumentNullException("column", $"Column type must be {Columns.ColumnType.MeasureValue.ToString()}")
            If column.AggregationType <> AggregationType.Single Then Throw New ArgumentNullException("column", $"Column aggregation must be {AggregationType.Single.ToString()}")
            If rows Is Nothing Then Throw New ArgumentNullException("rows", "Rows cannot be Nothing")
            If (column.Table.Key <> m_parentTable.Key) Then Return -1

            Dim count = 0

            For Each row In rows
                If row.Table.Key <> m_parentTable.Key Then Throw New ArgumentException("Not my row")

                If newValue Is Nothing Then
                    row.Cells.Remove(column.Key)
                Else
                    ' The same MeasureValue instance is passed to Add for every row.
                    row.Cells.Add(column.Key, newValue)
                End If
                count += 1
            Next

            Return count
        End Function

    End Class
End Namespace
