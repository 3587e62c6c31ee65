Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Indexes

Namespace DataModelView
    ''' <summary>
    ''' Used to (re)retrieve a group of rows according to the value of a string cell value in a specific cell. For each value in the column, the index keeps the KeyValues of the rows that hold it.
    '''  As a result, one can retrieve the group of relevant row's KeyValues by asking the index for the relevant value.
    ''' </summary>
    Public NotInheritable Class ColumnViewStringIndex
        Inherits ColumnViewIndexBase

#Region "Private variables"
        '' Index definition variables And elements
        Private tcIndex As TcIndex(Of Integer)
        ''' <summary>
        ''' This holds the subset of the in-scope rows that are currently filtered in. It is rebuilt
        ''' by ResolveFilteredInValues.
        ''' </summary>
        Private tcSlaveIndex As TcIndex(Of Integer)
        ''' <summary>
        ''' This is read only through StringValues, which ignores it for a sub-index.
        ''' </summary>
        Private uniqueStrings As UniqueStringCollection

        Private ReadOnly Property InScopeIndex As TcIndex(Of Integer)
            Get
                Return tcIndex
            End Get
        End Property

        Private ReadOnly Property FilteredInIndex As TcIndex(Of Integer)
            Get
                Return tcSlaveIndex
            End Get
        End Property

        '' A sub-index shares the string values of its parent index
        Private ReadOnly Property StringValues As UniqueStringCollection
            Get
                If Me.IsSubIndex Then
                    ' The parent must be a ColumnViewStringIndex, otherwise DirectCast throws. A
                    ' sub-index never uses its own uniqueStrings.
                    Return DirectCast(Me.ParentIndex, ColumnViewStringIndex).StringValues
                End If
                Return uniqueStrings
            End Get
        End Property
#End Region
#Region "Public Interface"
#Region "Format Independent"
        ''' <summary>
        ''' This read only property tells the calling party if there are any rows with a non-empty value for this column view.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property HasInScopeValues As Boolean
            Get
                Me.LoadIfNeeded()
                ' Only rows holding a value count here. Rows without a value are kept in
                ' InScopeEmptyRowKeys and are not seen by this index.
                Return Me.InScopeIndex.Has()
            End Get
        End Property

#Region "Selected"
        ''' <summary>
        ''' Returns the first string value. (in case one needs only one value)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFirstInScopeValue() As String
            Dim keyValue As Integer?
            Me.LoadIfNeeded()
            keyValue = Me.InScopeIndex.GetFirstItem()
            ' String.Empty is returned when no row in scope holds a value.
            If Not keyValue.HasValue Then Return String.Empty
            Return Me.StringValues.GetValueByKey(keyValue.Value).Value
        End Function
#End Region

#Region "All"

        ''' <summary>
        ''' Returns a ReadOnlyCollection(Of String) with all unique (non-empty) values in the index.
        ''' </summary>
        ''' <value>A ReadOnlyCollection(Of String) with all unique (non-empty) values in the index.</value>
        Public Function GetInScopeValues() As ReadOnlyCollection(Of String)
            Me.LoadIfNeeded()
            ' One string is returned for each distinct value key in the index, in the order the
            ' index lists them.
            Dim values As List(Of String) = Me.GetStringsForKeys(Me.InScopeIndex.ToList())
            Return values.AsReadOnly
        End Function

        Public Function GetInScopeRowReferencesForValue(value As String) As ReferenceValueList
            Dim rows As List(Of Integer)
            Dim valueKeyValue As Integer
            Me.LoadIfNeeded()
            valueKeyValue = Me.StringValues.GetKeyByValue(value)
            ' A key of -1 means the value is not in the string collection. An empty list is
            ' returned instead of an index lookup.
            If valueKeyValue = -1 Then Return New ReferenceValueList

            '' Retrieve rows of same value from index
            rows = Me.InScopeIndex.Items(valueKeyValue)

            Return New ReferenceValueList(ParentColumnView.Table.SimulatedRowCount, rows, rows.Count)
        End Function

        ''' <summary>
        ''' Returns RowView objects of rows that have the same value in this column as the the supplied value parameter.
        ''' </summary>
        ''' <param name="value">A string value that is used to find row references in the index</param>
        ''' <returns>A RowViewCollection object with RowView elements that have the same string value in this column as the the supplied value</returns>
        ''' <remarks></remarks>
        Public Function GetInScopeRowsForValue(value As String) As RowViewCollection
            Return New RowViewCollection(GetInScopeRowReferencesForValue(value),
                                         ParentColumnView.Table.ModelView)
        End Function
#End Region

        ''' <summary>
        ''' Tells if the row with the supplied KeyValue holds a value in this index.
        ''' </summary>
        Protected Friend Overrides Function IsInScopeValueRow(rowKeyValue As Integer) As Boolean
            Return tcIndex.ContainsRow(rowKeyValue)
        End Function

#End Region
#Region "FilteredIn"
        ''' <summary>
        ''' This read only public property applies to both data formats. It tells if there are any rows with string values that are both referenced by the master index (in scope) and are currently referenced by the slave index (filtered in).
        ''' </summary>
        ''' <value>True if filtered in rows have a string value</value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property HasFilteredInValues As Boolean
            Get
                Me.ResolveFilteredInIfNeeded()
                ' Only filtered-in rows holding a value count here. Filtered-in rows without a
                ' value are kept in FilteredInEmptyRowKeys.
                Return Me.FilteredInIndex.Has()
            End Get
        End Property

#Region "Selected"

        ''' <summary>
        ''' Returns the first filtered-in value. (in case one needs only one value)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFirstFilteredInValue() As String
            Dim keyValue As Integer?
            Me.ResolveFilteredInIfNeeded()
            keyValue = Me.FilteredInIndex.GetFirstItem()
            ' String.Empty is returned when no filtered-in row holds a value.
            If Not keyValue.HasValue Then Return String.Empty
            Return Me.StringValues.GetValueByKey(keyValue.Value).Value
        End Function

#End Region

#Region "All"

        ''' <summary>
        ''' Returns a ReadOnlyCollection(Of String) with all unique (non-empty) values that are currently in filter scope.
        ''' </summary>
        ''' <value>A ReadOnlyCollection(Of String) with all unique filtered-in (non-empty) values in the index.</value>
        Public Function GetFilteredInValues() As ReadOnlyCollection(Of String)
            Me.ResolveFilteredInIfNeeded()
            Dim values As List(Of String) = Me.GetStringsForKeys(Me.FilteredInIndex.ToList())
            Return values.AsReadOnly
        End Function


        ''' <summary>
        ''' Returns the number of rows that have the same value in this column as supplied, and are part of the current filter scope
        ''' </summary>
        ''' <param name="value">A string value that is used to find row references in the index</param>
        ''' <returns>An integer that represent the number of rows that have the same string value in this column as the the supplied value, and are part of the current filter scope </returns>
        ''' <remarks></remarks>
        Public Function GetFilteredInRowCountForValue(value As String) As Integer
            Dim valueKeyvalue As Integer
            Me.ResolveFilteredInIfNeeded()
            valueKeyvalue = Me.StringValues.GetKeyByValue(value)
            ' A value that is not in the string collection has no filtered-in rows, so 0 is
            ' returned.
            If valueKeyvalue <> -1 Then
                Return Me.FilteredInIndex.GetCount(valueKeyvalue)
            Else

                Return 0
            End If
        End Function
        Public Function GetFilteredInRowReferencesForValue(value As String) As ReferenceValueList
            Dim FilteredInRowKeyValues As List(Of Integer)
            Dim valueKeyValue As Integer
            Me.ResolveFilteredInIfNeeded()
            valueKeyValue = Me.StringValues.GetKeyByValue(value)

            '' If the passed value is empty or can not be found in the index,
            '' It can not have any rows used to populate displayed objects
            If valueKeyValue = -1 Then Return New ReferenceValueList

            ''Retrieve row's keyvalues of same value from index
            FilteredInRowKeyValues = Me.FilteredInIndex.Items(valueKeyValue)

            Return New ReferenceValueList(ParentColumnView.Table.SimulatedRowCount, FilteredInRowKeyValues, FilteredInRowKeyValues.Count)

        End Function
        ''' <summary>
        ''' Returns RowView objects of rows that have the same value in this column as supplied by the value parameter, in the current filter scope
        ''' </summary>
        ''' <param name="value">A string value that is used to find row references in the index</param>
        ''' <returns>A RowViewCollection object with RowView elements that have the same string value in this column as the the supplied value, and are part of the current filter scope</returns>
        ''' <remarks></remarks>
        Public Function GetFilteredInRowsForValue(value As String) As RowViewCollection
            Return New RowViewCollection(GetFilteredInRowReferencesForValue(value), ParentColumnView.Table.ModelView)
        End Function

#End Region

#End Region
#Region "Cell Values"

#Region "Format Independent"

#Region "All"

        ''' <summary>
        ''' Returns a ReadOnlyCollection(Of CellValueBase) with all unique (non-empty) values in the index, wrapped as CellValueBase objects.
        ''' </summary>
        ''' <value>A ReadOnlyCollection(Of CellValueBase) with all unique (non-empty) values in the index.</value>
        Public Overrides Function GetInScopeCellValues() As ReadOnlyCollection(Of CellValueBase)
            Me.LoadIfNeeded()
            Dim cellValue As StringValue
            Dim values As New List(Of CellValueBase)
            For Each value As String In Me.GetInScopeValues
                cellValue = New StringValue(value)
                values.Add(cellValue)
            Next
            Return values.AsReadOnly
        End Function

        ''' <summary>
        ''' Returns RowView objects of rows that have the same value in this column as the the supplied item parameter
        ''' </summary>
        ''' <param name="item">A CellValueBase object that is used to find row references in the index</param>
        ''' <returns>A RowViewCollection object with RowView elements that have the same string value in this column as the the supplied value</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetInScopeRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' An item that is not a StringValue cannot match this index, so an empty collection is
            ' returned rather than an exception.
            If Not TypeOf item Is StringValue Then Return New RowViewCollection
            Return Me.GetInScopeRowsForValue(DirectCast(item, StringValue).Value)
        End Function
#End Region

#End Region

#Region "FilteredIn"

#Region "All"
        ''' <summary>
        ''' Returns a ReadOnlyCollection(Of CellValueBase) with all unique (non-empty) filtered-in values in the index, wrapped as CellValueBase objects.
        ''' </summary>
        ''' <value>A ReadOnlyCollection(Of CellValueBase) with all unique filtered-in (non-empty) values in the index.</value>
        Public Overrides Function GetFilteredInCellValues() As ReadOnlyCollection(Of CellValueBase)
            ' GetFilteredInValues resolves the filtered-in index itself. This call only ensures
            ' the in-scope index it is built from is loaded first.
            Me.LoadIfNeeded()
            Dim cellValue As StringValue
            Dim values As New List(Of CellValueBase)
            For Each value As String In Me.GetFilteredInValues
                cellValue = New StringValue(value)
                values.Add(cellValue)
            Next
            Return values.AsReadOnly

        End Function
        ''' <summary>
        ''' Returns RowView objects of rows that have the same value in this column as supplied by the item parameter, in the current filter scope
        ''' </summary>
        ''' <param name="item">A CellValueBase object that is used to find row references in the index</param>
        ''' <returns>A RowViewCollection object with RowView elements that have the same value in this column as the the supplied item, and are part of the current filter scope</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetFilteredInRowsForCellValue(item As CellValueBase) As RowViewCollection
            ' An item that is not a StringValue cannot match this index, so an empty collection is
            ' returned.
            If Not TypeOf item Is StringValue Then Return New RowViewCollection
            Return Me.GetFilteredInRowsForValue(DirectCast(item, StringValue).Value)
        End Function
#End Region

#End Region

#End Region

#End Region
#Region "Internals"
#Region "Selected"
        ''' <summary>
        ''' Returns the string values that belong to the supplied value keys.
        ''' </summary>
        Private Function GetStringsForKeys(items As List(Of Integer)) As List(Of String)
            Dim values As New List(Of String)
            For Each keyValue As Integer In items
                values.Add(Me.StringValues.GetValueByKey(keyValue).Value)
            Next
            Return values
        End Function

        ''' <summary>
        ''' Indexes a cell. Cells without an available value, or with a value that is not in the string collection, are kept as rows without a value.
        ''' </summary>
        ''' <param name="c">The Cell object (to be) indexed.</param>
        ''' <remarks></remarks>
        Private Sub UpdateInScopeIndex(c As Cell)
            Dim keyValue As Integer
            ' Every indexed cell is counted, whether or not it holds a value, so that NoRows can
            ' be told apart from NoValues.
            Me.InScopeRowCount += 1
            If c.Status = CellStatus.Available Then
                '' Get KeyValue of this cells' value
                keyValue = DirectCast(c.Value, StringValue).Index
                ' A value whose Index equals StringValues.Count is not put in the index. Such a
                ' row is counted as a row without a value, the same as a cell whose status is not
                ' Available.
                If keyValue <> Me.StringValues.Count Then
                    Me.InScopeIndex.SetItem(keyValue, c.Row.KeyValue)                 ' In scope index
                Else
                    Me.InScopeEmptyRowKeys.Add(c.Row.KeyValue)
                End If
            Else
                Me.InScopeEmptyRowKeys.Add(c.Row.KeyValue)
            End If
        End Sub

        ''' <summary>
        ''' The checks run in order. No rows at all gives NoRows, and rows with no values give
        ''' NoValues. SingleValue and UniqueValues are kept only when no row lacks a value. For
        ''' example, three rows holding "A", "A" and no value give MultipleValues, even though the
        ''' index alone reports SingleValue.
        ''' </summary>
        Private Sub ResolveInScopeValues()                                 ' tcIndex
            '' Resolve Status
            If Me.InScopeRowCount = 0 Then
                Me.SetInScopeStatus(ValueStatus.NoRows)
            ElseIf Not Me.InScopeIndex.Has() Then
                '' There are NO string values in the column (or sub-index)
                Me.SetInScopeStatus(ValueStatus.NoValues)
            ElseIf Not Me.InScopeEmptyRowKeys.HasItems() AndAlso Me.InScopeIndex.GetStatus() = ValueStatus.SingleValue Then
                Me.SetInScopeStatus(ValueStatus.SingleValue)
            ElseIf Not Me.InScopeEmptyRowKeys.HasItems() AndAlso Me.InScopeIndex.GetStatus() = ValueStatus.UniqueValues Then
                Me.SetInScopeStatus(ValueStatus.UniqueValues)
            Else
                '' There are multiple values in the column (or sub-index)
                Me.SetInScopeStatus(ValueStatus.MultipleValues)
            End If
        End Sub
        ''' <summary>
        ''' Creates new instances for indexing parameters.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overrides Sub Load()
            '' Clear counts
            Me.InScopeRowCount = 0
            Me.FilteredInRowCount = 0

            Me.tcIndex = New TcIndex(Of Integer)
            Me.InScopeEmptyRowKeys = New RowKeySet

            If Me.IsSubIndex Then
                '' Index all row values from SubIndexRows
                Dim row As RowView
                Dim c As Cell
                ' GetRow returns Nothing for a row key that is no longer in scope. Such keys are
                ' handled in the Else branch below.
                Dim RowsInScope As TableViewInScopeRowCollection = ParentColumnView.Table.InScopeRows
                Dim subIndexRowKeyValues As New List(Of Integer)

                ' Each sub-index row is looked up among the table's in-scope rows. Only rows that
                ' are found get indexed.
                For Each rowKeyValue As Integer In Me.SubIndexRows
                    row = RowsInScope.GetRow(rowKeyValue)

                    If Not row Is Nothing Then
                        c = row(ParentColumnView.Key)
                        Me.UpdateInScopeIndex(c)
                    Else
                        subIndexRowKeyValues.Add(rowKeyValue)
                    End If
                Next

                '' Remove the row references from SubIndexRows that were not found in the rows in scope
                For Each rowKeyValue As Integer In subIndexRowKeyValues
                    Me.SubIndexRows.Remove(rowKeyValue)
                Next
            Else
                '' Index all row values from Rows
                For Each c As Cell In CType(ParentColumnView.InScopeCells, ColumnViewInScopeCellCollection)
                    Me.UpdateInScopeIndex(c)
                Next
            End If

            '' Resolve Values of index
            Me.ResolveInScopeValues()
            ' The filtered-in index is built from the in-scope index, so it is marked dirty after
            ' every load. It is then rebuilt lazily by ResolveFilteredInIfNeeded.
            Me.Loaded = True
            Me.SetInScopeClean()
            Me.SetFilteredInDirty()
        End Sub
#End Region

#End Region
#Region "Filtered In Values"

        Protected Friend Overrides Sub ResolveFilteredInValues()  '' tcSlaveIndex
            Dim filteredInRows As TableViewFilteredInRowCollection

            Me.FilteredInRowCount = 0
            ' The filtered-in sets are rebuilt from scratch, and only from the in-scope sets. A
            ' row that is filtered in but was never indexed in scope is never added here.
            Me.tcSlaveIndex = New TcIndex(Of Integer)
            Me.FilteredInEmptyRowKeys = New RowKeySet
            filteredInRows = Me.ParentColumnView.Table.FilteredInRows

            '' Rows without a value
            For Each rowKeyValue As Integer In Me.InScopeEmptyRowKeys.Keys
                If filteredInRows.Contains(rowKeyValue) Then
                    Me.FilteredInEmptyRowKeys.Add(rowKeyValue)
                    ' FilteredInRowCount counts filtered-in rows both with and without a value,
                    ' just as InScopeRowCount does for rows in scope.
                    Me.FilteredInRowCount += 1
                End If
            Next
            '' Rows with a value
            For Each item As KeyValuePair(Of Integer, Integer) In Me.InScopeIndex.RowValueKeys
                If filteredInRows.Contains(item.Key) Then
                    ' RowValueKeys pairs hold the row key as Key and the value key as Value.
                    ' SetItem takes the value key first.
                    Me.FilteredInIndex.SetItem(item.Value, item.Key)
                    Me.FilteredInRowCount += 1
                End If
            Next
            Me.ResolveStatusFilteredIn()
            Me.SetFilteredInClean()
        End Sub
        ''' <summary>
        ''' This uses the same order of checks as ResolveInScopeValues, applied to the filtered-in
        ''' sets and count.
        ''' </summary>
        Private Sub ResolveStatusFilteredIn()
            '' Resolve Status
            If Me.FilteredInRowCount = 0 Then
                Me.SetFilteredInStatus(ValueStatus.NoRows)
            ElseIf Not Me.FilteredInIndex.Has() Then
                '' There are NO string values IN the column (or subindex)
                Me.SetFilteredInStatus(ValueStatus.NoValues)
            ElseIf Not Me.FilteredInEmptyRowKeys.HasItems() AndAlso Me.FilteredInIndex.GetStatus() = ValueStatus.SingleValue Then
                Me.SetFilteredInStatus(ValueStatus.SingleValue)
            ElseIf Not Me.FilteredInEmptyRowKeys.HasItems() AndAlso Me.FilteredInIndex.GetStatus() = ValueStatus.UniqueValues Then
                Me.SetFilteredInStatus(ValueStatus.UniqueValues)
            Else
                Me.SetFilteredInStatus(ValueStatus.MultipleValues)
            End If
        End Sub


#End Region

#Region "Handle Events"
        Friend Overrides Sub HandleCellValueChanged(e As CellValueChangeEventArgs)
            Dim isAvailable As Boolean
            Dim wasAvailable As Boolean
            Dim filterscope As Boolean
            Dim index As Integer

            ' A sub-index ignores changes to rows outside its own SubIndexRows.
            If Me.IsSubIndex Then
                If Not Me.SubIndexRows.Contains(e.RowKeyValue) Then Exit Sub
            End If

            '' The recreation of the index handles the change
            If Me.NeedsToBeLoaded Then
                Me.Load()
                Exit Sub
            End If

            ' This must be worked out before the old value is removed, because the removal below
            ' takes the row out of the filtered-in sets. Computed afterwards, it would always be
            ' False.
            filterscope = Me.FilteredInIndex IsNot Nothing AndAlso (Me.FilteredInIndex.ContainsRow(e.RowKeyValue) OrElse Me.FilteredInEmptyRowKeys.Contains(e.RowKeyValue))
            wasAvailable = e.OldStatus = CellStatus.Available
            isAvailable = e.NewStatus = CellStatus.Available

            '' Remove the old value
            If wasAvailable Then
                Me.InScopeIndex.RemoveRow(e.RowKeyValue)
                If filterscope Then Me.FilteredInIndex.RemoveRow(e.RowKeyValue)
            Else
                Me.InScopeEmptyRowKeys.Remove(e.RowKeyValue)
                If filterscope Then Me.FilteredInEmptyRowKeys.Remove(e.RowKeyValue)
            End If

            '' Add the new value
            If isAvailable Then
                index = DirectCast(e.NewValue, StringValue).Index
                Me.InScopeIndex.SetItem(index, e.RowKeyValue)
                If filterscope Then Me.FilteredInIndex.SetItem(index, e.RowKeyValue)
            Else
                Me.InScopeEmptyRowKeys.Add(e.RowKeyValue)
                If filterscope Then Me.FilteredInEmptyRowKeys.Add(e.RowKeyValue)
            End If

            ' The filtered-in status is re-resolved only for a filtered-in row. For any other row,
            ' the filtered-in sets were not changed.
            Me.ResolveInScopeValues()
            If filterscope Then Me.ResolveStatusFilteredIn()
        End Sub

        Friend Overrides Sub HandleRowViewRemoved(rowKeyValue As Integer)
            '' Remove the row from all indexes
            Dim inScope As Boolean = Me.InScopeIndex.ContainsRow(rowKeyValue) OrElse Me.InScopeEmptyRowKeys.Contains(rowKeyValue)
            Dim filteredIn As Boolean = Me.FilteredInIndex IsNot Nothing AndAlso (Me.FilteredInIndex.ContainsRow(rowKeyValue) OrElse Me.FilteredInEmptyRowKeys.Contains(rowKeyValue))
            Me.InScopeIndex.RemoveRow(rowKeyValue)
            Me.InScopeEmptyRowKeys.Remove(rowKeyValue)
            If inScope Then
                Me.InScopeRowCount -= 1
                Me.ResolveInScopeValues()
            End If
            If filteredIn Then
                Me.FilteredInIndex.RemoveRow(rowKeyValue)
                Me.FilteredInEmptyRowKeys.Remove(rowKeyValue)
                Me.FilteredInRowCount -= 1
                Me.ResolveStatusFilteredIn()
            End If
        End Sub
#End Region

        ''' <summary>
        ''' The indexes are dropped, and the base class is then released through DisposeBase.
        ''' </summary>
        Friend Overrides Sub SetDisposed()
            '' In scope index
            Me.tcIndex = Nothing
            '' Filtered index
            Me.tcSlaveIndex = Nothing
            '' base index variables
            Me.uniqueStrings = Nothing
            Me.DisposeBase()
        End Sub

    End Class
End Namespace
