Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView
''' <summary>
''' Indexes one string column by value-table index. The in-scope lookup is built from the column's
''' cells; the filtered-in lookup is always derived from the in-scope lookup, so a row outside the
''' scope never counts as filtered in. Rows whose cell is unavailable or null are kept in separate
''' row-key sets, not in the lookups.
''' </summary>
Public NotInheritable Class ColumnViewStringIndex
    Inherits ColumnViewIndexBase

#Region "Variable declarations"
    ' The rows (key) where a certain value (list of strings) is present.
    Private _inScopeValueRowLookup As SortedValueLookupList(Of Integer)
    Private _filteredInValuesRowLookup As New SortedValueLookupList(Of Integer)
    Private _valueTable As Global.StringValueTables.StringValueTable
#End Region ' Variable declarations

#Region "Constructors"

    ''' <summary>
    ''' The main index of a string column view, with a value table of its own.
    ''' </summary>
    Friend Sub New(parent As ColumnView)
        MyBase.New(parent)
        _valueTable = New Global.StringValueTables.StringValueTable()
    End Sub

    ''' <summary>
    ''' A sub index over some rows of the main index; it resolves values through the main index's table.
    ''' </summary>
    Friend Sub New(parentIndex As ColumnViewStringIndex, rows As IEnumerable(Of RowView))
        MyBase.New(parentIndex, rows)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets whether the column has in scope values.
    ''' </summary>
    ''' <value>True if the column has in scope values, otherwise false.</value>
    Public Overrides ReadOnly Property HasInScopeValues As Boolean
        Get
            ' Rows holding only null values leave the lookup empty, so this returns False even
            ' when there are in-scope rows.
            LoadIfNeeded()
            Return InScopeValueRowLookup.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the lookup of the in scope rows per value.
    ''' </summary>
    Private ReadOnly Property InScopeValueRowLookup As SortedValueLookupList(Of Integer)
        Get
            Return _inScopeValueRowLookup
        End Get
    End Property

    ''' <summary>
    ''' Gets the lookup of the filtered in rows per value.
    ''' </summary>
    Private ReadOnly Property FilteredInValuesRowLookup As SortedValueLookupList(Of Integer)
        Get
            Return _filteredInValuesRowLookup
        End Get
    End Property

    ''' <summary>
    ''' Gets the table of string values. A sub index uses the table of its parent index.
    ''' </summary>
    Private ReadOnly Property ValueTable As Global.StringValueTables.StringValueTable
        Get
            Dim result As Global.StringValueTables.StringValueTable

            ' A sub index resolves values through its parent's table, so the value indexes held in
            ' both indexes point into the same table.
            If IsSubIndex Then
                result = CType(ParentIndex, ColumnViewStringIndex).ValueTable
            Else
                result = _valueTable
            End If

            Return result
        End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Returns the first in scope value.
    ''' </summary>
    ''' <returns>The first in scope value.</returns>
    ''' <remarks>Be aware that this method returns an empty string if there is no in scope value.
    ''' Use <see cref="HasInScopeValues"/> first to check whether there is an in scope value.</remarks>
    Public Function GetFirstInScopeValue() As String
        Dim result As String

        LoadIfNeeded()

        Dim index As Integer? = InScopeValueRowLookup.Value
        If index.HasValue Then
            result = ValueTable.GetValue(index.Value).Value
        Else
            result = String.Empty
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns a list of all in scope values.
    ''' </summary>
    ''' <returns>The list of all in scope values.</returns>
    Public Function GetInScopeValues() As ReadOnlyCollection(Of String)
        LoadIfNeeded()
        Return GetStringValues(InScopeValueRowLookup.GetAvailableValues()).AsReadOnly()
    End Function

    ''' <summary>
    ''' Gets the row references where a certain string value is present.
    ''' </summary>
    ''' <param name="value">The string to look for.</param>
    ''' <returns>The row keys (references) where the value is present. It returns empty if the value is not present.</returns>
    Public Function GetInScopeRowReferencesForValue(value As String) As ReferenceValueList

        Dim result As ReferenceValueList

        LoadIfNeeded()

        ' GetIndexForValue returns -1 for a string not in the value table; that case gives an
        ' empty list instead of a lookup call.
        Dim valueIndex As Integer = ValueTable.GetIndex(value)

        If valueIndex <> -1 Then
            Dim rows As List(Of Integer) = InScopeValueRowLookup.GetReferences(valueIndex)
            ' The row list is passed with its own count as the number of references.
            result = New ReferenceValueList(ParentColumnView.TableKeyValue, rows, rows.Count)
        Else
            result = New ReferenceValueList()
        End If

        Return result

    End Function

    ''' <summary>
    ''' Gets all in scope rows where a certain string value is present.
    ''' </summary>
    ''' <param name="value">The string to look for.</param>
    ''' <returns>The rows where the value is present. It returns empty if the value is not present.</returns>
    Public Function GetInScopeRowsForValue(value As String) As RowViewCollection
        Return New RowViewCollection(GetInScopeRowReferencesForValue(value), ParentColumnView.Table.ModelView)
    End Function

    ''' <summary>
    ''' Returns if the given row contains an in scope value.
    ''' </summary>
    ''' <param name="rowKeyValue">The row key value to look for.</param>
    ''' <returns>True if the row contains an in scope value, otherwise false.</returns>
    Protected Friend Overrides Function IsInScopeValueRow(rowKeyValue As Integer) As Boolean
        ' Reads the field directly without LoadIfNeeded, so the answer reflects the last build.
        Return _inScopeValueRowLookup.Contains(rowKeyValue)
    End Function

    ''' <summary>
    ''' Gets whether the column has filtered in values.
    ''' </summary>
    ''' <value>True if the column has filtered in values, otherwise false.</value>
    Public Overrides ReadOnly Property HasFilteredInValues As Boolean
        Get
            ' Rebuilds the filtered-in lookup first if it was marked dirty.
            ResolveFilteredInIfNeeded()
            Return FilteredInValuesRowLookup.HasValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the first filtered in value.
    ''' </summary>
    ''' <returns>The first filtered in value.</returns>
    ''' <remarks>Be aware that this method returns an empty string if there is no filtered in value.
    ''' Use <see cref="HasFilteredInValues"/> first to check whether there is a filtered in value.</remarks>
    Public Function GetFirstFilteredInValue() As String
        Dim result As String

        ResolveFilteredInIfNeeded()

        Dim index As Integer? = FilteredInValuesRowLookup.Value
        If index.HasValue Then
            result = ValueTable.GetValue(index.Value).Value
        Else
            result = String.Empty
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns a list of all filtered in values.
    ''' </summary>
    ''' <returns>The list of all filtered in values.</returns>
    Public Function GetFilteredInValues() As ReadOnlyCollection(Of String)
        ResolveFilteredInIfNeeded()
        Return GetStringValues(FilteredInValuesRowLookup.GetAvailableValues()).AsReadOnly()
    End Function

    ''' <summary>
    ''' Get the number of filtered-in rows where a specific value is present.
    ''' </summary>
    ''' <param name="value">The value to look for.</param>
    ''' <returns>The number of rows that contain the specified value.</returns>
    Public Function GetFilteredInRowCountForValue(value As String) As Integer

        Dim result As Integer

        ResolveFilteredInIfNeeded()

        ' A string absent from the value table gives a count of 0 without touching the lookup.
        Dim valueIndex As Integer = ValueTable.GetIndex(value)

        If valueIndex <> -1 Then
            result = FilteredInValuesRowLookup.GetReferences(valueIndex).Count
        Else
            result = 0
        End If

        Return result

    End Function

    ''' <summary>
    ''' Gets the row references where a certain filtered in string value is present.
    ''' </summary>
    ''' <param name="value">The string to look for.</param>
    ''' <returns>The row keys (references) where the value is present. It returns empty if the value is not present or if the row is not filtered in.</returns>
    Public Function GetFilteredInRowReferencesForValue(value As String) As ReferenceValueList

        Dim result As ReferenceValueList

        ResolveFilteredInIfNeeded()

        Dim valueIndex As Integer = ValueTable.GetIndex(value)

        If valueIndex <> -1 Then
            Dim rows As List(Of Integer) = FilteredInValuesRowLookup.GetReferences(valueIndex)
            result = New ReferenceValueList(ParentColumnView.TableKeyValue, rows, rows.Count)
        Else
            result = New ReferenceValueList()
        End If

        Return result

    End Function

    ''' <summary>
    ''' Gets all filtered in rows where a certain string value is present.
    ''' </summary>
    ''' <param name="value">The string to look for.</param>
    ''' <returns>The rows where the value is present. It returns empty if the value is not present or if the row is not filtered in.</returns>
    Public Function GetFilteredInRowsForValue(value As String) As RowViewCollection
        Return New RowViewCollection(GetFilteredInRowReferencesForValue(value), ParentColumnView.Table.ModelView)
    End Function

    ''' <summary>
    ''' Gets a list of in scope cell values.
    ''' </summary>
    ''' <returns>The in scope cell values.</returns>
    ''' <remarks>When multiple valued cells or doubled values are in scope only one cell value instance is returned or each (multiple) value.
    ''' Null values result in an empty cell value list.
    ''' The amounts of the returned cell values are their combined amounts.</remarks>
    Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of CellValueBase)
        LoadIfNeeded()

        Dim list As New List(Of CellValueBase)

        ' One StringValue per distinct value index, however many rows hold it.
        For Each inScopeValue As String In GetInScopeValues()
            Dim cellValue As New StringValue(inScopeValue)
            list.Add(cellValue)
        Next

        Return list.AsReadOnly
    End Function

    ''' <summary>
    ''' Returns the in scope rows (<see cref="RowView"></see>) for the given value.
    ''' </summary>
    ''' <param name="item">The cell value to look for.</param>
    ''' <returns>The rows for the given value.</returns>
    Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
        If TypeOf item Is StringValue Then
            Return GetInScopeRowsForValue(CType(item, StringValue).Value)
        End If
        Return New RowViewCollection()

    End Function
    ''' <summary>
    ''' Gets a list of cell values with filtered in values only.
    ''' </summary>
    ''' <returns>The filtered in cell values.</returns>
    ''' <remarks>When multiple valued cells or doubled values are filtered in only one cell value instance is returned or each (multiple) value.
    ''' Null values result in an empty cell value list.
    ''' The amounts of the returned cell values are the combined amounts.</remarks>
    Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of CellValueBase)
        ' GetFilteredInValues below also resolves the filtered-in lookup when needed.
        LoadIfNeeded()

        Dim list As New List(Of CellValueBase)

        For Each filteredInValue As String In GetFilteredInValues()
            Dim value As New StringValue(filteredInValue)
            list.Add(value)
        Next

        Return list.AsReadOnly
    End Function

    ''' <summary>
    ''' Gets a list of cell values with filtered in values only caseInsensitive, this function takes into account clones that are different from similear strings.
    ''' </summary>
    ''' <returns>The filtered in cell values.</returns>
    ''' <remarks>When multiple valued cells or doubled values are filtered in only one cell value instance is returned or each (multiple) value.
    ''' Null values result in an empty cell value list.
    ''' The amounts of the returned cell values are the combined amounts.</remarks>
    Public Function GetFilteredInCellValuesCaseInsensitive() As ReadOnlyCollection(Of CellValueBase)
        LoadIfNeeded()
        Dim tempList As ReadOnlyCollection(Of String) = GetFilteredInValues()
        ' Keeps the first spelling met, in the order of GetFilteredInValues. For example,
        ' "Wall","WALL","wall" return only "Wall". Comparison follows the current culture.
        Dim tempSet As HashSet(Of String) = New HashSet(Of String)(tempList.Count, StringComparer.CurrentCultureIgnoreCase)

        Dim list As New List(Of CellValueBase)
        For Each element As String In tempList
            If Not tempSet.Contains(element) Then
                tempSet.Add(element)
                Dim value As New StringValue(element)
                list.Add(value)
            End If
        Next

        Return list.AsReadOnly
    End Function

    ''' <summary>
    ''' Returns the filtered in rows (<see cref="RowView"></see>) for the given value.
    ''' </summary>
    ''' <param name="item">The cell value to look for.</param>
    ''' <returns>The rows for the given value.</returns>
    Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
        If TypeOf item Is StringValue Then
            Return GetFilteredInRowsForValue(CType(item, StringValue).Value)
        End If
        Return New RowViewCollection()
    End Function
    ''' <summary>
    ''' Returns the filtered in rows (<see cref="RowView"></see>) for the given value. This function averages the difference between strings that are clones compared to the actual string representation.
    ''' </summary>
    ''' <param name="item">The cell value to look for.</param>
    ''' <returns>The rows for the given value.</returns>
    Public Function GetFilteredInRowsForCellValueCaseInsensitive(item As CellValueBase) As RowViewCollection
        Dim rowCollection As RowViewCollection
        rowCollection = New RowViewCollection()
        If TypeOf item Is StringValue Then
            LoadIfNeeded()
            ResolveFilteredInIfNeeded()
            Dim stringToFind As String = CType(item, StringValue).Value
            Dim tempString As String
            ' Every distinct stored spelling that equals the searched string ignoring case adds
            ' its rows. For example, searching "door" gathers the rows of both "Door" and "DOOR".
            For Each index As Integer In _filteredInValuesRowLookup.GetAvailableValues()
                ' -1 is the not-found index and has no string to compare.
                If index <> -1 Then
                    tempString = ValueTable.GetText(index)
                    If stringToFind.Equals(tempString, StringComparison.CurrentCultureIgnoreCase) Then
                        rowCollection.Merge(GetFilteredInRowsForValue(tempString))
                    End If
                End If
            Next
        End If
        Return rowCollection
    End Function

#End Region

#Region "Support methods"

    ''' <summary>
    ''' Converts a list of value indexes into the list of their string values.
    ''' </summary>
    ''' <param name="valueIndexes">The value indexes.</param>
    ''' <returns>The string values.</returns>
    Private Function GetStringValues(valueIndexes As List(Of Integer)) As List(Of String)
        Dim result As New List(Of String)

        For Each valueIndex As Integer In valueIndexes
            result.Add(ValueTable.GetValue(valueIndex).Value)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Recreates the index containing only in scope values added.
    ''' </summary>
    Friend Overrides Sub LazyLoad()
        Dim inScopeRows As TableViewInScopeRowCollection

        ' FilteredInRowCount is reset as well because the filtered-in lookup depends on the
        ' in-scope lookup rebuilt here.
        InScopeRowCount = 0
        FilteredInRowCount = 0
        _inScopeValueRowLookup = New SortedValueLookupList(Of Integer)()
        InScopeItems = New RowKeyValueList()

        If IsSubIndex Then
            inScopeRows = ParentColumnView.Table.InScopeRows
            Dim cell As Cell
            Dim superRemoveRows As New List(Of Integer)
            ' A sub index walks only its own row keys. Keys no longer in scope are collected and
            ' removed after the loop, because the loop enumerates SubIndexRows.
            For Each rowKey As Integer In Me.SubIndexRows
                Dim row As RowView = Nothing
                If inScopeRows.TryGetRow(rowKey, row) Then
                    cell = row.Cells(ParentColumnView.Key)
                    InScopeRowCheck(cell)
                Else
                    superRemoveRows.Add(rowKey)
                End If
            Next
            For Each superRemoveRow As Integer In superRemoveRows
                Me.SubIndexRows.Remove(superRemoveRow)
            Next
        Else
            For Each cell As Cell In ParentColumnView.InScopeCells()
                InScopeRowCheck(cell)
            Next
        End If

        ' Status is set only after every in-scope row has been counted.
        CheckInScopeStatus()

        ' The index is marked loaded and clean first, then filtered-in is marked dirty, so the
        ' next filtered-in access rebuilds from the new in-scope lookup.
        Loaded = True
        SetInScopeClean()
        SetFilteredInDirty()
    End Sub

    ''' <summary>
    ''' Every cell passed in counts as one in-scope row. An available cell is expected to hold a
    ''' StringValue; a cell that is unavailable or holds the table's null index goes to the null
    ''' set.
    ''' </summary>
    Private Sub InScopeRowCheck(ByVal cell As Cell)
        Dim rowIndex As Integer
        InScopeRowCount += 1

        If cell.Status = CellStatus.Available Then
            ' The value table gives each distinct text its index (the empty text its null index).
            rowIndex = ValueTable.Register(cell, CType(cell.Value, StringValue).Value).Index
            If rowIndex <> ValueTable.EmptyValueIndex Then
                InScopeValueRowLookup.AddReference(rowIndex, cell.Row.KeyValue)
            Else
                InScopeItems.Add(cell.Row.KeyValue)
            End If
        Else
            InScopeItems.Add(cell.Row.KeyValue)
        End If
    End Sub
    ''' <summary>
    ''' Sets the in scope status according the present values.
    ''' </summary>
    Private Sub CheckInScopeStatus()
        ' Null rows prevent SingleValue and UniqueValues. For example, rows "A","A","A" give
        ' SingleValue, but "A","A",null gives MultipleValues. Only null rows gives NoValues, and
        ' no rows gives NoRows.
        If InScopeRowCount = 0 Then
            SetInScopeStatus(ValueStatus.NoRows)
        ElseIf InScopeValueRowLookup.HasValue Then
            If Not (InScopeItems.Count > 0) AndAlso InScopeValueRowLookup.ValueStatus = ValueStatus.SingleValue Then
                SetInScopeStatus(ValueStatus.SingleValue)
            ElseIf Not (InScopeItems.Count > 0) AndAlso InScopeValueRowLookup.ValueStatus = ValueStatus.UniqueValues Then
                SetInScopeStatus(ValueStatus.UniqueValues)
            Else
                SetInScopeStatus(ValueStatus.MultipleValues)
            End If
        Else
            SetInScopeStatus(ValueStatus.NoValues)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the filtered in values list of strings.
    ''' </summary>
    Protected Friend Overrides Sub ResolveFilteredInValues()
        Dim rows As TableViewFilteredInRowCollection

        ' FilteredInRowCount counts both null rows and valued rows that pass the filter. For
        ' example, 4 in-scope rows of which 1 null and 2 valued rows pass the filter gives 3.
        FilteredInRowCount = 0
        _filteredInValuesRowLookup = New SortedValueLookupList(Of Integer)()
        FilteredInItems = New RowKeyValueList()

        rows = ParentColumnView.Table.FilteredInRows

        ' Add the in scope rows without a value that are filtered in.
        For Each nullValueRow As Integer In InScopeItems.GetIndex()
            If rows.Contains(nullValueRow) Then
                FilteredInItems.Add(nullValueRow)
                FilteredInRowCount += 1
            End If
        Next

        ' Add the in scope rows with a value that are filtered in.
        For Each value As KeyValuePair(Of Integer, Integer) In InScopeValueRowLookup.GetValues()
            If rows.Contains(value.Key) Then
                FilteredInValuesRowLookup.AddReference(value.Value, value.Key)
                FilteredInRowCount += 1
            End If

        Next

        CheckFilteredInStatus()

        SetFilteredInClean()
    End Sub

    ''' <summary>
    ''' Sets the value list filtered in status according the present values.
    ''' </summary>
    Private Sub CheckFilteredInStatus()
        ' Same rules as CheckInScopeStatus, applied to the filtered-in rows.
        If FilteredInRowCount = 0 Then
            SetFilteredInStatus(ValueStatus.NoRows)
            Return
        ElseIf FilteredInValuesRowLookup.HasValue Then
            If Not (FilteredInItems.Count > 0) AndAlso FilteredInValuesRowLookup.ValueStatus = ValueStatus.SingleValue Then
                SetFilteredInStatus(ValueStatus.SingleValue)
            ElseIf Not (FilteredInItems.Count > 0) AndAlso FilteredInValuesRowLookup.ValueStatus = ValueStatus.UniqueValues Then
                SetFilteredInStatus(ValueStatus.UniqueValues)
            Else
                SetFilteredInStatus(ValueStatus.MultipleValues)
            End If
        Else
            SetFilteredInStatus(ValueStatus.NoValues)
        End If
    End Sub

    ''' <summary>
    ''' Updates the index lists of in scope values and filtered in values because of a change caused by an updated cell value. It doesn't take into account this value is modified in other columns of the same row.
    ''' </summary>
    ''' <param name="e">The cell value update event arguments.</param>
    Friend Overrides Sub HandleRowCellValueChange(e As CellValueChangeEventArgs)

        Dim inScopeValueIndex As Integer
        Dim oldStat As Boolean
        Dim filteredIn As Boolean

        ' A sub index ignores updates to rows outside its own row set.
        If IsSubIndex Then
            If Not SubIndexRows.Contains(e.RowKey.Value) Then
                Return
            End If
        End If

        ' An index that still needs loading is rebuilt in full, which already includes this
        ' change, so no incremental update follows.
        If NeedsToBeLoaded Then
            LazyLoad()
            Return
        End If

        ' Filtered-in membership must be read before the old value is removed below. Once the old
        ' value is removed, the row is in neither filtered structure and would be treated as not
        ' filtered in.
        filteredIn = FilteredInValuesRowLookup.Contains(e.RowKey.Value) OrElse FilteredInItems.Contains(e.RowKey.Value)

        Dim statusBeforeUpdate As ValueStatus = InScopeStatus

        oldStat = InScopeValueRowLookup.Contains(e.RowKey.Value)

        Dim newStat As Boolean = (e.NewStatus = CellStatus.Available) AndAlso Not String.IsNullOrEmpty(CType(e.NewValue, StringValue).Value)

        ' Remove the old value of the row.
        If oldStat Then
            InScopeValueRowLookup.RemoveReference(e.RowKey.Value)
            If filteredIn Then
                FilteredInValuesRowLookup.RemoveReference(e.RowKey.Value)
            End If
        Else
            InScopeItems.Remove(e.RowKey.Value)
            If filteredIn Then
                FilteredInItems.Remove(e.RowKey.Value)
            End If
        End If

        ' Add the new value of the row.
        Dim changedRow As RowView = Nothing
        If newStat AndAlso ParentColumnView.Table.InScopeRows.TryGetRow(e.RowKey.Value, changedRow) Then
            inScopeValueIndex = ValueTable.Register(changedRow.Cells(ParentColumnView.Key), CType(e.NewValue, StringValue).Value).Index
            InScopeValueRowLookup.AddReference(inScopeValueIndex, e.RowKey.Value)
            If filteredIn Then
                FilteredInValuesRowLookup.AddReference(inScopeValueIndex, e.RowKey.Value)
            End If
        Else
            InScopeItems.Add(e.RowKey.Value)
            If filteredIn Then
                FilteredInItems.Add(e.RowKey.Value)
            End If
        End If

        CheckInScopeStatus()

        ' Filtered-in status is rechecked only when the filtered structures were changed.
        If filteredIn Then
            CheckFilteredInStatus()
        End If

    End Sub

    ''' <summary>
    ''' Only the two value lookups are changed here; the null-row sets, row counts and statuses are
    ''' left as they are.
    ''' </summary>
    Friend Overrides Sub CellValueInScopeStatusChanged(ByVal rowKeyValue As Integer)
        InScopeValueRowLookup.RemoveReference(rowKeyValue)
        FilteredInValuesRowLookup.RemoveReference(rowKeyValue)
    End Sub

    ''' <summary>
    ''' Releases the resources of the index.
    ''' </summary>
    Friend Overrides Sub SetDisposed()

        ' After this the lookups are Nothing, so the index must not be queried again.
        _inScopeValueRowLookup = Nothing
        _filteredInValuesRowLookup = Nothing
        _valueTable = Nothing

        DisposeBase()

    End Sub

#End Region

End Class
End Namespace
