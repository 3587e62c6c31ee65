' Translates ribbon events into application-level events and offers helpers that select, enable or
' disable ribbon tabs by key. Tool clicks go through OnToolClick, which flips any registered
' toggle button or check box, sorts the tool key into a ribbon context and raises CommandExecuted.
' Tab clicks raise RibbonTabClicked. Combo box and text box edits are copied into registered
' wrapper objects. A tooltip shown over a list item is hidden again when a tool drops down, and
' Boolean flags shared by the handlers suppress re-entrant or refresh-time events.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports RibbonEvents
Imports RibbonTabs

Namespace App.RibbonState

  Partial Friend Class LateBoundHelpers


#Region "Private Fields"

    ''' <summary>
    ''' Source of the dock frame ribbon used to show and hide tooltips for list items.
    ''' </summary>
    Private _mruControl As Object

    ''' <summary>
    ''' Ribbon object whose tabs are looked up by key in the tab helpers.
    ''' </summary>
    Private _ribbon As Object

    Private _tabsById As Dictionary(Of Guid, RibbonTabHost)

    ''' <summary>
    ''' Wrappers keyed by ribbon tool key; OnToolClick and OnRibbonToolValueChanged look up the
    ''' clicked or edited tool's key here to mirror its state.
    ''' </summary>
    Private _toggleButtons As Dictionary(Of String, RibbonToggleButton)
    Private _checkBoxes As Dictionary(Of String, RibbonCheckBox)
    Private _dropDownLists As Dictionary(Of String, RibbonDropdownList)
    Private _textBoxes As Dictionary(Of String, RibbonTextBox)
    ''' <summary>
    ''' Set while a check box's checked state is being flipped, so OnToolClick ignores any tool
    ''' click raised by that change.
    ''' </summary>
    Private _isUpdatingCheckBox As Boolean
    ''' <summary>
    ''' While either this flag or _isDropDownEditing is True, value changes are not copied into the
    ''' drop-down and text box wrappers.
    ''' </summary>
    Private _invalidatingState As Boolean
    Private _isDropDownEditing As Boolean
    ''' <summary>
    ''' While True, tab clicks do not raise RibbonTabClicked.
    ''' </summary>
    Private _isRefreshing As Boolean
    ''' <summary>
    ''' Set when a tooltip for a list item has been shown; the next tool drop-down hides it and
    ''' clears the flag.
    ''' </summary>
    Private _isDropDownPending As Boolean
    ''' <summary>
    ''' Guards OnToolClick against re-entry and is cleared in its Finally block, so an exception
    ''' cannot leave it set.
    ''' </summary>
    Private _isToolClickInProgress As Boolean

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised once per dispatched tool click, carrying the context, command name, GUID, owning tab
    ''' and, for list items, their value and text.
    ''' </summary>
    Friend Event CommandExecuted As RibbonCommandHandler

    ''' <summary>
    ''' Raised only for clicked tabs whose key does not parse as a GUID.
    ''' </summary>
    Friend Event RibbonTabClicked As RibbonTabClickHandler

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Wählt den Tab mit dem Namen im Ribbon aus.
    ''' </summary>
    ''' <param name="name">Tabname</param>
    ''' <returns>True, wenn erfolgreich, False sonst.</returns>
    ''' <remarks></remarks>
    Friend Function TryRemoveTab(name As String) As Boolean

      ' The tab found by key becomes the selected ribbon tab; any exception from the lookup, the
      ' cast or the selection is caught and returned as False.
      Try
        Dim tab As UltraWinToolbars.RibbonTab = DirectCast(GetRibbonTabByKey(GetRibbonTabs(_ribbon), name), UltraWinToolbars.RibbonTab)

        SetSelectedRibbonTab(_ribbon, tab)

        Return True

      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Zeigt den Tab mit dem Namen an.
    ''' </summary>
    ''' <param name="name">Tabname</param>
    ''' <returns>True, wenn der Tab angezeigt wurde, False sonst.</returns>
    ''' <remarks></remarks>
    Friend Function TryShowTab(name As String) As Boolean
      Try
        Dim tab As UltraWinToolbars.RibbonTab = DirectCast(GetRibbonTabByKey(GetRibbonTabs(_ribbon), name), UltraWinToolbars.RibbonTab)

        ' Showing means enabling the tab's UI element; an already enabled tab returns False, so
        ' the caller can tell that nothing changed.
        If IsElementEnabled(GetRibbonTabElement(tab)) Then
          Return False
        End If

        SetElementEnabled(GetRibbonTabElement(tab), True)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Versteckt den Tab im Ribbon mit dem Namen
    ''' </summary>
    ''' <param name="name">Tabname</param>
    ''' <returns>True, wenn der Tab versteckt wurde, False sonst.</returns>
    ''' <remarks></remarks>
    Friend Function TryHideTab(name As String) As Boolean
      Try
        Dim tab As UltraWinToolbars.RibbonTab = DirectCast(GetRibbonTabByKey(GetRibbonTabs(_ribbon), name), UltraWinToolbars.RibbonTab)

        ' Works like TryShowTab in reverse: a tab that is already disabled returns False,
        ' otherwise its element is disabled and True is returned.
        If Not IsElementEnabled(GetRibbonTabElement(tab)) Then
          Return False
        End If

        SetElementEnabled(GetRibbonTabElement(tab), False)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

#End Region


#Region "Ribbon Events"

    ''' <summary>
    ''' Wird aufgerufen, wenn ein Tab geklickt wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnRibbonTabClick(sender As Object, e As RibbonTabEventArgs)
      Dim tabId As System.Guid

      ' Tab selection changes made during a refresh are not passed on to listeners.
      If _isRefreshing = True Then
        Return
      End If

      If e.Tab Is Nothing Then
        Return
      End If

      ' Tabs keyed by a GUID stop here, so only tabs with plain keys raise RibbonTabClicked.
      If Belritro.simplebim.Developer.Core.Application.TryGetGuid(e.Tab.Key, tabId) = True Then
        Return
      End If

      ' lösen wir das click Event aus.
      RaiseEvent RibbonTabClicked(Me, New RibbonTabClickEventArgs(e.Tab.Key))

    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn ein Button im Ribbon geklickt wird
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnToolClick(sender As Object, e As ToolClickEventArgs)

      Dim id As System.Guid
      Dim name As String = String.Empty
      Dim key As String
      Dim suffix As String

      ' Flipping a check box below can raise another click; without this check that click would
      ' re-enter the handler and flip the box back.
      If _isUpdatingCheckBox = True Then
        Return
      End If

      If _isToolClickInProgress = True Then
        Return
      End If

      _isToolClickInProgress = True

      Try

        Try
          key = e.Tool.Key

          ' Toggle buttons and check boxes mirror the click by inverting their current state
          ' before the command is raised; a key registered in both dictionaries is flipped in
          ' both.
          If _toggleButtons.ContainsKey(key) = True Then
            SetToggleOn(_toggleButtons(key), Not IsToggleOn(_toggleButtons(key)))
          End If

          If _checkBoxes.ContainsKey(key) = True Then

            ' The flag covers only the state change, so events that change triggers are dropped,
            ' while the command itself is still dispatched below.
            _isUpdatingCheckBox = True
            SetCheckBoxChecked(_checkBoxes(key), Not IsCheckBoxChecked(_checkBoxes(key)))
            _isUpdatingCheckBox = False
          End If

          ' Diese Namen werden derzeit verwendet und dürfen nicht als Namen für Commands
          ' verwendet werden
          Select Case key
            ' Built-in menu keys pass through unchanged as BuiltInTool commands; the list item's
            ' value and text are added when the click came from a list tool item.
            Case "mnu_File", "mnu_Simulation", "mnu_Tools", "mnu_Analyse", "mnu_Properties", _
              "mnu_Components", "mnu_Cubifier", "mnu_Decubifier", "mnu_Layer", "mnu_ModelView", _
              "mnu_Workspace", "mnu_Window"

              If e.ListToolItem Is Nothing Then
                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.BuiltInTool, key, System.Guid.Empty, Nothing))
              Else
                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.BuiltInTool,
                                                                            key, System.Guid.Empty, Nothing,
                                                                            e.ListToolItem.Value,
                                                                            e.ListToolItem.Text, Nothing))
              End If

            Case Else

              ' Recent-file entries share one command: for key 'mnu_MRU_3' the suffix is '3' and
              ' the command name sent is 'mnu_OpenRecent', with the list item's value and text
              ' when there is one.
              If key.StartsWith("mnu_MRU_") Then

                suffix = key.Substring("mnu_MRU_".Length)
                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.BuiltInTool,
                                                                            "mnu_OpenRecent", System.Guid.Empty, Nothing,
                                                                            If(e.ListToolItem Is Nothing, Nothing, e.ListToolItem.Value),
                                                                            If(e.ListToolItem Is Nothing, Nothing, e.ListToolItem.Text), suffix))

              ElseIf TryParseGuidPath(key, "@Canvas", id, name) Then

                ' The '@' markers are tried in the order written, and the first one
                ' TryParseGuidPath accepts sets the context; the id and name it fills in replace
                ' the raw key in the event.
                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Canvas, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Palette", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Palette, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Tool", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Tool, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Cubifier", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Cubifier, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Decubifier", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Decubifier, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Layer", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Layer, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@ModelView", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.ModelView, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Workspace", id, name) Then

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.Workspace, name, id, Nothing))

              ElseIf TryParseGuidPath(key, "@Tab", id, name) AndAlso _tabsById.ContainsKey(id) Then

                ' Das Tool gehört zu einem ContextTab mit eindeutigem Bezeichner
                If e.ListToolItem Is Nothing Then
                  ' A context tool event carries the tab object unwrapped from _tabsById and cast
                  ' to IWithRibbonTab, so handlers can reach the tab that owns the tool.
                  RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.ContextTool, name, id,
                                                                              DirectCast(ReadWrappedValue(_tabsById(id)), IWithRibbonTab)))
                Else
                  RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.ContextTool, name, id,
                                                                              DirectCast(ReadWrappedValue(_tabsById(id)), IWithRibbonTab),
                                                                              e.ListToolItem.Value,
                                                                              e.ListToolItem.Text, Nothing))
                End If

              ElseIf e.ListToolItem Is Nothing Then

                ' A key that matched no built-in name, no MRU prefix and no GUID marker is sent
                ' unchanged as an ApplicationTool command; so is an '@Tab' key whose GUID is not
                ' registered.
                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.ApplicationTool, key, System.Guid.Empty, Nothing))

              Else

                RaiseEvent CommandExecuted(Me, New RibbonTabContextEventArgs(RibbonContext.ApplicationTool,
                                                                            key, System.Guid.Empty, Nothing,
                                                                            e.ListToolItem.Value,
                                                                            e.ListToolItem.Text, Nothing))
              End If

          End Select

        Catch ex As Exception
          ' Exceptions from flipping state or from event handlers are reported here rather than
          ' passed back into the ribbon.
          ReportApplicationError(String.Format("Failed to process tool_click on '{0}'", e.Tool.Key), ex)
        End Try

      Finally
        _isToolClickInProgress = False
      End Try
    End Sub


    ''' <summary>
    ''' Wird aufgerufen, wenn eine Eingabe im Combobox Tool erfolgt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnRibbonToolValueChanged(sender As Object, e As ToolEventArgs)

      ' Value changes that arrive while the state is being invalidated or a drop-down is being
      ' edited are ignored.
      If _invalidatingState Or _isDropDownEditing Then
        Return
      End If

      Dim name As String = e.Tool.Key

      If _dropDownLists.ContainsKey(name) Then

        Dim tool As ComboBoxTool = DirectCast(e.Tool, ComboBoxTool)

        ' The combo box's selected item is mapped to the matching wrapper item through
        ' FindRibbonListItem before it is selected; a key registered here must belong to a
        ' ComboBoxTool, or the DirectCast throws.
        SetDropdownSelectedItem(_dropDownLists(name), FindRibbonListItem(_dropDownLists(name), tool.SelectedItem))

      ElseIf _textBoxes.ContainsKey(name) Then

        Dim tool As TextBoxTool = DirectCast(e.Tool, TextBoxTool)

        ' Text box tools copy their current text straight into the wrapper.
        SetTextBoxText(_textBoxes(name), tool.Text)

      End If

    End Sub


    ''' <summary>
    ''' Zeigt ggf. einen Tooltip an.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnRibbonMouseEnterElement(sender As Object, e As UIElementEventArgs)

      Dim tInfo As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo

      ' GetContext returns the list tool item under the mouse, or Nothing when the element is not
      ' inside one, so only list items get a tooltip.
      Dim listItem As ListToolItem = DirectCast(e.Element.GetContext(GetType(ListToolItem)), ListToolItem)

      If Not listItem Is Nothing Then

        tInfo = DirectCast(GetToolTipInfo(GetDockFrameRibbon(_mruControl), e.Element.Control), Infragistics.Win.UltraWinToolTip.UltraToolTipInfo)
        ' The tooltip shows the item's value, not its display text.
        tInfo.ToolTipText = listItem.Value.ToString()

        ShowControlToolTip(GetDockFrameRibbon(_mruControl), e.Element.Control)

        ' Marks the tooltip as visible so that OnToolDroppingDown knows to hide it.
        _isDropDownPending = True

      End If
    End Sub


    ''' <summary>
    ''' Blendet einen angezeigten Tooltip wieder aus.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnToolDroppingDown(sender As Object, e As CancelableToolEventArgs)
      ' Only the first drop-down after a tooltip was shown hides it; later drop-downs do nothing
      ' until another list item is hovered.
      If _isDropDownPending = True Then
        _isDropDownPending = False
        HideControlToolTip(GetDockFrameRibbon(_mruControl))
      End If
    End Sub

#End Region

  End Class

End Namespace
