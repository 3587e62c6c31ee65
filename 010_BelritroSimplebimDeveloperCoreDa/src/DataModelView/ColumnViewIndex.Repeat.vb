' Keeps two value indexes for one column view: one over its in-scope rows and one over the subset
' of those rows that is filtered in. Load builds the in-scope index from either the sub-index rows
' or all in-scope cells, puts rows without an available value into a separate key set, caches a
' status, and marks the filtered-in side dirty. ResolveFilteredInValues then builds the
' filtered-in index by keeping only the in-scope entries whose row key is among the table's
' filtered-in rows. Public getters first run LoadIfNeeded or ResolveFilteredInIfNeeded, and
' cell-change events update both indexes in place rather than rebuilding them.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues


Namespace DataModelView

    ''' <summary>
    ''' T is limited to value types, so the first-value getters can return Nullable(Of T) and give
    ''' no value when an index is empty.
    ''' </summary>
    Public MustInherit Class ColumnViewIndex(Of T As Structure)
        Inherits ColumnViewIndexBase

#Region "Fields"

        ''' <summary>
        ''' Maps row keys to values only for in-scope rows whose cell is Available; other in-scope
        ''' rows are tracked in InScopeNoValueRows. Load replaces this index each time it runs.
        ''' </summary>
        Private _inScopeIndex As IndexBase(Of T)

        ''' <summary>
        ''' Derived from the in-scope index by ResolveFilteredInValues, which replaces it on each
        ''' resolve.
        ''' </summary>
        Private _filteredInIndex As IndexBase(Of T)

#End Region 'Fields


#Region "Constructors"

        Friend Sub New(ByVal parent As ColumnViewIndex(Of T), ByVal rows As RowViewCollection)

            MyBase.New(parent, rows)

            ' Both indexes start empty so the Friend properties are not Nothing before the first
            ' Load.
            _inScopeIndex = New IndexBase(Of T)
            _filteredInIndex = New IndexBase(Of T)

        End Sub

#End Region 'Constructors


#Region "Properties"

#Region "InScope"

        Public Overrides ReadOnly Property HasInScopeValues As Boolean
            Get
                Me.LoadIfNeeded()
                Return Me.InScopeIndex.HasValues
            End Get
        End Property

        Public Function GetFirstInScopeValue() As T?

            Me.LoadIfNeeded()
            Return Me.InScopeIndex.FirstValue

        End Function

        ''' <summary>
        ''' The unique values are copied into a new list, so the returned read-only collection does
        ''' not change when the index is later modified.
        ''' </summary>
        Public Function GetInScopeValues() As ReadOnlyCollection(Of T)

            Me.LoadIfNeeded()
            Dim sortedList As New List(Of T)(Me.InScopeIndex.GetSortedUniqueValueList())
            Return sortedList.AsReadOnly

        End Function

        Public Function GetInScopeRowReferencesForValue(ByVal value As T) As ReferenceValueList

            Me.LoadIfNeeded()
            Dim keyList As List(Of Integer) = Me.InScopeIndex.GetKeyList(value)
            ' The key count passed is the length of the same list, so the reference list covers
            ' every row that holds the value.
            Return New ReferenceValueList(Me.ParentColumnView.Table.DataModel, keyList, keyList.Count)

        End Function

        Public Function GetInScopeRowsForValue(ByVal value As T) As RowViewCollection

            Return New RowViewCollection(Me.GetInScopeRowReferencesForValue(value), Me.ParentColumnView.Table.ModelView)

        End Function

        ''' <summary>
        ''' Reads the field directly without loading first, and is true only for rows whose value is
        ''' in the index, not for no-value rows.
        ''' </summary>
        Protected Friend Overrides Function IsInScopeValueRow(ByVal rowKeyValue As Integer) As Boolean

            Return _inScopeIndex.ContainsRowKey(rowKeyValue)

        End Function


#End Region 'InScope


#Region "FilteredIn"

        Public Overrides ReadOnly Property HasFilteredInValues As Boolean
            Get
                Me.ResolveFilteredInIfNeeded()
                Return Me.FilteredInIndex.HasValues
            End Get
        End Property

        Public Function GetFirstFilteredInValue() As T?

            Me.ResolveFilteredInIfNeeded()
            Return Me.FilteredInIndex.FirstValue

        End Function

        Public Function GetFilteredInValues() As ReadOnlyCollection(Of T)

            Me.ResolveFilteredInIfNeeded()
            Dim sortedList As New List(Of T)(Me.FilteredInIndex.GetSortedUniqueValueList())
            Return sortedList.AsReadOnly

        End Function

        Public Function GetFilteredInRowReferencesForValue(ByVal value As T) As ReferenceValueList

            Me.ResolveFilteredInIfNeeded()
            Dim keyList As List(Of Integer) = Me.FilteredInIndex.GetKeyList(value)
            Return New ReferenceValueList(Me.ParentColumnView.Table.DataModel, keyList, keyList.Count)

        End Function

        Public Function GetFilteredInRowsForValue(ByVal value As T) As RowViewCollection

            Return New RowViewCollection(Me.GetFilteredInRowReferencesForValue(value), Me.ParentColumnView.Table.ModelView)

        End Function

#End Region 'FilteredIn

#Region "Indexes"

        Friend ReadOnly Property InScopeIndex As IndexBase(Of T)
            Get
                Return _inScopeIndex
            End Get
        End Property

        Friend ReadOnly Property FilteredInIndex As IndexBase(Of T)
            Get
                Return _filteredInIndex
            End Get
        End Property

#End Region 'Indexes

#End Region 'Properties


#Region "Methods"

#Region "Load and Resolve"

        Friend Overrides Sub Load()

            ' FilteredInRowCount is reset here, but the filtered-in index itself is only rebuilt
            ' on the next resolve, which SetFilteredInDirty at the end forces.
            Me.InScopeRowCount = 0
            Me.FilteredInRowCount = 0
            _inScopeIndex = New IndexBase(Of T)
            Me.InScopeNoValueRows = New RowKeySet

            If Me.IsSubIndex Then

                Dim c As TableViewInScopeRowCollection = Me.ParentColumnView.Table.InScopeRows
                Dim keyList As New List(Of Integer)

                For Each rowKey As Integer In Me.SubIndexRows

                    Dim row As RowView = c.GetByKey(rowKey)

                    If row IsNot Nothing Then

                        Dim rowCell As Cell = row(Me.ParentColumnView.Key)

                        Me.AddToInScopeIndex(rowCell)

                    Else

                        ' Sub-index rows that are no longer in scope are collected and removed in
                        ' a second loop, so SubIndexRows is not modified while it is being
                        ' enumerated.
                        keyList.Add(rowKey)

                    End If

                Next

                For Each lo As Integer In keyList

                    Me.SubIndexRows.Remove(lo)

                Next

            Else

                For Each inScopeCell As Cell In Me.ParentColumnView.InScopeCells

                    Me.AddToInScopeIndex(inScopeCell)

                Next

            End If

            Me.CacheIndexValueStatus()

            Me.Loaded = True

            Me.SetInScopeClean()

            ' The filtered-in index was derived from the in-scope index that has just been
            ' replaced, so it must be resolved again.
            Me.SetFilteredInDirty()

        End Sub

        Private Sub AddToInScopeIndex(ByVal valueCell As Cell)

            ' Every cell counts toward InScopeRowCount whatever its status, so the count equals
            ' indexed rows plus no-value rows.
            Me.InScopeRowCount += 1

            If valueCell.Status = CellStatus.Available Then

                ' Precondition: ValueInternal of an Available cell holds a boxed T, or this
                ' conversion throws.
                Dim i As T = CType(valueCell.Value.ValueInternal, T)
                Me.InScopeIndex.AddToIndex(i, valueCell.Row.KeyValue)

            Else

                Me.InScopeNoValueRows.Add(valueCell.Row.KeyValue)

            End If

        End Sub

        ''' <summary>
        ''' Example: three rows, two with value 5 and one without a value, gives count 3, HasValues
        ''' true and a non-empty no-value set, so the status is MultipleValues. If all three rows
        ''' held 5 and the index reported SingleValue, the status would be SingleValue. Zero rows
        ''' gives NoRows, and rows with no values at all give NoValues.
        ''' </summary>
        Private Sub CacheIndexValueStatus()

            If Me.InScopeRowCount = 0 Then
                Me.SetInScopeStatus(ValueStatus.NoRows)
            ElseIf Not Me.InScopeIndex.HasValues Then
                Me.SetInScopeStatus(ValueStatus.NoValues)
            ElseIf Not Me.InScopeNoValueRows.HasKeys AndAlso Me.InScopeIndex.Status = ValueStatus.SingleValue Then
                Me.SetInScopeStatus(ValueStatus.SingleValue)
            ElseIf Not Me.InScopeNoValueRows.HasKeys AndAlso Me.InScopeIndex.Status = ValueStatus.UniqueValues Then
                Me.SetInScopeStatus(ValueStatus.UniqueValues)
            Else
                Me.SetInScopeStatus(ValueStatus.MultipleValues)
            End If

        End Sub

        ''' <summary>
        ''' Example: an in-scope index of {1:a, 2:b, 3:a}, no-value rows {4} and filtered-in rows
        ''' {2, 4} produce a filtered-in index of {2:b}, no-value rows {4} and FilteredInRowCount 2.
        ''' </summary>
        Protected Friend Overrides Sub ResolveFilteredInValues()

            Me.FilteredInRowCount = 0

            Me._filteredInIndex = New IndexBase(Of T)

            Me.FilteredInNoValueRows = New RowKeySet

            Dim r As TableViewFilteredInRowCollection = Me.ParentColumnView.Table.FilteredInRows

            For Each lob As Integer In Me.InScopeNoValueRows.Keys

                If r.ContainsKey(lob) Then

                    Me.FilteredInNoValueRows.Add(lob)
                    Me.FilteredInRowCount += 1

                End If

            Next

            ' Each pair is (row key, value), and AddToIndex takes them in the reverse order.
            For Each Pair As KeyValuePair(Of Integer, T) In Me.InScopeIndex.KeyValueList

                If r.ContainsKey(Pair.Key) Then

                    Me.FilteredInIndex.AddToIndex(Pair.Value, Pair.Key)
                    Me.FilteredInRowCount += 1

                End If

            Next

            Me.CacheIndexFilteredInValueStatus()

            Me.SetFilteredInClean()

        End Sub

        Private Sub CacheIndexFilteredInValueStatus()

            ' Same decision ladder as CacheIndexValueStatus, applied to the filtered-in count,
            ' index and no-value set.
            If Me.FilteredInRowCount = 0 Then
                Me.SetFilteredInStatus(ValueStatus.NoRows)
            ElseIf Not Me.FilteredInIndex.HasValues Then
                Me.SetFilteredInStatus(ValueStatus.NoValues)
            ElseIf Not Me.FilteredInNoValueRows.HasKeys AndAlso Me.FilteredInIndex.Status = ValueStatus.SingleValue Then
                Me.SetFilteredInStatus(ValueStatus.SingleValue)
            ElseIf Not Me.FilteredInNoValueRows.HasKeys AndAlso Me.FilteredInIndex.Status = ValueStatus.UniqueValues Then
                Me.SetFilteredInStatus(ValueStatus.UniqueValues)
            Else
                Me.SetFilteredInStatus(ValueStatus.MultipleValues)
            End If

        End Sub

#End Region 'Load and Resolve


#Region "Modify Event Elaboration"

        Friend Overrides Sub HandleCellValueChanged(ByVal e As CellValueChangeEventArgs)

            ' Changes to rows outside a sub-index's row set are ignored; a view that still needs
            ' loading is rebuilt in full, which already reflects the new value.
            If Not Me.IsSubIndex OrElse Me.SubIndexRows.Contains(e.KeyValue) Then

                If Me.NeedsToBeLoaded Then

                    Me.Load()

                Else

                    ' Membership must be read before any removal below, because removing the key
                    ' from FilteredInIndex would make this check false when the value is added
                    ' back.
                    Dim isFilteredIn As Boolean = Me.FilteredInIndex.ContainsRowKey(e.KeyValue) OrElse Me.FilteredInNoValueRows.Contains(e.KeyValue)

                    Dim oldStatusAvailable As Boolean = e.OldStatus = CellStatus.Available
                    Dim newStatusAvailable As Boolean = e.NewStatus = CellStatus.Available

                    ' The old status decides where the row currently sits: in the value index if
                    ' it was Available, otherwise in the no-value set. The new status then decides
                    ' where it is added.
                    If oldStatusAvailable Then

                        Me.InScopeIndex.RemoveFromIndex(e.KeyValue)

                        If isFilteredIn Then
                            Me.FilteredInIndex.RemoveFromIndex(e.KeyValue)
                        End If

                    Else

                        Me.InScopeNoValueRows.Remove(e.KeyValue)

                        If isFilteredIn Then
                            Me.FilteredInNoValueRows.Remove(e.KeyValue)
                        End If

                    End If

                    If newStatusAvailable Then

                        Dim value As T = CType(e.NewValue.ValueInternal, T)
                        Me.InScopeIndex.AddToIndex(value, e.KeyValue)

                        If isFilteredIn Then
                            Me.FilteredInIndex.AddToIndex(value, e.KeyValue)
                        End If

                    Else

                        Me.InScopeNoValueRows.Add(e.KeyValue)

                        If isFilteredIn Then
                            Me.FilteredInNoValueRows.Add(e.KeyValue)
                        End If

                    End If

                    Me.CacheIndexValueStatus()

                    ' The filtered-in status is recomputed only when the changed row is filtered
                    ' in, because otherwise the filtered-in index and set were not touched.
                    If isFilteredIn Then

                        Me.CacheIndexFilteredInValueStatus()

                    End If

                End If

            End If

        End Sub

#End Region 'Modify Event Elaboration

        Friend Overrides Sub HandleRowViewRemoved(ByVal rowKeyValue As Integer)

            Me.InScopeIndex.RemoveFromIndex(rowKeyValue)
            Me.FilteredInIndex.RemoveFromIndex(rowKeyValue)

        End Sub

        ''' <summary>
        ''' After the index references are cleared, InScopeIndex and FilteredInIndex return Nothing.
        ''' </summary>
        Friend Overrides Sub SetDisposed()

            Me._inScopeIndex = Nothing
            Me._filteredInIndex = Nothing
            MyBase.DisposeBase()

        End Sub

        ''' <summary>
        ''' Fixed shared answers that depend neither on instance state nor on T.
        ''' </summary>
        Friend Shared Function InBulkValueIndexIsWorthwhile() As Boolean

            Return True

        End Function

        Friend Shared Function ProcessFilteredInBulkIndexFirst() As Boolean

            Return False

        End Function


#End Region 'Methods

    End Class

End Namespace
