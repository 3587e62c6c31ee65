' Keeps a lazily built index of one column view's cell values in two layers: the in-scope rows,
' and the part of them that is filtered in. For each layer, rows whose cell is Available go into a
' sorted value lookup list of value-to-row references, and the row keys of all other cells go into
' a separate item list. LazyLoad builds the in-scope layer and then marks the filtered-in layer
' dirty. ResolveFilteredInValues later derives the filtered-in layer from the in-scope lists and
' the table's filtered-in rows. Cell change events patch both layers in place and recompute their
' statuses, and the public getters call LoadIfNeeded or ResolveFilteredInIfNeeded before they
' read.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues

Namespace DataModelView

    ''' <summary>
    ''' Class ColumnViewIndex (base)
    ''' </summary>
    ''' <typeparam name="T"></typeparam>

    Public MustInherit Class ColumnViewIndex(Of T As Structure)
        Inherits ColumnViewIndexBase

        ''' <summary>
        ''' Holds in-scope rows whose cell is Available, keyed by value and row key.
        ''' UpdateInScopeCell puts every other in-scope row into InScopeItems instead, so each
        ''' counted row lands in exactly one of the two. The list is replaced on each LazyLoad and
        ''' set to Nothing on disposal.
        ''' </summary>
        Private m_inScopeValues As New SortedValueLookupList(Of T)
        ''' <summary>
        ''' Holds the filtered-in counterpart of the in-scope value list, holding only rows also
        ''' found in the table's FilteredInRows. ResolveFilteredInValues replaces it on each
        ''' rebuild.
        ''' </summary>
        Private m_filteredIn As New SortedValueLookupList(Of T)

        ''' <summary>
        ''' Create a new ColumnViewIndex object
        ''' </summary>
        ''' <param name="parent"></param>
        ''' <param name="rows"></param>
        Friend Sub New(ByVal parent As ColumnViewIndex(Of T), ByVal rows As RowViewCollection)
            MyBase.New(parent, rows)
        End Sub

        ''' <summary>
        ''' The main index of a column view.
        ''' </summary>
        Friend Sub New(parent As ColumnView)
            MyBase.New(parent)
        End Sub

#Region "InScope"

        ''' <summary>
        ''' Indicates whether the index has any in scope values
        ''' </summary>
        Public Overrides ReadOnly Property HasInScopeValues As Boolean
            Get
                LoadIfNeeded()
                ' HasValue reflects only the Available values, so a column whose in-scope cells
                ' are all non-available reports False here even though it has rows.
                Return InScopeValues.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Returns the first -not null!- inscope cell value or Nothing if none
        ''' </summary>
        Public Function GetFirstInScopeValue() As Nullable(Of T)
            LoadIfNeeded()
            ' The lookup list exposes its value as a nullable, and an empty list yields Nothing.
            Dim v = InScopeValues.Value
            If Not v.HasValue Then Return Nothing
            Return New Nullable(Of T)(v.Value)
        End Function

        ''' <summary>
        ''' Returns all inscope cell values
        ''' </summary>
        Public Function GetInScopeValues() As ReadOnlyCollection(Of T)
            LoadIfNeeded()
            ' The available values are copied into a new list, so the returned read-only
            ' collection is not affected when the index is later rebuilt.
            Dim list As New List(Of T)(InScopeValues.GetAvailableValues)
            Return list.AsReadOnly
        End Function

        ''' <summary>
        ''' Returns the inscope references for a given -not null!- value
        ''' </summary>
        ''' <param name="value">Value</param>
        ''' <returns>List of row references</returns>
        Public Function GetInScopeRowReferencesForValue(ByVal value As T) As ReferenceValueList

            LoadIfNeeded()

            ' GetReferences is keyed by the cell value, and its count is passed along so the
            ' ReferenceValueList sizes itself to exactly these rows.
            Dim indexes = InScopeValues.GetReferences(value)
            Return New ReferenceValueList(ParentColumnView.TableKeyValue, indexes, indexes.Count)

        End Function

        ''' <summary>
        ''' Returns the inscope rows for a given -not null!- value
        ''' </summary>
        ''' <param name="value">Value</param>
        ''' <returns>List of rows</returns>
        Public Function GetInScopeRowsForValue(ByVal value As T) As RowViewCollection

            ' Wraps the same references as rows of the table's model view, going through the lazy
            ' load in GetInScopeRowReferencesForValue.
            Return New RowViewCollection(GetInScopeRowReferencesForValue(value), ParentColumnView.Table.ModelView)

        End Function

        ''' <summary>
        ''' Checks if the given row is an inscope value
        ''' </summary>
        Protected Friend Overrides Function IsInScopeValueRow(ByVal rowKeyValue As Integer) As Boolean
            ' Reads the field directly without LoadIfNeeded, so the answer reflects whatever state
            ' is current. Rows whose cell is not Available are in InScopeItems and return False.
            Return m_inScopeValues.Contains(rowKeyValue)
        End Function

#End Region

#Region "Filtered In"

        ''' <summary>
        ''' Indicates whether the index has any filtered values
        ''' </summary>
        Public Overrides ReadOnly Property HasFilteredInValues As Boolean
            Get
                ResolveFilteredInIfNeeded()
                Return FilteredInValues.HasValue
            End Get
        End Property

        ''' <summary>
        ''' Returns the first -not null!- filtered value or Nothing if none
        ''' </summary>
        Public Function GetFirstFilteredInValue() As Nullable(Of T)
            ResolveFilteredInIfNeeded()
            Dim v = FilteredInValues.Value
            If Not v.HasValue Then Return Nothing
            Return New Nullable(Of T)(v.Value)
        End Function

        ''' <summary>
        ''' Returns all filtered in cell values
        ''' </summary>
        Public Function GetFilteredInValues() As ReadOnlyCollection(Of T)
            ResolveFilteredInIfNeeded()
            Dim list As New List(Of T)(FilteredInValues.GetAvailableValues)
            Return list.AsReadOnly
        End Function

        ''' <summary>
        ''' Returns the filtered references for a given -not null!- value
        ''' </summary>
        ''' <param name="value">Value</param>
        ''' <returns>List of row references</returns>
        Public Function GetFilteredInRowReferencesForValue(ByVal value As T) As ReferenceValueList
            ResolveFilteredInIfNeeded()
            Dim references = FilteredInValues.GetReferences(value)
            Return New ReferenceValueList(ParentColumnView.TableKeyValue, references, references.Count)
        End Function

        ''' <summary>
        ''' Returns the filtered rows for a given -not null!- value
        ''' </summary>
        ''' <param name="value">Value</param>
        ''' <returns>List of rows</returns>
        Public Function GetFilteredInRowsForValue(ByVal value As T) As RowViewCollection
            Return New RowViewCollection(GetFilteredInRowReferencesForValue(value), ParentColumnView.Table.ModelView)
        End Function

#End Region

#Region "Resolve values"

        Friend ReadOnly Property InScopeValues() As SortedValueLookupList(Of T)
            Get
                Return m_inScopeValues
            End Get
        End Property
        Friend ReadOnly Property FilteredInValues() As SortedValueLookupList(Of T)
            Get
                Return m_filteredIn
            End Get
        End Property

        ''' <summary>
        ''' Resolves the in scope values
        ''' </summary>
        Friend Overrides Sub LazyLoad()

            ' Counts and in-scope lists are reset before the rebuild. The filtered-in lists are
            ' left alone here because SetFilteredInDirty at the end forces ResolveFilteredInValues
            ' to replace them.
            InScopeRowCount = 0
            FilteredInRowCount = 0
            m_inScopeValues = New SortedValueLookupList(Of T)
            InScopeItems = New RowKeyValueList

            ' The main index walks every in-scope cell of the column, while a sub-index walks only
            ' its own SubIndexRows.
            If Not IsSubIndex Then
                For Each cell In ParentColumnView.InScopeCells()
                    UpdateInScopeCell(cell)
                Next
            Else
                Dim inScopeRows = ParentColumnView.Table.InScopeRows
                Dim removes = New List(Of Integer)
                For Each rowKeyValue In SubIndexRows
                    ' Rows that are no longer in scope come back as Nothing. They are collected
                    ' and removed after the loop so SubIndexRows is not changed while it is being
                    ' enumerated.
                    Dim row = inScopeRows.Item(rowKeyValue)
                    If row IsNot Nothing Then
                        Dim cell = row.Cells(ParentColumnView.Key)
                        UpdateInScopeCell(cell)
                    Else
                        removes.Add(rowKeyValue)
                    End If
                Next
                For Each rowKeyValue In removes
                    SubIndexRows.Remove(rowKeyValue)
                Next
            End If

            ' The status is computed only after all counts and lists are complete. The filtered-in
            ' layer is marked dirty because it is derived from the in-scope lists just rebuilt.
            ComputeInScopeStatus()
            Loaded = True
            SetInScopeClean()
            SetFilteredInDirty()

        End Sub

        ''' <summary>
        ''' Updates the index for a cell - process in-scope information.
        ''' </summary>
        ''' <param name="cell">The cell the index needs to update for.</param>
        Private Sub UpdateInScopeCell(ByVal cell As Cell)
            ' Every in-scope cell is counted, null or not. For example, cells 5, 5 and a null give
            ' InScopeRowCount 3, value 5 with two row references, and one row key in InScopeItems.
            InScopeRowCount += 1
            If cell.Status = CellStatus.Available Then
                ' DirectCast needs ValueInternal to hold a boxed T, and any other type throws
                ' InvalidCastException.
                Dim value = DirectCast(cell.Value.ValueInternal, T)
                InScopeValues.AddReference(value, cell.Row.KeyValue)
            Else
                InScopeItems.Add(cell.Row.KeyValue)
            End If
        End Sub

        ''' <summary>
        ''' Computes the in scope status
        ''' </summary>
        Private Sub ComputeInScopeStatus()
            ' With no rows the status is NoRows, and with rows but no Available value it is
            ' NoValues. SingleValue or UniqueValues are kept only when InScopeItems is empty. For
            ' example, if two cells hold 5 and a third is null, the null row forces
            ' MultipleValues.
            With InScopeValues
                If InScopeRowCount = 0 Then
                    SetInScopeStatus(ColumnViewIndexBase.ValueStatus.NoRows)
                ElseIf Not .HasValue Then
                    SetInScopeStatus(ColumnViewIndexBase.ValueStatus.NoValues)
                ElseIf Not (InScopeItems.Count > 0) AndAlso .ValueStatus = ColumnViewIndexBase.ValueStatus.SingleValue Then
                    SetInScopeStatus(ColumnViewIndexBase.ValueStatus.SingleValue)
                ElseIf Not (InScopeItems.Count > 0) AndAlso .ValueStatus = ColumnViewIndexBase.ValueStatus.UniqueValues Then
                    SetInScopeStatus(ColumnViewIndexBase.ValueStatus.UniqueValues)
                Else
                    SetInScopeStatus(ColumnViewIndexBase.ValueStatus.MultipleValues)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Resolves the filtered in values
        ''' </summary>
        Protected Friend Overrides Sub ResolveFilteredInValues()

            ' The filtered-in layer is built from the in-scope lists rather than from cells, so it
            ' relies on LazyLoad having run. Rows that are filtered in but not in scope never
            ' appear.
            FilteredInRowCount = 0
            m_filteredIn = New SortedValueLookupList(Of T)
            FilteredInItems = New RowKeyValueList

            Dim filteredInRows = ParentColumnView.Table.FilteredInRows

            For Each rowKeyValue As Integer In InScopeItems.GetIndex
                If filteredInRows.Contains(rowKeyValue) Then
                    FilteredInItems.Add(rowKeyValue)
                    FilteredInRowCount += 1
                End If
            Next
            ' Each pair carries the row key as Key and the cell value as Value. FilteredInRowCount
            ' counts null rows and valued rows alike, matching InScopeRowCount.
            For Each kvp In InScopeValues.GetValues
                If filteredInRows.Contains(kvp.Key) Then
                    FilteredInValues.AddReference(kvp.Value, kvp.Key)
                    FilteredInRowCount += 1
                End If
            Next

            ComputeFilteredInStatus()
            SetFilteredInClean()

        End Sub

        ''' <summary>
        ''' Applies the same status rules as ComputeInScopeStatus, over the filtered-in lists and
        ''' count.
        ''' </summary>
        Private Sub ComputeFilteredInStatus()
            With FilteredInValues
                If FilteredInRowCount = 0 Then
                    SetFilteredInStatus(ColumnViewIndexBase.ValueStatus.NoRows)
                ElseIf Not .HasValue Then
                    SetFilteredInStatus(ColumnViewIndexBase.ValueStatus.NoValues)
                ElseIf Not (FilteredInItems.Count > 0) AndAlso .ValueStatus = ColumnViewIndexBase.ValueStatus.SingleValue Then
                    SetFilteredInStatus(ColumnViewIndexBase.ValueStatus.SingleValue)
                ElseIf Not (FilteredInItems.Count > 0) AndAlso .ValueStatus = ColumnViewIndexBase.ValueStatus.UniqueValues Then
                    SetFilteredInStatus(ColumnViewIndexBase.ValueStatus.UniqueValues)
                Else
                    SetFilteredInStatus(ColumnViewIndexBase.ValueStatus.MultipleValues)
                End If
            End With
        End Sub

#End Region

#Region "Update on events"

        Friend Overrides Sub HandleRowCellValueChange(ByVal e As CellValueChangeEventArgs)

            Dim value As T
            Dim oldOK As Boolean
            Dim isFilteredIn As Boolean

            ' The main index reacts to every changed row, while a sub-index reacts only to rows in
            ' its SubIndexRows.
            If Not IsSubIndex OrElse SubIndexRows.Contains(e.RowKey.Value) Then

                ' An index that was never loaded is fully rebuilt, which already reflects the new
                ' value, so no patching follows.
                If NeedsToBeLoaded Then
                    LazyLoad()
                Else

                    ' Filtered-in membership is captured before any removal, because removing the
                    ' row would change what Contains returns.
                    isFilteredIn = FilteredInValues.Contains(e.RowKey.Value) OrElse FilteredInItems.Contains(e.RowKey.Value)
                    Dim oldInScopeStatus = InScopeStatus

                    oldOK = e.OldStatus = CellStatus.Available
                    Dim newOK = e.NewStatus = CellStatus.Available

                    ' Each change removes the row from its old side and adds it to its new side.
                    ' For example, a change from null to 7 moves the row from InScopeItems to
                    ' InScopeValues under 7, and does the same in the filtered lists if it was
                    ' filtered in. Row counts stay unchanged because the row stays in scope.
                    If oldOK Then
                        'change from a valid value
                        InScopeValues.RemoveReference(e.RowKey.Value)
                        If isFilteredIn Then FilteredInValues.RemoveReference(e.RowKey.Value)
                    Else
                        'change from a null value
                        InScopeItems.Remove(e.RowKey.Value)
                        If isFilteredIn Then FilteredInItems.Remove(e.RowKey.Value)
                    End If

                    If newOK Then
                        value = DirectCast(e.NewValue.ValueInternal, T)
                        InScopeValues.AddReference(value, e.RowKey.Value)
                        If isFilteredIn Then FilteredInValues.AddReference(value, e.RowKey.Value)
                    Else
                        InScopeItems.Add(e.RowKey.Value)
                        If isFilteredIn Then FilteredInItems.Add(e.RowKey.Value)
                    End If

                    ComputeInScopeStatus()

                    ' The filtered-in status is recomputed only when the changed row belonged to
                    ' that layer, since otherwise its lists did not change.
                    If isFilteredIn Then ComputeFilteredInStatus()

                End If

            End If

        End Sub

#End Region

#Region "Update on rows events or cells events"

        Friend Overrides Sub CellValueInScopeStatusChanged(ByVal rowKeyValue As Integer)

            ' Drops the row's reference from both value lists by row key, whatever value it held.
            ' Only these two lists are touched here.
            InScopeValues.RemoveReference(rowKeyValue)
            FilteredInValues.RemoveReference(rowKeyValue)

        End Sub

#End Region

#Region "Disposes"

        ''' <summary>
        ''' The value lists are released before the base disposal, and afterwards InScopeValues and
        ''' FilteredInValues return Nothing.
        ''' </summary>
        Friend Overrides Sub SetDisposed()
            m_inScopeValues = Nothing
            m_filteredIn = Nothing
            DisposeBase()
        End Sub

#End Region

    End Class

End Namespace
