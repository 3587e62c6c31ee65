' Answers include/exclude queries about rows and table views, and moves rows between the included,
' excluded and not-decided-yet classifications. Table queries look up a per-table status in
' _tableIncludeExcludeStatusDictionary, keyed by the table view's key value. When a table is not
' in that dictionary, the queries give -1, False or an empty collection. Each shared Classify
' method removes the two other classifications from the rows and then adds the target one, each
' step as an undoable model view command. All three steps go into one undo scope, or into the
' caller's scope if one is already open.
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Extensions
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Libraries.DC
Imports Belritro.Simplebim.Developer.Core.Math
Imports System.Collections.Generic
Imports System.Linq

Partial Public Class IncludeExcludeEngine

    ''' <summary>
    ''' False when the engine's default property rejects the row. Otherwise True when the row's
    ''' table carries any of five identities: space, building storey, building, site or project.
    ''' </summary>
    Public ReadOnly Property IsSpatialContainerRow(item As RowView) As Boolean
        Get
            If Not Me(item) Then
                Return False
            End If
            Dim tableIdentities = item.Table.Identities
            If tableIdentities.Contains(_spaceIdentity) OrElse tableIdentities.Contains(_buildingStoreyIdentity) OrElse tableIdentities.Contains(_buildingIdentity) OrElse tableIdentities.Contains(_siteIdentity) Then
                Return True
            Else
                Return tableIdentities.Contains(_projectIdentity)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The port identity is looked up from Model on the first read only and is cached in
    ''' _portIdentity. Later reads return the cached identity without a new lookup.
    ''' </summary>
    Public ReadOnly Property DistributionPortIdentity As IdentityBase
        Get
            If _portIdentity Is Nothing Then
                _portIdentity = Identities.GetIdentity(IdentityEnum.IfcDistributionPortKey, Model)
            End If
            Return _portIdentity

        End Get
    End Property

    ''' <summary>
    ''' The three private key properties only hand out fields set elsewhere in the class and compute
    ''' nothing.
    ''' </summary>
    Private ReadOnly Property IncludedClassificationKey As ClassificationKey
        Get
            Return _includedClassificationKey
        End Get
    End Property

    Private ReadOnly Property ExcludedClassificationKey As ClassificationKey
        Get
            Return _excludedClassificationKey
        End Get
    End Property

    Private ReadOnly Property NotDecidedYetClassificationKey As ClassificationKey
        Get
            Return _notDecidedYetClassificationKey
        End Get
    End Property

    ''' <summary>
    ''' A result of -1 means the table view has no status entry. This is different from 0, which is
    ''' a tracked table that has no rows.
    ''' </summary>
    Public Function TableViewRowCount(item As TableView) As Integer
        Dim tableViewIncludeStatus As TableViewIncludeStatus = Nothing
        If Not _tableIncludeExcludeStatusDictionary.TryGetValue(item.Key.Value, tableViewIncludeStatus) Then
            Return -1
        End If
        Return tableViewIncludeStatus.RowCount
    End Function

    ''' <summary>
    ''' Tests IncludedRowCount above zero, while IsTableViewIncluded asks the status for
    ''' HasIncludedRows. Both give False for an untracked table view.
    ''' </summary>
    Public ReadOnly Property TableViewHasIncludedRows(item As TableView) As Boolean
        Get
            Dim tableViewIncludeStatus As TableViewIncludeStatus = Nothing
            If Not _tableIncludeExcludeStatusDictionary.TryGetValue(item.Key.Value, tableViewIncludeStatus) Then
                Return False
            End If
            Return tableViewIncludeStatus.IncludedRowCount > 0
        End Get
    End Property

    Public Function TableViewIncludedRowCount(item As TableView) As Integer
        Dim tableViewIncludeStatus As TableViewIncludeStatus = Nothing
        If Not _tableIncludeExcludeStatusDictionary.TryGetValue(item.Key.Value, tableViewIncludeStatus) Then
            Return -1
        End If
        Return tableViewIncludeStatus.IncludedRowCount
    End Function

    ''' <summary>
    ''' For an untracked table view this returns a new empty read-only collection instead of
    ''' Nothing, so callers can iterate the result without a null check.
    ''' </summary>
    Public Function TableViewIncludedRows(item As TableView) As RowViewReadOnlyCollection
        Dim tableViewIncludeStatus As TableViewIncludeStatus = Nothing
        If _tableIncludeExcludeStatusDictionary.TryGetValue(item.Key.Value, tableViewIncludeStatus) Then
            Return tableViewIncludeStatus.GetIncludedRows
        End If
        Return New RowViewReadOnlyCollection(New RowViewCollection)
    End Function

    Public ReadOnly Property IsTableViewIncluded(item As TableView) As Boolean
        Get
            Dim tableViewIncludeStatus As TableViewIncludeStatus = Nothing
            If Not _tableIncludeExcludeStatusDictionary.TryGetValue(item.Key.Value, tableViewIncludeStatus) Then
                Return False
            End If
            Return tableViewIncludeStatus.HasIncludedRows
        End Get
    End Property


    Public Event RowViewIncludeStatusChangedInternal As RowViewIncludeStatusChangedInternalEventHandler


    ''' <summary>
    ''' Internal subscribers receive the same sender and arguments before public subscribers do, so
    ''' internal state can update before outside handlers react.
    ''' </summary>
    Private Sub RaiseRowViewIncludeStatusChanged(sender As IncludeExcludeEngine, e As RowViewIncludeStatusChangedEventArgs)
        RaiseEvent RowViewIncludeStatusChangedInternal(sender, e)
        RaiseEvent RowViewIncludeStatusChanged(sender, e)

    End Sub

    ''' <summary>
    ''' A Nothing row is ignored, and in that case no undo scope is opened.
    ''' </summary>
    Public Shared Sub ClassifyRowViewAsIncluded(item As RowView)
        If item Is Nothing Then
            Exit Sub
        End If

        Dim cube = item.Table.Cube

        Dim engine = CommandEngine.Create()
        Dim undoScopeWasActive As Boolean
        ' The scope is opened only when none is active, and the flag records this. Only the call
        ' that opened the scope closes it, so nested classify calls add to the caller's single
        ' undo step.
        If engine.IsInUndoScope Then
            'mame pokracovat v stavajicim scope'
            undoScopeWasActive = True
        Else
            undoScopeWasActive = False
            engine.BeginUndoScope()
        End If

        ' The excluded and not-decided-yet classifications are removed before the included one is
        ' added. This keeps the row from holding a conflicting classification next to the new one.
        ' Each command is undoable, and all three undo together inside the scope.
        Dim command As New RemoveRowViewClassification(item, ExcludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, command)

        command = New RemoveRowViewClassification(item, NotDecidedYetClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, command)

        Dim cmd As New AddRowViewClassification(item, IncludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, cmd)

        If Not undoScopeWasActive Then
            engine.EndUndoScope()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the single-row version, applied to a set of rows with one command per step.
    ''' </summary>
    Public Shared Sub ClassifyRowViewsAsIncluded(items As IEnumerable(Of RowView))
        If items Is Nothing Then
            Exit Sub
        End If

        Dim rowViews As RowViewCollection
        ' A RowViewCollection is used as it is. Any other sequence is copied into a new
        ' collection, which the commands then receive.
        If TypeOf items Is RowViewCollection Then
            rowViews = CType(items, RowViewCollection)
        Else
            rowViews = New RowViewCollection(items)
        End If

        ' An empty input returns before an undo scope is opened, so nothing is recorded.
        If rowViews.Count = 0 Then
            Exit Sub
        End If

        ' The cube, and later the table for the remove commands, come from the first row. The
        ' batch is therefore expected to hold rows of that one table.
        Dim cube = rowViews.First.Table.Cube


        Dim engine = CommandEngine.Create()
        Dim undoScopeWasActive As Boolean
        If engine.IsInUndoScope Then
            'mame pokracovat v stavajicim scope'
            undoScopeWasActive = True
        Else
            undoScopeWasActive = False
            engine.BeginUndoScope()
        End If

        ' The remove commands take the first row's table together with the row collection. The add
        ' command takes only the collection.
        Dim command As New RemoveRowViewClassification(rowViews.First.Table, ExcludedClassification(cube), rowViews)
        CommandEngine.Create().DoModelViewCommandWithUndo(items.First.Table.ModelView, command)

        command = New RemoveRowViewClassification(rowViews.First.Table, NotDecidedYetClassification(cube), rowViews)
        CommandEngine.Create().DoModelViewCommandWithUndo(items.First.Table.ModelView, command)

        Dim cmd As New AddRowViewClassification(rowViews, IncludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(items.First.Table.ModelView, cmd)


        If Not undoScopeWasActive Then
            engine.EndUndoScope()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ClassifyRowViewAsIncluded. The included and not-decided-yet classifications are
    ''' removed, then excluded is added.
    ''' </summary>
    Public Shared Sub ClassifyRowViewAsExcluded(item As RowView)
        If item Is Nothing Then
            Exit Sub
        End If

        Dim cube = item.Table.Cube

        ' Same scope handling as the other classify methods. An outer scope is joined rather than
        ' closed here.
        Dim engine = CommandEngine.Create()
        Dim undoScopeWasActive As Boolean
        If engine.IsInUndoScope Then
            'mame pokracovat v stavajicim scope'
            undoScopeWasActive = True
        Else
            undoScopeWasActive = False
            engine.BeginUndoScope()
        End If

        Dim command As New RemoveRowViewClassification(item, IncludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, command)

        command = New RemoveRowViewClassification(item, NotDecidedYetClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, command)


        Dim cmd As New AddRowViewClassification(item, ExcludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, cmd)

        If Not undoScopeWasActive Then
            engine.EndUndoScope()
        End If

    End Sub

    Public Shared Sub ClassifyRowViewsAsExcluded(items As IEnumerable(Of RowView))
        'm_TU3_must_exclude_remove_all_other_classifications
        If items Is Nothing Then
            Exit Sub
        End If

        ' Batch form of exclusion. Non-collection input is copied, empty input exits with no undo
        ' scope, and the first row supplies the cube and table.
        Dim rowViews As RowViewCollection
        If TypeOf items Is RowViewCollection Then
            rowViews = CType(items, RowViewCollection)
        Else
            rowViews = New RowViewCollection(items)
        End If

        If rowViews.Count = 0 Then
            Exit Sub
        End If
        Dim cube = rowViews.First.Table.Cube

        Dim engine = CommandEngine.Create()
        Dim undoScopeWasActive As Boolean
        If engine.IsInUndoScope Then
            'mame pokracovat v stavajicim scope'
            undoScopeWasActive = True
        Else
            undoScopeWasActive = False
            engine.BeginUndoScope()
        End If
        ' The included classification is removed first, then not-decided-yet, and only then is
        ' excluded added. With this order, no selected row keeps another classification in this
        ' set beside excluded.
        Dim command As New RemoveRowViewClassification(rowViews.First.Table, IncludedClassification(cube), rowViews)
        CommandEngine.Create().DoModelViewCommandWithUndo(items.First.Table.ModelView, command)

        command = New RemoveRowViewClassification(rowViews.First.Table, NotDecidedYetClassification(cube), rowViews)
        CommandEngine.Create().DoModelViewCommandWithUndo(items.First.Table.ModelView, command)

        Dim cmd As New AddRowViewClassification(rowViews, ExcludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(items.First.Table.ModelView, cmd)

        ' The scope is closed only if this call opened it. A caller's outer scope stays open for
        ' its own later commands.
        If Not undoScopeWasActive Then
            engine.EndUndoScope()
        End If
    End Sub

    ''' <summary>
    ''' Moves a row back to undecided. The included and excluded classifications are removed, then
    ''' not-decided-yet is added, all in one undo scope. A Nothing row does nothing.
    ''' </summary>
    Public Shared Sub ClassifyRowViewAsNotDecidedYet(item As RowView)
        If item Is Nothing Then
            Exit Sub
        End If

        Dim cube = item.Table.Cube

        Dim engine = CommandEngine.Create()
        Dim undoScopeWasActive As Boolean
        If engine.IsInUndoScope Then
            'mame pokracovat v stavajicim scope'
            undoScopeWasActive = True
        Else
            undoScopeWasActive = False
            engine.BeginUndoScope()
        End If
        ' Both definite classifications are removed before the undecided one is added. This stops
        ' the row from appearing both decided and undecided.
        Dim command As New RemoveRowViewClassification(item, IncludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, command)
        command = New RemoveRowViewClassification(item, ExcludedClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, command)


        Dim cmd As New AddRowViewClassification(item, NotDecidedYetClassification(cube))
        CommandEngine.Create().DoModelViewCommandWithUndo(item.Table.ModelView, cmd)

        ' The scope closes here only when this call opened it. Undoing the scope then reverts all
        ' three classification commands at once.
        If Not undoScopeWasActive Then
            engine.EndUndoScope()
        End If

    End Sub

End Class
