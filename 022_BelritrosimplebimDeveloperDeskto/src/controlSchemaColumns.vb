' Lists the filtered-in columns of one table view in a grid, with each data row's Tag holding its
' ColumnView. A table reaches the panel by being dragged onto the grid, and ColInTo_Grids then
' stores it in the TableView field and refills the data source. When the player activates a model
' view or its configuration changes, the panel refills for the stored table if the active view
' still contains it, and clears otherwise. Selecting one row sends that column to the player as
' the column selection, and dragging it starts a link drag. SetPlayer must come before player
' events arrive, and Unload clears the grid, drops the table and player, and sets the close flag.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView

Public Class controlSchemaColumns
    Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule
#Region "Declarations"

    ''' <summary>
    ''' Filled lazily by InstanceGuid on first read, so each instance keeps one id while the module
    ''' Guid stays fixed.
    ''' </summary>
    Private _instanceGuid As System.Guid

    ''' <summary>
    ''' WithEvents ties the Handles clauses below to whichever player SetPlayer assigns, and setting
    ''' it to Nothing in Unload detaches them.
    ''' </summary>
    Private WithEvents _modelPlayer As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer

    ''' <summary>
    ''' Table whose columns are shown. Only ColInTo_Grids sets it to a table, and the player
    ''' handlers reload from it.
    ''' </summary>
    Private TableView As TableView
    ''' <summary>
    ''' True after Unload and false after SetPlayer; the player handlers return early while it is
    ''' set.
    ''' </summary>
    Private blnClose As Boolean

#End Region

#Region "PaletteModule"
    Public ReadOnly Property Guid() As System.Guid Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Guid
        Get
            ' Identifies the module type and is the same for every instance, unlike InstanceGuid.
            Return New System.Guid("2EFA9C20-EA8D-4932-9DB2-FF93E4278FE1")
        End Get
    End Property

    Public ReadOnly Property InstanceGuid() As System.Guid Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.InstanceGuid
        Get
            ' Empty is the field's default value, so the first read generates the id and later
            ' reads return the same one.
            If _instanceGuid = System.Guid.Empty Then
                _instanceGuid = System.Guid.NewGuid()
            End If
            Return _instanceGuid
        End Get
    End Property

    Public Shadows ReadOnly Property Enabled() As Boolean Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public Shadows ReadOnly Property Name() As String Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Name
        Get
            Return "Schema Columns"
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Description
        Get
            Return "Columns of the selected table"
        End Get
    End Property

    Public ReadOnly Property Image() As System.Drawing.Bitmap Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public Sub SetPlayer(ByVal modelPlayer As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer) Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.SetPlayer
        _modelPlayer = modelPlayer
        ' Clearing the flag lets the player handlers run again after an earlier Unload.
        blnClose = False
    End Sub

    Public ReadOnly Property UserControl() As System.Windows.Forms.UserControl Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.UserControl
        Get
            Return Me
        End Get
    End Property

    Public Shadows Sub Load() Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Load
    End Sub
#End Region

#Region "Unload"
    Public Sub Unload() Implements Belritro.Simplebim.Developer.Desktop.IPaletteModule.Unload
        ' The grid is cleared first so that no rows keep references to column views of the
        ' released table.
        Call ugColumns_Clear()
        TableView = Nothing
        _modelPlayer = Nothing
        blnClose = True
    End Sub


#End Region


#Region "PlayerHandling"
    Private Sub _modelPlayer_ModelViewActivated(ByVal sender As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer, ByVal e As Belritro.Simplebim.Developer.Desktop.Players.ModelViewActivateEventArgs) Handles _modelPlayer.ModelViewActivated
        ' Unload sets this flag, so the grid is not reloaded until a player is set again.
        If blnClose = True Then Exit Sub
        ' No table has been chosen yet, so there is nothing to show and the grid is cleared.
        If Not (TableView Is Nothing) Then

            ' The stored table's key is looked up in the newly active view. A Nothing result means
            ' the table is filtered out there, so the grid is cleared rather than left showing old
            ' columns.
            If Not (_modelPlayer.ActiveModelView.ModelView.FilteredInTables.Item(TableView.Key) Is Nothing) Then
                Call ColInTo_Grids(TableView)
            Else
                Call ugColumns_Clear()
            End If
        Else
            Call ugColumns_Clear()
        End If
    End Sub

    'Reload the grid whenthe modelview was changed in one of the taskpanes
    Private Sub _modelPlayer_ActiveModelViewConfigurationChanged(ByVal sender As Belritro.Simplebim.Developer.Desktop.Players.SingleModelPlayer, ByVal e As System.EventArgs) Handles _modelPlayer.ActiveModelViewConfigurationChanged
        ' Unload sets this flag, so the grid is not reloaded until a player is set again.
        If blnClose = True Then Exit Sub
        If Not (TableView Is Nothing) Then
            ' Same test as on activation: reload only while the active view still contains the
            ' table.
            If Not (_modelPlayer.ActiveModelView.ModelView.FilteredInTables.Item(TableView.Key) Is Nothing) Then
                Call ColInTo_Grids(TableView)
                Exit Sub
            Else
                Call ugColumns_Clear()
            End If
        Else
            Call ugColumns_Clear()

        End If
    End Sub

#End Region

#Region "GridActions"
    Private Sub ugColumns_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugColumns.AfterSelectChange
        Dim columnView As ColumnView
        ' Only a single-row selection is passed on; zero or several selected rows leave the
        ' player's column selection unchanged.
        If (ugColumns.Selected.Rows.Count = 1) Then
            ' The grid row's ListObject is the data source row, whose Tag ColInTo_Grids set to the
            ' ColumnView.
            columnView = CType(CType(ugColumns.Selected.Rows(0).ListObject, Infragistics.Win.UltraWinDataSource.UltraDataRow).Tag, ColumnView)
            _modelPlayer.SetColumnViewSelection(New ColumnViewCollection(columnView))
        End If
    End Sub

    Private Sub ugColumns_SelectionDrag(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ugColumns.SelectionDrag
        If ugColumns.Selected.Rows.Count = 1 Then
            Dim columnView As ColumnView
            columnView = CType(CType(ugColumns.Selected.Rows(0).ListObject, Infragistics.Win.UltraWinDataSource.UltraDataRow).Tag, ColumnView)
            ' Wrapping the column lets other panes read it back through
            ' SingleModelPlayer.GetDragDropWrapper, the same call this control uses for drops.
            Dim dragDropWrapper As New DragDropWrapper(columnView)
            ugColumns.DoDragDrop(dragDropWrapper, DragDropEffects.Link)
        End If
    End Sub

    Private Sub ugColumns_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ugColumns.DragEnter
        ' Only wrappers that carry a table get a Link effect, so a column dragged from this grid
        ' cannot be dropped back onto it.
        Dim dragDropWrapper As DragDropWrapper = SingleModelPlayer.GetDragDropWrapper(e.Data)

        If (dragDropWrapper Is Nothing) Then
            e.Effect = DragDropEffects.None

        Else
            If Not dragDropWrapper.HasTable Then
                e.Effect = DragDropEffects.None
            Else
                e.Effect = DragDropEffects.Link

            End If
        End If
    End Sub

    Private Sub ugColumns_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ugColumns.DragDrop
        Dim dragDropWrapper As DragDropWrapper = SingleModelPlayer.GetDragDropWrapper(e.Data)
        If dragDropWrapper Is Nothing Then
            Exit Sub
        End If
        ' A wrapper without a table is ignored; otherwise the dropped table becomes the shown
        ' table.
        If dragDropWrapper.HasTable Then
            Call ColInTo_Grids(dragDropWrapper.Table)
        End If
    End Sub

#End Region

#Region "Helper"

    ''' <summary>
    ''' Empties the rows and the caption but leaves TableView as it is.
    ''' </summary>
    Private Sub ugColumns_Clear()
        udsColumns.Rows.Clear()
        usbColumns.Text = ""
    End Sub


    Private Sub ColInTo_Grids(ByVal view As TableView)
        Dim row As Infragistics.Win.UltraWinDataSource.UltraDataRow

        ' Storing the view here is what lets later player events reload this table.
        TableView = view
        ' The grid is cleared before the caption is set, because clearing also blanks the caption.
        Call ugColumns_Clear()
        usbColumns.Text = "Columns in " & view.Name

        For Each c As ColumnView In view.FilteredInColumns
            row = udsColumns.Rows.Add()
            row.Tag = c
            row("Column-Name") = c.Name

            row("Type-Name") = c.ModelColumn.ToString
            Dim strType As String
            ' Example: a non-empty StringColumn with SingleValue distribution and no available
            ' values shows "Constant (empty)". An empty column view shows "Self", and a non-string
            ' column shows "Undefined Type".
            If c.IsEmpty Then
                strType = "Self"
            Else
                If TypeOf c.ModelColumn Is Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.StringColumn Then
                    Dim tmpColumn As Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns.StringColumn
                    tmpColumn = c.ModelColumn
                    Select Case tmpColumn.ValueDistribution
                        Case ValueDistributionType.MultipleValues
                            strType = "Combinatorial"

                        Case ValueDistributionType.SingleValue
                            strType = "Constant"

                        Case Else
                            strType = "Undefined"
                    End Select
                    ' The suffix is added to whichever distribution label was chosen, including
                    ' "Undefined".
                    If tmpColumn.ValueAvailability = ValueAvailablityType.None Then
                        strType = strType & " (empty)"
                    End If

                Else
                    strType = "Undefined Type"

                End If
            End If
            row("Value-Distribution") = strType
        Next

        ' Resizing runs after all rows are added and measures visible rows only, so widths fit the
        ' rows currently on screen.
        For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In ugColumns.DisplayLayout.Bands(0).Columns
            c.PerformAutoResize(Infragistics.Win.UltraWinGrid.PerformAutoSizeType.VisibleRows)

        Next
    End Sub
#End Region

End Class
