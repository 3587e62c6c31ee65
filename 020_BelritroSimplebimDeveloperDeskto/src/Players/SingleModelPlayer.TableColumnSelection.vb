' Tracks which tables and which columns of the active model view are selected, and filters every
' incoming selection against the tables and columns currently in scope. The Set methods compare
' the filtered input with the stored selection to find what was added and removed, replace the
' selection, and raise a change event that carries the new selection with both lists. Clear
' methods report everything previously held as removed. Reset methods replace the selection and
' raise an event with empty arguments. The column property filters the stored selection again on
' each read.
Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Namespace Players
  Partial Public Class SingleModelPlayer

#Region "Fields"
    ''' <summary>
    ''' Holds the column selection as last set; it can still contain columns that have since left
    ''' scope, which the property hides on read.
    ''' </summary>
    Private _columnViewSelection As ColumnViewCollection
    Private _tableViewSelection As TableViewCollection
#End Region

#Region "Public Properties"
    Public ReadOnly Property ColumnViewSelection As ColumnViewReadOnlyCollection
      Get
        Dim collection As New ColumnViewCollection()
        For Each columnView As ColumnView In _columnViewSelection
          ' A column is kept only if its table is in scope and that table lists the column's name
          ' as in scope. AndAlso skips the table lookup when the key is absent.
          If ActiveModelView.ModelView.InScopeTables.Contains(columnView.TableKey) AndAlso ActiveModelView.ModelView.InScopeTables(columnView.TableKey).InScopeColumns.Contains(columnView.Name) Then collection.Add(columnView)
        Next
        Return New ColumnViewReadOnlyCollection(collection)
      End Get
    End Property
#End Region

#Region "Public Events"
#End Region

#Region "Public Methods"
    Public Sub SetTableViewSelection(items As TableViewCollection)
      Dim newTables As New List(Of TableView)
      For Each item As TableView In items
        If ActiveModelView.ModelView.InScopeTables.Contains(item.Key) Then
          newTables.Add(item)
        End If
      Next
      'Create added and removed collections
      Dim addedTables As New TableViewCollection
      For Each newTable As TableView In newTables
        ' Compares by key, so an in-scope table that was already selected is not reported as
        ' added.
        If Not _tableViewSelection.Contains(newTable.Key) Then
          addedTables.Add(newTable)
        End If
      Next
      Dim removedTables As New TableViewCollection
      For Each oldTable As TableView In _tableViewSelection
        ' Old tables that are no longer in scope are dropped without being reported as removed.
        If ActiveModelView.ModelView.InScopeTables.Contains(oldTable.Key) AndAlso Not newTables.Contains(oldTable) Then
          removedTables.Add(oldTable)
        End If
      Next
      ' The selection is replaced and the event raised even when nothing was added or removed.
      _tableViewSelection = New TableViewCollection(newTables)
      'Fire events
      RaiseEvent TableViewSelectionChanged(Me, New TableViewSelectionChangedEventArgs(_tableViewSelection, addedTables, removedTables))
    End Sub
    Public Sub ClearTableViewSelection()
      If _tableViewSelection.Count > 0 Then
        Dim addedTables As New TableViewCollection
        ' The old collection becomes the removed list, and the field then points to a fresh
        ' collection, so the event still sees the old contents.
        Dim removedTables As TableViewCollection = _tableViewSelection

        _tableViewSelection = New TableViewCollection

        RaiseEvent TableViewSelectionChanged(Me, New TableViewSelectionChangedEventArgs(_tableViewSelection, addedTables, removedTables))
      End If
    End Sub
    Public Sub ResetTableViewSelection()
      _tableViewSelection = New TableViewCollection

      ' Raises the event even if the selection was already empty, using arguments with no
      ' selection or change lists.
      RaiseEvent TableViewSelectionChanged(Me, New TableViewSelectionChangedEventArgs)
    End Sub
    Public Sub SetColumnViewSelection(item As ColumnView)
      ' Wraps a single column so it goes through the same scope filter and change detection.
      SetColumnViewSelection(New ColumnViewCollection(item))
    End Sub
    Public Sub SetColumnViewSelection(items As ColumnViewCollection)
      Dim newColumns As New List(Of ColumnView)
      For Each item As ColumnView In items
        If ActiveModelView.ModelView.InScopeTables.Contains(item.TableKey) AndAlso ActiveModelView.ModelView.InScopeTables(item.TableKey).InScopeColumns.Contains(item.Name) Then
          newColumns.Add(item)
        End If
      Next
      'Greate added and removed collections
      Dim addedColumns As New ColumnViewCollection
      For Each newColumn As ColumnView In newColumns
        ' Compares by KeyValue to decide whether a column is newly added.
        If Not _columnViewSelection.Contains(newColumn.KeyValue) Then
          addedColumns.Add(newColumn)
        End If
      Next
      Dim removedColumns As New ColumnViewCollection
      For Each oldColumn As ColumnView In _columnViewSelection
        If ActiveModelView.ModelView.InScopeTables.Contains(oldColumn.TableKey) AndAlso ActiveModelView.ModelView.InScopeTables(oldColumn.TableKey).InScopeColumns.Contains(oldColumn.Name) AndAlso Not newColumns.Contains(oldColumn) Then
          removedColumns.Add(oldColumn)
        End If
      Next
      'Fire events
      If addedColumns.Count > 0 Or removedColumns.Count > 0 Then
        ' Runs only when something changed; for example, setting {A, B} while {A, B} is already
        ' selected leaves the field untouched and raises no event.
        _columnViewSelection = New ColumnViewCollection(newColumns)
        RaiseEvent ColumnViewSelectionChanged(Me, New ColumnViewSelectionChangedEventArgs(_columnViewSelection, addedColumns, removedColumns))
      End If
    End Sub
    Public Sub ClearColumnViewSelection()
      If _columnViewSelection.Count > 0 Then
        ' Every previously held column is reported as removed, including any that are out of
        ' scope.
        Dim removedColumns As ColumnViewCollection = _columnViewSelection
        Dim addedColumns As New ColumnViewCollection

        _columnViewSelection = New ColumnViewCollection

        RaiseEvent ColumnViewSelectionChanged(Me, New ColumnViewSelectionChangedEventArgs(_columnViewSelection, addedColumns, removedColumns))
      End If
    End Sub
    Public Sub ResetColumnViewSelection()
      _columnViewSelection = New ColumnViewCollection

      ' Always raises the event, with empty arguments, even when no columns were selected.
      RaiseEvent ColumnViewSelectionChanged(Me, New ColumnViewSelectionChangedEventArgs)
    End Sub
#End Region
  End Class
End Namespace
