' Handles the list of 3D object picks and the status bar of the palette. A query dropped on
' tree3DObjects becomes a PickSolver in DragOthers_DropNode, is added as a row of
' UltraDataSource3D and is linked to the matching DDO_3Dobject grid row through its Tag.
' rowToolbar_SelectionChanged later reads that Tag to record the active pick's name under
' "3DActualSelection". The move methods cycle the active grid row with wrap-around, panel clicks
' are dispatched on the panel key, and the hover handler uses ToolTipUn so that the
' "information3D" tooltip is shown once on entering and reset once on leaving.
Imports System.ComponentModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Math
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Desktop.UIElements
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolTip
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.Connectors

' Members of palette3DBase.ToolTipFields from another version: nothing reachable calls them and they are built on names defined nowhere; kept out of the build (README).

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase

    ''' <summary>
    ''' String value items become expander samples and a comma-separated filter text, e.g. values A
    ''' and B give "A, B". A table instance item, unless Control is exactly the held modifier,
    ''' replaces any earlier one and makes the solver table-based, named like "A, B (table name)";
    ''' without one the solver is built from the filter text alone, with candidates left Nothing.
    ''' </summary>
    Private Sub DragOthers_DropNode(query As ModelRowQuery)
        Dim solver As IPickSolver
        Dim solverName As String
        Dim row As UltraDataRow
        Dim identityItem As TableIdentityQueryItem = Nothing
        Dim instanceItem As TableInstanceQueryItem = Nothing
        Dim filterText As String = String.Empty
        Dim candidates As CandidateSolver = Nothing
        Dim table As TableView = Nothing
        Dim expander As New SampleExpander(SampleExpansionType.All)

        For Each item As QueryItemBase In query.QueryItems
            If TypeOf item Is StringValueQueryItem Then
                Dim valueItem As StringValueQueryItem = CType(item, StringValueQueryItem)
                expander.AddSample(valueItem.Value)
                If Not String.IsNullOrEmpty(filterText) Then
                    filterText = String.Format("{0}, ", filterText)
                End If
                filterText = String.Format("{0}{1}", filterText, valueItem.Value.ToString())
            ElseIf TypeOf item Is TableInstanceQueryItem Then
                If Not ModifierKeys = Keys.Control AndAlso Not ModifierKeys = Keys.ControlKey Then
                    instanceItem = CType(item, TableInstanceQueryItem)
                    table = CType(myhdUserKontext.CurrentModel.DataCube.ModelView.GetTableView(instanceItem.TableId), TableView)
                    identityItem = New TableIdentityQueryItem(CType(table.Identity, IdentityBase))
                End If
            End If
        Next

        If identityItem Is Nothing Then
            solver = New PickSolver(filterText, "query", False, candidates, expander)
        Else
            solver = New PickSolver(String.Format("{0} ({1})", filterText, table.Name), "query", CType(identityItem, TableQueryItem), expander)
        End If

        solverName = solver.Name
        row = CType(Me.UltraDataSource3D.Rows.Add(), UltraDataRow)
        row.SetCellValue("name3D", solverName)

        ' The grid row is found by the data row's Index, so the grid and the data source must list
        ' rows in the same order for the Tag to land on the new pick.
        Dim gridRow As UltraGridRow = Me.DDO_3Dobject.Rows(row.Index)
        gridRow.Tag = solver
        gridRow.ToolTipText = solver.Description

        Me.updatePickList()
        ' The last grid row is activated after updatePickList, which is the new pick while the
        ' rows keep that order.
        Me.DDO_3Dobject.ActiveRow = Me.DDO_3Dobject.Rows(Me.DDO_3Dobject.Rows.Count - 1)
    End Sub

    Private Sub quickSelect_Click(a As Object, e As EventArgs)
        Me.triggerChain(TriggerType.quickSelectOpen, 0, Nothing, String.Empty)
    End Sub

    Private Sub tree3DObjects_DragDrop(ByVal a As Object, ByVal e As System.Windows.Forms.DragEventArgs)
#If Not XBRAPP Then

        Dim w As DragDropWrapper = e.Data.GetData(GetType(DragDropWrapper))
        ' The query is passed on only when i_Selection_instance accepts the wrapper taken from the
        ' drag data.
        If i_Selection_instance(w) Then
            Dim query As ModelRowQuery = CType(w.Query, ModelRowQuery)
            DragOthers_DropNode(query)
        End If
#End If
    End Sub

    Private Sub tree3DObjects_DragOver(ByVal a As Object, ByVal e As System.Windows.Forms.DragEventArgs)
#If Not XBRAPP Then

        ' The drop is refused when no DragDropWrapper is present or its modelID equals
        ' defaultModule; otherwise Link is set only when i_Selection_instance accepts it, and the
        ' effect is left unchanged if it does not.
        Dim neco As DragDropWrapper = e.Data.GetData(GetType(DragDropWrapper))
        If neco Is Nothing Then
            e.Effect = DragDropEffects.None
            Return
        End If
        Dim modID As Guid = neco.modelID

        If modID.Equals(defaultModule) Then
            e.Effect = DragDropEffects.None
            Return
        End If

        If i_Selection_instance(neco) Then
            e.Effect = DragDropEffects.Link
        End If
#End If
    End Sub

    Private Sub rowToolbar_SelectionChanged(a As Object, e As RowSelectedEventArgs)

        ' Row 0 stands for the plain selection: it clears itemSelection and stores "selection",
        ' while a later row with a Tag stores its solver's name and keeps it in lastSelection.
        If Me.DDO_3Dobject.ActiveRow IsNot Nothing Then

            If Me.DDO_3Dobject.ActiveRow.Index = 0 Then
                itemSelection = False
            Else
                itemSelection = True
            End If

            If Me.DDO_3Dobject.ActiveRow.Index = 0 Then
                myhdUserKontext.ChangeValue("3DActualSelection", "selection")
            ElseIf Me.DDO_3Dobject.ActiveRow.Tag IsNot Nothing Then
                myhdUserKontext.ChangeValue("3DActualSelection", CType(Me.DDO_3Dobject.ActiveRow.Tag, IPickSolver).Name)
                lastSelection = CType(Me.DDO_3Dobject.ActiveRow.Tag, IPickSolver).Name
            End If
        End If

        ' Visible components are removed from the scene only when an engine exists and busy is
        ' False.
        If Me.Engine3D Is Nothing Then
            Exit Sub
        End If

        If busy Then
            Exit Sub
        End If

        Me.Engine3D.scene.removeAllVisibleComponent()

    End Sub

    Friend Sub moveActualPositionNext()

        Dim position As Integer
        ' Needs an active row, as a Nothing ActiveRow raises NullReferenceException; stepping past
        ' the last row wraps to row 0, e.g. with 4 rows index 3 moves to 0, using the row count of
        ' DataSource3D.
        position = Me.DDO_3Dobject.ActiveRow.Index + 1

        If position > Me.DataSource3D.Rows.Count - 1 Then position = 0
        Me.DDO_3Dobject.ActiveRow = Me.DDO_3Dobject.Rows(position)

    End Sub

    Friend Sub moveActualPositionPrevious()

        Dim position As Integer
        ' Stepping back from row 0 gives -1, which wraps to the last row, e.g. index 3 when there
        ' are 4 rows.
        position = Me.DDO_3Dobject.ActiveRow.Index - 1

        If position = -1 Then position = Me.DataSource3D.Rows.Count - 1
        Me.DDO_3Dobject.ActiveRow = Me.DDO_3Dobject.Rows(position)

    End Sub

    Private Sub stsbr_MainMenuStatus_PanelClick(a As Object, e As PanelEventArgs)
        Dim kategory As String
        kategory = e.Panel.Key
        ' Panels are matched by Key and any other key is ignored; the "menu" panel's text is read
        ' for setup3DObjectScript before clearMenuStatus runs.
        Select Case kategory
            Case "faces"
                Me.view34C1()
            Case "usecube3D"
                Me.setAllModelsOnScreen()
            Case "marked3Dangle"
                Me.quickSelect.useQuickSelectAngle()
            Case "menu"
                Me.setup3DObjectScript(Me.stsbr_MainMenuStatus.Panels("menu").Text)
                Me.clearMenuStatus()
        End Select
    End Sub

    Private Sub tree3DObjects_MouseHover(a As Object, e As MouseEventArgs)
        Dim mousePos As Point
        Dim panelRect As Rectangle
        Dim text As UltraToolTipInfo
        Dim newImage As System.Drawing.Image

        mousePos = New Point(e.X, e.Y)
        ' A panel without a UIElement has no rectangle to test, so the hover does nothing.
        If Me.stsbr_MainMenuStatus.Panels("information3D").UIElement Is Nothing Then Exit Sub
        panelRect = Me.stsbr_MainMenuStatus.Panels("information3D").UIElement.Rect

        ' ToolTipUn makes entering the panel show the tooltip once and leaving it reset once; the
        ' display style in effect on entering is kept in toolTipEnter and restored on leaving.
        If panelRect.Contains(mousePos) Then
            If Me.ToolTipUn Then Exit Sub
            Me.ToolTipUn = True
            toolTipEnter = Me.UltraToolTipManager1.DisplayStyle

            text = New UltraToolTipInfo
            text.ToolTipTextStyle = ToolTipTextStyle.Formatted
            text.ToolTipImage = ToolTipImage.Custom
            text.ToolTipImageCustom = My.Resources.msg_information

            Dim defaultImage As System.Drawing.Image = My.Resources.blank16
            ' The customized image, with blank16 as fallback, is placed in the formatted text
            ' through ImageCustomizer.ToFormattedTag.
            newImage = CType(myhdUserKontext.Runtime.ImageCustomizer, ImageCustomizer).GetCustomizedImage("msg_information.png", ImageSize.Small, defaultImage)
            text.ToolTipTextFormatted = "<b>OBJEKTY</b> " & ImageCustomizer.ToFormattedTag(newImage) & "<n><i>V tomto zobrazení je možno" & vbCrLf & " a) Nastavovať viditelnosť objektov" & vbCrLf & " b) Zobrazovať databázové a zistené informácie"
            text.Enabled = DefaultableBoolean.True

            Me.UltraToolTipManager1.ToolTipTitle = "OBJEKTY"
            Me.UltraToolTipManager1.DisplayStyle = ToolTipDisplayStyle.Office2007
            Me.UltraToolTipManager1.SetUltraToolTip(Me.stsbr_MainMenuStatus, text)
            Me.UltraToolTipManager1.ShowToolTip(Me.stsbr_MainMenuStatus)
        Else
            If Not Me.ToolTipUn Then Exit Sub
            Me.ToolTipUn = False
            Me.UltraToolTipManager1.DisplayStyle = toolTipEnter
            Me.resetToolTip(True)
        End If
    End Sub

End Class
End Namespace
