' Turns ribbon tab and tool clicks into TabClicked and ActionRequested events, and enables,
' disables or selects tabs of the active module by key. HandleToolClick first flips any toggle
' button or checkbox registered under the clicked key, then classifies that key. A fixed set of
' keys and one prefix map to built-in tools, and prefixed workspace keys are parsed into a group
' Guid and tool name for each context. Any other key becomes an application tool. HandleToolClick
' reads all three dictionaries without a Nothing check, so they need to exist before the first
' click, and the Try methods report failure through their return value instead of throwing.
Imports Belritro.simplebim.Developer.Desktop.Frame
Imports Belritro.simplebim.Developer.Desktop.Ribbon
Imports Infragistics.Win.UltraWinToolbars

Namespace App.Ribbon
    Partial Friend Class ModuleMenuBuilder

        ''' <summary>
        ''' Contextual group info keyed by group Guid. A ContextTool action is raised only when the
        ''' parsed group id is present here, and the entry's provided value is passed as the
        ''' IWithRibbonTab of the command.
        ''' </summary>
        Private _contextualGroups As Dictionary(Of Guid, RibbonModel.ContextualGroupInfo)
        ''' <summary>
        ''' Keyed by tool key; a click on a matching key flips that button's toggle state before any
        ''' action is raised.
        ''' </summary>
        Private _toggleButtons As Dictionary(Of String, RibbonToggleButton)
        ''' <summary>
        ''' Keyed by tool key; a click on a matching key inverts that checkbox's checked state under
        ''' the _isHandlingClick guard.
        ''' </summary>
        Private _checkBoxes As Dictionary(Of String, RibbonCheckBox)
        ''' <summary>
        ''' Re-entrancy guard that is true only while a checkbox state is being flipped, so a
        ''' ToolClick raised during that span returns at once instead of flipping it again.
        ''' </summary>
        Private _isHandlingClick As Boolean
        ''' <summary>
        ''' While true, tab clicks are ignored; tool clicks do not check this flag.
        ''' </summary>
        Private _isUIFrozen As Boolean

        Friend Event ActionRequested As RibbonActionHandler
        Friend Event TabClicked As RibbonTabClickHandler

        ''' <summary>
        ''' Looks up the tab by key among the active module's tabs and makes it the selected tab;
        ''' any exception from the lookup, cast or selection returns False.
        ''' </summary>
        Friend Function TryRemoveTab(tab As String) As Boolean
            Try
                Dim activeTab As Infragistics.Win.UltraWinToolbars.RibbonTab = DirectCast(GetRibbonTabByKey(GetRibbonTabs(_activeModule), tab), Infragistics.Win.UltraWinToolbars.RibbonTab)

                SetSelectedRibbonTab(_activeModule, activeTab)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when the tab was enabled and is now disabled; an already disabled tab
        ''' gives False, as does any exception such as a key with no matching tab.
        ''' </summary>
        Friend Function TryHideTab(tab As String) As Boolean
            Try
                Dim activeTab As Infragistics.Win.UltraWinToolbars.RibbonTab = DirectCast(GetRibbonTabByKey(GetRibbonTabs(_activeModule), tab), Infragistics.Win.UltraWinToolbars.RibbonTab)

                If IsElementEnabled(GetRibbonTabElement(activeTab)) Then
                    SetElementEnabled(GetRibbonTabElement(activeTab), False)
                Else
                    Return False
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Mirror of TryHideTab: True only on an actual change from disabled to enabled, False if
        ''' already enabled or on any exception.
        ''' </summary>
        Friend Function TryShowTab(tab As String) As Boolean
            Try
                Dim activeTab As Infragistics.Win.UltraWinToolbars.RibbonTab = DirectCast(GetRibbonTabByKey(GetRibbonTabs(_activeModule), tab), Infragistics.Win.UltraWinToolbars.RibbonTab)

                If Not IsElementEnabled(GetRibbonTabElement(activeTab)) Then
                    SetElementEnabled(GetRibbonTabElement(activeTab), True)
                Else
                    Return False
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Sub HandleTabClick(sender As Object, e As RibbonTabEventArgs)
            Dim tabGuid As Guid

            If _isUIFrozen Then
                Return
            End If

            ' A click that carries no tab gives nothing to read a key from.
            If GetEventRibbonTab(e) Is Nothing Then
                Return
            End If

            ' Tabs whose key parses as a Guid raise no event here; only a plain text key is
            ' reported through TabClicked.
            If Not Belritro.simplebim.Developer.Core.Application.TryGetGuid(DirectCast(GetRibbonTabKey(GetEventRibbonTab(e)), String), tabGuid) Then
                RaiseEvent TabClicked(Me, New RibbonTabClickEventArgs(DirectCast(GetRibbonTabKey(GetEventRibbonTab(e)), String)))
            End If
        End Sub

        Private Sub HandleToolClick(sender As Object, e As ToolClickEventArgs)
            Dim suffix As String
            Dim groupId As Guid
            Dim toolKey As String
            Dim toolName As String

            toolName = String.Empty

            If _isHandlingClick Then
                Return
            End If

            toolKey = DirectCast(GetToolKey(GetEventTool(e)), String)

            ' The toggle is flipped before the action is raised, so handlers of ActionRequested
            ' see the new state.
            If _toggleButtons.ContainsKey(toolKey) Then
                SetToggleOn(_toggleButtons(toolKey), Not IsToggleOn(_toggleButtons(toolKey)))
            End If

            If _checkBoxes.ContainsKey(toolKey) Then
                _isHandlingClick = True
                SetCheckBoxChecked(_checkBoxes(toolKey), Not IsCheckBoxChecked(_checkBoxes(toolKey)))
                _isHandlingClick = False
            End If

            ' Select Case compares the key with each resource string in turn, and the first match
            ' wins.
            Select Case toolKey
                Case ResourceStrings.GetString(33482), ResourceStrings.GetString(33504), ResourceStrings.GetString(33528),
                     ResourceStrings.GetString(33550), ResourceStrings.GetString(33578), ResourceStrings.GetString(33602),
                     ResourceStrings.GetString(33630), ResourceStrings.GetString(33658), ResourceStrings.GetString(33672),
                     ResourceStrings.GetString(33684), ResourceStrings.GetString(33716), ResourceStrings.GetString(33738)

                    ' A click on a list item adds that item's value and text to the arguments;
                    ' otherwise the shorter constructor is used.
                    If GetClickedListItem(e) Is Nothing Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.BuiltInTool, toolKey, Guid.Empty, Nothing))
                    Else
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.BuiltInTool, toolKey, Guid.Empty, Nothing, GetListItemValue(GetClickedListItem(e)), DirectCast(GetListItemText(GetClickedListItem(e)), String), Nothing))
                    End If

                Case Else
                    ' Prefixed keys map to one built-in command, and the part of the key after the
                    ' prefix length is passed as the last argument. The clicked list item's value
                    ' and text are read here in every case.
                    If toolKey.StartsWith(ResourceStrings.GetString(33758)) Then
                        suffix = toolKey.Substring(ResourceStrings.GetString(33786).Length)
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.BuiltInTool, ResourceStrings.GetString(33814), Guid.Empty, Nothing, GetListItemValue(GetClickedListItem(e)), DirectCast(GetListItemText(GetClickedListItem(e)), String), suffix))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33842), groupId, toolName) Then
                        ' Each ElseIf tries one workspace prefix, and on success groupId and
                        ' toolName come from the key. The first prefix that parses decides the
                        ' context, so the order of these branches matters.
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Canvas, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33860), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Palette, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33880), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Tool, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33918), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Cubifier, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33940), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Decubifier, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33966), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Layer, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(33982), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.ModelView, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(34006), groupId, toolName) Then
                        RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.Workspace, toolName, groupId, Nothing))

                    ElseIf TryParseWorkspaceKey(toolKey, ResourceStrings.GetString(34030), groupId, toolName) AndAlso _contextualGroups.ContainsKey(groupId) Then
                        ' Reached only when the key parses with this prefix and its group id is
                        ' registered in _contextualGroups; a parsed but unregistered group falls
                        ' through to the application-tool branch.
                        If GetClickedListItem(e) Is Nothing Then
                            RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.ContextTool, toolName, groupId, DirectCast(GetValueFromProvider(_contextualGroups(groupId)), IWithRibbonTab)))
                        Else
                            RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.ContextTool, toolName, groupId, DirectCast(GetValueFromProvider(_contextualGroups(groupId)), IWithRibbonTab), GetListItemValue(GetClickedListItem(e)), DirectCast(GetListItemText(GetClickedListItem(e)), String), Nothing))
                        End If

                    Else
                        ' Fallback: any key not matched above is sent whole as an application tool
                        ' with an empty group Guid and no tab owner.
                        If GetClickedListItem(e) Is Nothing Then
                            RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.ApplicationTool, toolKey, Guid.Empty, Nothing))
                        Else
                            RaiseEvent ActionRequested(Me, New RibbonCommandArgs(RibbonContext.ApplicationTool, toolKey, Guid.Empty, Nothing, GetListItemValue(GetClickedListItem(e)), DirectCast(GetListItemText(GetClickedListItem(e)), String), Nothing))
                        End If
                    End If
            End Select
        End Sub
    End Class
End Namespace
