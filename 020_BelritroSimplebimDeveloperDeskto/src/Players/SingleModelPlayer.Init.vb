Namespace Players

Partial Public Class SingleModelPlayer

    ''' <summary>
    ''' Start state, set by the constructor: no palette broker yet (the frame hands it in through
    ''' SetPaletteInstanceBroker) and empty table, column and row selections, which the selection
    ''' members read before anything is selected.
    ''' </summary>
    Private Sub InitPaletteInstances()
        _paletteInstanceBroker = Nothing
        _tableViewSelection = New Core.DataCube.DataModelView.TableViewCollection
        _columnViewSelection = New Core.DataCube.DataModelView.ColumnViewCollection
        _rowViewSelection = New Core.DataCube.DataModelView.RowViewCollection
    End Sub

    ''' <summary>
    ''' The active model changed: the stored row selection is applied again, so rows the change
    ''' disposed or filtered out of the active view are reported as gone.
    ''' </summary>
    Private Sub OnActiveModelViewSelectionChanged()
        SetRowViewSelection(_rowViewSelectionSource, New Core.DataCube.DataModelView.RowViewCollection(_rowViewSelection), Nothing)
    End Sub

End Class

    ''' <summary>
    ''' Suppression of runtime-integration notices (drag-drop landings) for a player, written from
    ''' its one caller (SingleModelPlayer.NotifyDragDropLanded). Nothing in the program switches it
    ''' on, so it answers False.
    ''' </summary>
    Friend NotInheritable Class RuntimeIntegrationSuppressor
        Friend Shared Function IsActive(player As SingleModelPlayer) As Boolean
            Return False
        End Function
    End Class

End Namespace
