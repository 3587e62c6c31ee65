' Written for the build from the callers in ModelView.2/5.2 (ReloadModel, LoadModel) and
' ModelViewInscopeTableCollection (Add, Remove): the model view's table views are created the way
' TableView creates its column and row views (Before/GetNew/After hooks), and the in-scope table
' collection reports additions and removals through the TableViewAdded/TableViewRemoved events.
Namespace DataModelView

    Partial Public MustInherit Class ModelView

        Private Sub CreateTableViews()
            Dim view As TableView
            BeforeCreateTables()
            For Each modelTable As DataModel.Table In Model.Tables
                view = GetNewTable(modelTable)
                If view IsNot Nothing Then
                    _inScopeTables.Add(view)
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
