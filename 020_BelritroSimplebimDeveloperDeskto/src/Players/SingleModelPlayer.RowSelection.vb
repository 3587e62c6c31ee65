' Keeps the player's row selection and the Guid of its source, and routes every way of selecting
' through one private SetRowViewSelection. That routine filters the incoming rows, compares them
' with the previous selection and raises RowViewSelectionChanged. Group and category overloads
' gather rows from view groups and pass those groups on in the event. ClearRowViewSelection,
' SetEmptyRowViewSelection and ResetRowViewSelection each empty the selection and raise the same
' event with different arguments. Drag-drop landings are passed on as an event unless integration
' suppression is active for this player.
#Region "Imports"

Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Integration
Imports System.Xml.Serialization
Imports Belritro.Simplebim.Developer.Core

#End Region

Namespace Players
Partial Public Class SingleModelPlayer

    ''' <summary>
    ''' Holds the rows as last accepted; rows here can later become disposed or have invalid
    ''' references, so readers filter them.
    ''' </summary>
    Private _rowViewSelection As DataModelView.RowViewCollection
    ''' <summary>
    ''' Guid.Empty means the selection has no source, which HasRowViewSelectionSource tests.
    ''' </summary>
    Private _rowViewSelectionSource As Guid

#Region "Selection"

    ''' <summary>
    ''' Builds a new list on every read and keeps only rows whose reference is still valid in the
    ''' active model view, so stale rows stay in the field but are hidden here.
    ''' </summary>
    Public ReadOnly Property RowViewSelection As RowViewReadOnlyCollection
        Get
            Dim list As New DataModelView.RowViewCollection
            For Each row In _rowViewSelection
                If ActiveModelView.ModelView.ReferenceIsValid(row.Reference) Then list.Add(row)
            Next
            Return New RowViewReadOnlyCollection(list)
        End Get
    End Property

    Public ReadOnly Property HasRowViewSelectionSource As Boolean
        Get
            Return Not _rowViewSelectionSource.Equals(Guid.Empty)
        End Get
    End Property

    Public ReadOnly Property RowViewSelectionSource As Guid
        Get
            Return _rowViewSelectionSource
        End Get
    End Property

    ''' <summary>
    ''' Unlike RowViewSelection, this returns the stored rows without checking references.
    ''' </summary>
    Public ReadOnly Property InScopeRowViewSelection As RowViewReadOnlyCollection
        Get
            Return New RowViewReadOnlyCollection(_rowViewSelection)
        End Get
    End Property

    Public Sub SetRowViewSelection(ByVal item As DataModelView.RowView)
        ' A single row with no source ends in the Guid.Empty overload, so the selection has no
        ' source.
        SetRowViewSelection(New RowViewCollection(item))
    End Sub

    Public Sub SetRowViewSelection(ByVal source As Guid, ByVal item As DataModelView.RowView)
        SetRowViewSelection(source, {item})
    End Sub

    Public Sub SetRowViewSelection(ByVal items As IEnumerable(Of DataModelView.RowView))
        SetRowViewSelection(Guid.Empty, items)
    End Sub

    Public Sub SetRowViewSelection(ByVal source As Guid, ByVal items As IEnumerable(Of DataModelView.RowView))
        SetRowViewSelection(source, items, Nothing)
    End Sub

    ''' <summary>
    ''' Group and category overloads without a source use a fresh Guid on each call, so
    ''' HasRowViewSelectionSource becomes true, unlike the row overloads without a source.
    ''' </summary>
    Public Sub SetRowViewSelection(ByVal item As DataModelView.RowViewGroup)
        SetRowViewSelection(Guid.NewGuid, item)
    End Sub

    Public Sub SetRowViewSelection(ByVal source As Guid, ByVal item As DataModelView.RowViewGroup)
        Dim list As New DataModelView.RowViewGroupCollection From {item}
        ' The group's filtered-in rows become the candidate selection, and the group itself is
        ' passed on to event handlers.
        SetRowViewSelection(source, item.FilteredInRows, list)
    End Sub

    Public Sub SetRowViewSelection(ByVal items As IEnumerable(Of DataModelView.RowViewGroup))
        SetRowViewSelection(Guid.NewGuid, items)
    End Sub

    Public Sub SetRowViewSelection(ByVal source As Guid, ByVal items As IEnumerable(Of DataModelView.RowViewGroup))
        Dim _rowViewCollection As New DataModelView.RowViewCollection
        Dim _rowViewGroupCollection As New DataModelView.RowViewGroupCollection
        For Each _rowViewGroup In items
            ' Rows from each group are merged into one collection before the shared filtering and
            ' comparison.
            _rowViewCollection.Merge(_rowViewGroup.FilteredInRows)
            _rowViewGroupCollection.Add(_rowViewGroup)
        Next
        SetRowViewSelection(source, _rowViewCollection, _rowViewGroupCollection)
    End Sub

    Public Sub SetRowViewSelection(ByVal item As DataModel.RowGroupCategory)
        SetRowViewSelection(Guid.NewGuid, item)
    End Sub

    Public Sub SetRowViewSelection(ByVal source As Guid, ByVal item As DataModel.RowGroupCategory)
        Dim list As New DataModelView.RowViewGroupCollection
        Dim _rowViewGroup As DataModelView.RowViewGroup = Nothing
        For Each _rowDataGroup In item.GetGroups(True)
            ' Groups not in scope in the active model view are skipped; if none match, the private
            ' routine gets no rows and the selection becomes empty.
            If ActiveModelView.ModelView.InScopeGroups.TryGetGroup(_rowDataGroup, _rowViewGroup) Then
                list.Add(_rowViewGroup)
            End If
        Next
        Me.SetRowViewSelection(source, list)
    End Sub

    ''' <summary>
    ''' Replaces the selection and reports what changed, so handlers can update incrementally
    ''' instead of reloading everything.
    ''' </summary>
    Private Sub SetRowViewSelection(ByVal source As Guid, ByVal items As IEnumerable(Of DataModelView.RowView), ByVal groups As DataModelView.RowViewGroupCollection)
        Dim filteredIn As New DataModelView.RowViewCollection
        For Each component In items
            ' Disposed rows and rows the view filters out are dropped first, so they never enter
            ' the selection.
            If Not (component.IsDisposed) AndAlso Me.ActiveModelView.ModelView.RowIsFilteredIn(component) Then
                filteredIn.Add(component)
            End If
        Next
        Dim addedItems As New DataModelView.RowViewCollection
        For Each component In filteredIn
            ' Matching is by Key, so a row already selected is not reported as added.
            If Not (Me._rowViewSelection.Contains(component.Key)) Then
                addedItems.Add(component)
            End If
        Next
        Dim removedItems As New DataModelView.RowViewCollection
        Dim invalidItems As New DataModelView.RowViewCollection
        Dim disposedItems As New DataModelView.RowViewCollection
        ' Each old row goes into at most one list: disposed, removed (still valid but not
        ' reselected) or invalid. Example: old {A,B}, input {B,C}, all valid and filtered in,
        ' gives added {C}, removed {A}; B is in neither.
        For Each component In Me._rowViewSelection
            If component.IsDisposed Then
                disposedItems.Add(component)
            ElseIf Me.ActiveModelView.ModelView.ReferenceIsValid(component.Reference) Then
                If Not (filteredIn.Contains(component)) Then
                    removedItems.Add(component)
                End If
            Else
                invalidItems.Add(component)
            End If
        Next
        ' State is updated before the event is raised, so handlers that read the properties see
        ' the new selection.
        Me._rowViewSelection = New DataModelView.RowViewCollection(filteredIn)
        Me._rowViewSelectionSource = source
        RaiseEvent RowViewSelectionChanged(Me, New RowViewSelectionChangedEventArgs(Me._rowViewSelectionSource, Me._rowViewSelection, addedItems, removedItems, invalidItems, disposedItems, groups))
    End Sub

    Public Sub ClearRowViewSelection()
        Dim _rowViewUnselectedItems As DataModelView.RowViewCollection
        Dim _rowViewRemovedItems As DataModelView.RowViewCollection
        Dim _rowViewInvalidItems As DataModelView.RowViewCollection
        Dim _rowViewDisposedItems As DataModelView.RowViewCollection
        ' When nothing is selected, clearing does nothing and raises no event.
        If Me._rowViewSelection.Count > 0 Then
            ' Passed where the private routine passes added rows, and stays empty because clearing
            ' adds nothing.
            _rowViewUnselectedItems = New DataModelView.RowViewCollection
            _rowViewRemovedItems = New DataModelView.RowViewCollection
            _rowViewInvalidItems = New DataModelView.RowViewCollection
            _rowViewDisposedItems = New DataModelView.RowViewCollection
            For Each component In Me._rowViewSelection
                If component.IsDisposed Then
                    _rowViewDisposedItems.Add(component)
                ElseIf Me.ActiveModelView.ModelView.ReferenceIsValid(component.Reference) Then
                    _rowViewRemovedItems.Add(component)
                Else
                    _rowViewInvalidItems.Add(component)
                End If
            Next
            Me._rowViewSelection = New DataModelView.RowViewCollection
            ' The source is reset together with the rows, so HasRowViewSelectionSource becomes
            ' false.
            Me._rowViewSelectionSource = Guid.Empty
            RaiseEvent RowViewSelectionChanged(Me, New RowViewSelectionChangedEventArgs(Guid.Empty, Me._rowViewSelection, _rowViewUnselectedItems, _rowViewRemovedItems, _rowViewInvalidItems, _rowViewDisposedItems))
        End If
    End Sub

    Public Sub SetEmptyRowViewSelection()
        SetEmptyRowViewSelection(Guid.Empty)
    End Sub

    ''' <summary>
    ''' Empties the selection without sorting the old rows; unlike ResetRowViewSelection it keeps
    ''' the given source and passes True to the event arguments.
    ''' </summary>
    Public Sub SetEmptyRowViewSelection(ByVal source As Guid)
        Me._rowViewSelection = New DataModelView.RowViewCollection
        Me._rowViewSelectionSource = source
        RaiseEvent RowViewSelectionChanged(Me, New RowViewSelectionChangedEventArgs(source, True))
    End Sub

    Public Sub ResetRowViewSelection()
        Me._rowViewSelection = New DataModelView.RowViewCollection
        Me._rowViewSelectionSource = Guid.Empty
        RaiseEvent RowViewSelectionChanged(Me, New RowViewSelectionChangedEventArgs(Guid.Empty, False))
    End Sub

#End Region

#Region "Drag-Drop Landing"

    Public Sub NotifyDragDropLanded(ByVal e As DragDropLandedEventArgs)
        ' While RuntimeIntegrationSuppressor is active for this player, landings are silently
        ' dropped.
        If Not (RuntimeIntegrationSuppressor.IsActive(Me)) Then
            RaiseEvent DragDropLanded(Me, e)
        End If
    End Sub

#End Region

End Class
End Namespace
