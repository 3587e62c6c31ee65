' Written for the build from the callers in ModelView.ReloadModel.vb/.ModelChangeResolution.vb/.RowEventsAndCounters.vb (ReloadModel, LoadModel, the in-scope
' table refresh, the scope getters), TableView (AddRowView, RemoveRowView) and
' ModelViewInscopeTableCollection (Add, Remove): the model view's table views are created the way
' TableView creates its column and row views (Before/GetNew/After hooks), the in-scope table collection
' reports additions and removals through the TableViewAdded/TableViewRemoved events, and row views are
' registered as the mother rows of their actors in the actor maps ModelView.AppearanceInfo.vb/.ActorFilters.vb read.
Namespace DataModelView

    Partial Public MustInherit Class ModelView

        Private Sub CreateTableViews()
            Dim view As TableView
            BeforeCreateTables()
            _actor3DRows = New ActorRowViewCollection
            _actor2DRows = New ActorRowViewCollection
            m_filteredInMotherRows3D = New FilteredInRowCollection
            m_filteredInMotherRows2D = New FilteredInRowCollection
            For Each modelTable As DataModel.Table In Model.Tables
                view = GetNewTable(modelTable)
                If view IsNot Nothing Then
                    _inScopeTables.Add(view)
                    ' A table view creates its row views itself; the model view registers them.
                    For Each row As RowView In view.InScopeRows
                        AddInScopeRow(row)
                    Next
                End If
            Next
            _inScopeTables.TrimExcess()
            AfterCreateTables(_inScopeTables)
        End Sub

        ''' <summary>
        ''' Records the position of every in-scope table view and, per table, of its row views.
        ''' </summary>
        Private Sub SetPositions()
            Dim tablePosition As Integer = 0
            Dim rowPosition As Integer
            For Each view As TableView In _inScopeTables
                _tablePositions(view.KeyValue) = tablePosition
                tablePosition += 1
                rowPosition = 0
                For Each row As RowView In view.InScopeRows
                    _rowPositions(row.KeyValue) = rowPosition
                    rowPosition += 1
                Next
            Next
        End Sub

        ''' <summary>
        ''' Loads the connected model's scope (table views, groups, actors) when it has not been loaded yet.
        ''' </summary>
        Private Sub EnsureSnapshots()
            If _inScopeTables Is Nothing AndAlso _model IsNot Nothing Then
                LoadModel(_model)
            End If
        End Sub

        ''' <summary>
        ''' Registers an in-scope row view as the mother row of its 3D and 2D actors (the first row
        ''' registered for an actor keeps it), and among the filtered-in mother rows when its table
        ''' view filters it in.
        ''' </summary>
        Friend Sub AddInScopeRow(ByVal row As RowView)
            Dim filteredIn As Boolean = row.Table.IsRowFilteredIn(row)
            If row.ModelRow.HasActors3D Then
                For Each key As Identification.Actor3DKey In row.ModelRow.ReferenceGeometry3D.ActorKeys
                    If TryRegisterActorRow(key.Value, row, _actor3DRows) AndAlso filteredIn Then
                        m_filteredInMotherRows3D(key.Value) = row
                    End If
                Next
            End If
            If row.ModelRow.HasActors2D Then
                For Each key As Identification.Actor2DKey In row.ModelRow.ReferenceGeometry2D.ActorKeys
                    If TryRegisterActorRow(key.Value, row, _actor2DRows) AndAlso filteredIn Then
                        m_filteredInMotherRows2D(key.Value) = row
                    End If
                Next
            End If
        End Sub

        ''' <summary>Drops the row view as the mother row of the actors it was registered for.</summary>
        Friend Sub RemoveInScopeRow(ByVal row As RowView)
            RemoveActorRow(row, _actor3DRows)
            RemoveActorRow(row, _actor2DRows)
        End Sub

        ''' <summary>Drops the row view from the filtered-in mother rows.</summary>
        Friend Sub RemoveFilteredInRow(ByVal row As RowView)
            RemoveActorRow(row, m_filteredInMotherRows3D)
            RemoveActorRow(row, m_filteredInMotherRows2D)
        End Sub

        Private Shared Sub RemoveActorRow(ByVal row As RowView, ByVal rows As Dictionary(Of Integer, RowView))
            If rows Is Nothing Then Return
            For Each keyValue As Integer In New List(Of Integer)(From entry In rows Where entry.Value Is row Select entry.Key)
                rows.Remove(keyValue)
            Next
        End Sub

        ''' <summary>The in-scope table view of the model table, or Nothing.</summary>
        Private Function GetView(ByVal modelTable As DataModel.Table) As TableView
            Dim view As TableView = Nothing
            _inScopeTables.TryGetTable(modelTable, view)
            Return view
        End Function

        ''' <summary>
        ''' Gives the table view a row view for each row of its model table (include) or drops its row
        ''' views (Not include).
        ''' </summary>
        Private Sub RefreshRowItems(ByVal view As TableView, ByVal include As Boolean)
            If include Then
                For Each modelRow As DataModel.Row In view.ModelTableRows
                    If Not view.InScopeRows.Contains(modelRow) Then view.AddRowView(modelRow)
                Next
            Else
                For Each row As RowView In New List(Of RowView)(view.InScopeRows)
                    view.RemoveRowView(row.KeyValue)
                Next
            End If
        End Sub

        Friend Sub NotifyScopeTableAdd(ByVal tableView As TableView)
            RaiseTableViewAdded(tableView)
        End Sub

        ''' <summary>
        ''' Returns whether the table view was filtered in, which the removed notice reports.
        ''' </summary>
        Friend Function NotifyScopeTableRemoving(ByVal tableView As TableView) As Boolean
            Return _filteredInTables IsNot Nothing AndAlso _filteredInTables.Contains(tableView)
        End Function

        Friend Sub NotifyScopeTableRemoved(ByVal tableKeyValue As Integer, ByVal wasFilteredIn As Boolean)
            RaiseTableViewRemoved(tableKeyValue, wasFilteredIn)
        End Sub

    End Class

End Namespace
