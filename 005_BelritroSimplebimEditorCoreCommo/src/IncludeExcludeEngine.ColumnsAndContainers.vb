' Decides and changes whether column views of a model view count as included or excluded, and
' answers related questions for rows, row groups and container rows. Status changes are written as
' classification commands: the opposite classification is removed and the target one is added
' through the command engine. Both commands sit inside one undo scope, which is opened only if the
' caller has not already opened one, and the batch variants also suspend model-view events while
' they run. Queries read per-table status from _tableIncludeExcludeStatusDictionary, keyed by the
' table key, and combine it with the row-level IsRowViewIncluded/IsRowViewExcluded checks.
' Group-property queries map a property to a column view by type identity and then reuse the
' column check.
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Partial Public Class IncludeExcludeEngine

#Region "Fields"

#End Region
#Region "Events"

#End Region
    ''' <summary>
    ''' Returns the rows filtered in for one cell value of the column that count as excluded; a
    ''' Nothing value selects rows whose cell is empty. If the column itself is not included, every
    ''' matching row is returned, because the whole column is excluded; otherwise each row is tested
    ''' with IsRowViewExcluded.
    ''' </summary>
    Public Function GetExcludedRowViewsForValue(col As ColumnView, value As CellValueBase) As RowViewCollection
        Dim indexView = If(value Is Nothing, col.GetIndex(False).GetEmptyValueFilteredInRows, col.GetIndex(False).GetFilteredInRowsForCellValue(value))
        Dim result As RowViewCollection
        If IsColumnViewIncluded(col) = False Then
            result = New RowViewCollection(indexView)
        Else
            result = New RowViewCollection()
            For Each v In indexView
                If IsRowViewExcluded(v) Then
                    result.Add(v)
                End If
            Next
        End If
        Return result
    End Function
#Region "Public methods"
    ''' <summary>
    ''' Raises the internal event before the public one, so internal listeners see the change before
    ''' outside subscribers do.
    ''' </summary>
    Private Sub RaiseColumnViewIncludeStatusChanged(sender As IncludeExcludeEngine, e As ColumnViewIncludeStatusChangedEventArgs)
        RaiseEvent ColumnViewIncludeStatusChangedInternal(sender, e)
        RaiseEvent ColumnViewIncludeStatusChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Switches one column view to included by removing the excluded classification and then adding
    ''' the included one. Both commands go through undo, and when no undo scope is open one is
    ''' opened around them, so a single undo reverts both. Nothing happens for a Nothing item.
    ''' </summary>
    Public Shared Sub IncludeColumnView(item As ColumnView)
        If item IsNot Nothing Then
            Dim c As Cube = item.Table.Cube
            Dim ce As CommandEngine = CommandEngine.Create
            Dim removeColumnViewClassification As New Commands.RemoveColumnViewClassification(item, ExcludedClassification(c))
            Dim wasInUndoScope = ce.IsInUndoScope
            ' Only a scope opened here is closed here; an outer scope stays with the caller that
            ' opened it.
            If wasInUndoScope = False Then ce.BeginUndoScope()
            Commands.CommandEngine.Create.DoModelViewCommandWithUndo(item.Table.ModelView, removeColumnViewClassification)
            Dim c1 As New Commands.AddColumnViewClassification(item, IncludedClassification(c))
            CommandEngine.Create.DoModelViewCommandWithUndo(item.Table.ModelView, c1)
            If wasInUndoScope = False Then ce.EndUndoScope()


        End If

    End Sub
    ''' <summary>
    ''' Batch form of IncludeColumnView. The model view and cube are taken from the first column, so
    ''' the columns are expected to share one model view.
    ''' </summary>
    Public Shared Sub IncludeColumnViews(items As IEnumerable(Of ColumnView))
        If items IsNot Nothing Then
            Dim columns = EnsureColumnViewCollection(items)
            ' Count is an Integer used as a condition, so an empty collection skips all work.
            If columns.Count Then
                Dim mv As DataModelView.ModelView = columns.First.Table.ModelView
                Dim c As Cube = mv.Cube
                Dim ce As CommandEngine = CommandEngine.Create
                Dim wasSuspendEvents = mv.IsSuspendedEvents
                ' Events are suspended only if they were not already suspended, and are resumed at
                ' the end only in that case, so a caller's own suspension is left untouched.
                If wasSuspendEvents = False Then mv.SuspendEvents(True)
                Dim wasInUndoScope = ce.IsInUndoScope
                If wasInUndoScope = False Then ce.BeginUndoScope()
                Dim removeColumnViewClassification As New Commands.RemoveColumnViewClassification(columns, ExcludedClassification(c))
                CommandEngine.Create.DoModelViewCommandWithUndo(columns.First.Table.ModelView, removeColumnViewClassification)
                Dim c1 = New Commands.AddColumnViewClassification(columns, IncludedClassification(c))
                CommandEngine.Create.DoModelViewCommandWithUndo(columns.First.Table.ModelView, c1)
                If wasInUndoScope = False Then ce.EndUndoScope()
                If wasSuspendEvents = False Then mv.ResumeEvents(False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirror of IncludeColumnView: removes the included classification and then adds the excluded
    ''' one, grouped in one undo step when no scope is already open.
    ''' </summary>
    Public Shared Sub ExcludeColumnView(item As ColumnView)
        If item IsNot Nothing Then
            Dim c As Cube = item.Table.Cube
            Dim ce As CommandEngine = CommandEngine.Create
            Dim wasInUndoScope = ce.IsInUndoScope
            If wasInUndoScope = False Then ce.BeginUndoScope()
            Dim removeColumnViewClassification As New Commands.RemoveColumnViewClassification(item, IncludedClassification(c))
            CommandEngine.Create.DoModelViewCommandWithUndo(item.Table.ModelView, removeColumnViewClassification)
            Dim c1 As New Commands.AddColumnViewClassification(item, ExcludedClassification(c))
            CommandEngine.Create.DoModelViewCommandWithUndo(item.Table.ModelView, c1)
            If wasInUndoScope = False Then ce.EndUndoScope()

        End If
    End Sub
    ''' <summary>
    ''' Batch form of ExcludeColumnView, with the same event suspension and undo scope handling as
    ''' IncludeColumnViews.
    ''' </summary>
    Public Shared Sub ExcludeColumnViews(items As IEnumerable(Of ColumnView))
        If items IsNot Nothing Then
            Dim columns = EnsureColumnViewCollection(items)
            If columns.Count Then
                Dim mv As DataModelView.ModelView = columns.First.Table.ModelView
                Dim c As Cube = mv.Cube
                Dim ce As CommandEngine = CommandEngine.Create
                Dim wasSuspendEvents = mv.IsSuspendedEvents
                If wasSuspendEvents = False Then mv.SuspendEvents(True)
                Dim wasInUndoScope = ce.IsInUndoScope
                If wasInUndoScope = False Then ce.BeginUndoScope()
                Dim removeColumnViewClassification As New Commands.RemoveColumnViewClassification(columns, IncludedClassification(c))
                ce.DoModelViewCommandWithUndo(columns.First.Table.ModelView, removeColumnViewClassification)
                Dim c1 = New Commands.AddColumnViewClassification(columns, ExcludedClassification(c))
                ce.DoModelViewCommandWithUndo(columns.First.Table.ModelView, c1)
                If wasInUndoScope = False Then ce.EndUndoScope()
                If wasSuspendEvents = False Then mv.ResumeEvents(False)
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Status is held per table; a column view whose table has no entry in the dictionary counts as
    ''' not included, so it reads as excluded.
    ''' </summary>
    Public Function IsColumnViewIncluded(item As ColumnView) As Boolean
        Dim includeExcludeStatus As TableViewIncludeStatus = Nothing
        If _tableIncludeExcludeStatusDictionary.TryGetValue(item.Table.Key.Value, includeExcludeStatus) Then
            Return includeExcludeStatus.IsIncludedColumn(item)
        Else
            Return False
        End If
    End Function
    Public Function IsColumnViewExcluded(item As ColumnView) As Boolean
        Return Not IsColumnViewIncluded(item)
    End Function
    ''' <summary>
    ''' True only when every column view of the group column is included; a group with no column
    ''' views gives True.
    ''' </summary>
    Public Function IsGroupColumnViewIncluded(item As RowViewGroupColumn) As Boolean
        For Each cw In item.ColumnViews
            If IsColumnViewIncluded(cw) = False Then
                Return False
            End If
        Next
        Return True
    End Function
    Public Function IsGroupColumnViewExcluded(item As RowViewGroupColumn) As Boolean
        Return Not IsGroupColumnViewIncluded(item)
    End Function
    ''' <summary>
    ''' Resolves the property against a single table when all in-scope rows of the group come from
    ''' that table. Example: rows from tables A, A give tableView A and the column check; rows from
    ''' A then B end the loop with inSameTable False, and the property counts as included. A group
    ''' with no rows also gives True.
    ''' </summary>
    Public Function IsGroupPropertyIncluded(item As RowGroupPropertyDefinition, groupView As RowViewGroup) As Boolean

        Dim tableView As TableView = Nothing
        Dim inSameTable As Boolean

        For Each rv In groupView.InScopeRows
            If tableView Is Nothing Then
                tableView = rv.Table
            Else
                If rv.Table Is tableView Then
                    Continue For
                Else
                    inSameTable = False
                    Exit For
                End If
            End If
            ' Reached only for the first row, because later rows from the same table jump to
            ' Continue For; the flag stays True until a row from a different table is found.
            inSameTable = True
        Next

        If inSameTable = False OrElse tableView Is Nothing Then tableView = Nothing
        If tableView IsNot Nothing Then
            Return IsGroupPropertyIncluded(item, tableView)

        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' A property with no matching column in the table counts as included.
    ''' </summary>
    Public Function IsGroupPropertyIncluded(item As RowGroupPropertyDefinition, tableView As TableView) As Boolean
        Dim c As ColumnView = Nothing
        If TryGetColumnViewForGroupProperty(item, tableView, c) Then
            Return IsColumnViewIncluded(c)
        Else
            Return True
        End If
    End Function
    Public Function IsGroupPropertyExcluded(item As RowGroupPropertyDefinition, tableView As TableView) As Boolean

        Return Not IsGroupPropertyIncluded(item, tableView)
    End Function
    ''' <summary>
    ''' Returns the first in-scope column, in InScopeColumns order, whose model column resolves a
    ''' type identity for the property's identity; only the success of that lookup decides the
    ''' match. columnView is left unchanged when nothing matches.
    ''' </summary>
    Public Function TryGetColumnViewForGroupProperty(item As RowGroupPropertyDefinition, tableView As TableView, ByRef columnView As ColumnView) As Boolean
        Dim pid As IdentityBase = Nothing
        For Each cv In tableView.InScopeColumns
            If Metadata.TryGetTypeIdentity(cv.ModelColumn, item.Identity, pid) Then
                columnView = cv
                Return True
            End If
        Next
        Return False
    End Function
#Region "Container Rows"
    Public Function GetContainerRows() As RowViewReadOnlyCollection
        Return GetContainerRowsInternal(Nothing)
    End Function
    Public Function GetIncludedContainerRows() As RowViewReadOnlyCollection
        Return GetContainerRowsInternal(True)
    End Function
    Public Function GetExcludedContainerRows() As RowViewReadOnlyCollection
        Return GetContainerRowsInternal(False)

    End Function
    ''' <summary>
    ''' Collects rows whose key value is in _containerRows, walking in-scope tables and their
    ''' in-scope rows in order. An included value of Nothing keeps all container rows, True keeps
    ''' only included ones, and False keeps only excluded ones. The result is handed out read-only.
    ''' </summary>
    Private Function GetContainerRowsInternal(included As Boolean?) As RowViewReadOnlyCollection
        Dim r As New RowViewCollection
        For Each tbv In _modelView.InScopeTables
            For Each rv In tbv.InScopeRows
                If _containerRows.Contains(rv.KeyValue) = True Then
                    If included Is Nothing Then
                        r.Add(rv)
                    Else
                        If included = True Then
                            If IsRowViewIncluded(rv) = True Then
                                r.Add(rv)
                            End If
                        Else
                            If IsRowViewExcluded(rv) = True Then
                                r.Add(rv)
                            End If
                        End If
                    End If
                End If
            Next
        Next
        Return r.AsReadOnly
    End Function

#End Region
End Class
