' Forwards data-model change notifications to this model view's in-scope table, column and
' row-group views. Row and reference-value additions go to each matching table view. A cell change
' reaches at most one column view. Group removal and replacement update the in-scope group
' collection.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Configuration
Imports System.ComponentModel
Imports Belritro.simplebim.Developer.Core.Application

Namespace DataModelView

    Partial Public MustInherit Class ModelView

#Region "Private Context Methods"

        ''' <summary>
        ''' Matching is by PartOfTable, so every view over the row's table gets the row, and a row
        ''' with no matching view is ignored.
        ''' </summary>
        Friend Sub RoutingToTableView(row As Row)
            For Each tv As TableView In (From mvw In InscopeTableCollection Where mvw.PartOfTable Is row.Table)
                tv.ProcRowAdded(row)
            Next
        End Sub

        ''' <summary>
        ''' Unlike row routing, this matches on each view's Table rather than PartOfTable.
        ''' </summary>
        Friend Sub RoutingToTableView(rfv As ReferenceValue)
            For Each tv As TableView In (From mvw In InscopeTableCollection Where mvw.Table Is rfv.Table)
                tv.ProcRowValueAdded(rfv)
            Next
        End Sub


        Friend Sub RoutingToTableView(cve As CellValueChangeEventArgs)
            Dim tview As TableView = Nothing
            If InscopeTableCollection.TryGet(cve.Table, tview) Then
                Dim cview As ColumnView = Nothing
                ' The column view must wrap the exact column object in its table that has the
                ' change's transient reference id; if no such column exists, FirstOrDefault gives
                ' Nothing and the change is dropped.
                If tview.InscopeColumns.TryGetColumn(cve.Column, cview) AndAlso cview.PartOfColumn Is (From cl In tview.PartOfTable.ColumnCollection Where cl.TransientRefId.Equals(cve.Column.TransientRefId)).FirstOrDefault Then
                    cview.ProcCellValueChanged(cve)
                End If
            End If
        End Sub

        Friend Sub RoutingToRowViewGroups(rge As RowGroupRemovedEventArgs)
            Me.InscopeGroupCollection.Remove(rge.RowGroup)
        End Sub
        Friend Sub RoutingToRowViewGroups(rge As RowGroupReplacedEventArgs)
            Dim rowgv As RowViewGroup = Nothing
            ' A group that is not in scope is skipped, so replacement never adds a group.
            If Me.InscopeGroupCollection.TryGetValue(rge.RowGroup.TransientRefId, rowgv) Then
                rowgv.ProcGroupReplaced(rge.RowGroup)
            End If
        End Sub


#End Region

#Region "Events for Table/Property View changes"





#Region "Classification respective add/Remove more detailed Events"


#End Region

#Region "RowView Events"


#End Region

#Region "RowView Group Events"


#End Region

#End Region



        Private _SuspendEventTimes As Boolean
        Private _SuspendCollectEvents As Boolean
        Private _CollectedModelChangedEvent As ModelViewChangeEventArgs
        Private _IsInEventsClearing As Boolean


    End Class
End Namespace
