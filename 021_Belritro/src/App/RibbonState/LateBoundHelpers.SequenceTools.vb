' Builds ribbon tools from the frame configuration: a state button placed in a ribbon group, a
' sequence button or split menu, a menu of DedravaRexequence entries, and model-view module tools.
' The sequence builders read an entry count first and choose the tool shape from it. Zero entries
' give no tool, one gives a plain button, and more give a popup menu of buttons keyed by each
' sequence GUID. Module tools come from _moduleLoader, are ordered by the configured top model
' views, and go either to a menu or to large ribbon buttons.
Imports System.Collections.ObjectModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Belritro.simplebim.Developer.Core.Runtime.Exchange
Imports Belritro.simplebim.Developer.Core.Runtime.Loader
Imports DesktopRibbon = Belritro.simplebim.Developer.Desktop.Ribbon

Namespace App.RibbonState
    Partial Friend Class LateBoundHelpers

#Region "Fields"

        ''' <summary>
        ''' Held as Object and cast to ModuleLoader in AddModuleTools, so it must hold a
        ''' ModuleLoader before that method runs.
        ''' </summary>
        Private _moduleLoader As Object

#End Region

#Region "Methods"

        ''' <summary>
        ''' Creates the tool at root level under the option's key, then adds a group instance by the
        ''' same key. The root tool has to exist before the group can reference its key.
        ''' </summary>
        Private Function CreateStateButtonTool(sourceOption As DesktopRibbon.RibbonOption, targetGroup As RibbonGroup) As StateButtonTool

            Dim tool As StateButtonTool
            Dim props As InstanceProps
            tool = New StateButtonTool(GetRibbonToolKey(sourceOption))
            SetStateButtonMenuDisplayStyle(tool, StateButtonMenuDisplayStyle.DisplayToolImage)
            SetStateButtonToolbarDisplayStyle(tool, StateButtonToolbarDisplayStyle.Glyph)
            ApplyToolTip(tool, GetToolTipText(sourceOption), GetToolCaption(sourceOption))
            AddRootTool(_hostControl, tool)
            AddToolByKey(GetGroupToolCollection(targetGroup), GetRibbonToolKey(sourceOption))
            ' Caption and first-in-group are set on the group instance fetched back by key, so
            ' they apply only to that placement. The enabled state goes on shared props, which
            ' every instance of the tool shares.
            props = CType(GetToolInstanceProps(GetToolByKey(GetGroupToolCollection(targetGroup), GetRibbonToolKey(sourceOption))), InstanceProps)
            SetToolCaption(props, GetResolvedCaption(sourceOption))
            SetIsFirstInGroup(props, GetBeginGroup(sourceOption))
            SetSharedPropsEnabled(GetSharedProps(tool), IsToolEnabled(sourceOption))
            Return tool

        End Function

        ''' <summary>
        ''' Returns Nothing when no sequences exist, a plain button for exactly one, and otherwise a
        ''' split popup menu whose first entry is the default sequence.
        ''' </summary>
        Private Function BuildSequenceTool(sourceButton As DesktopRibbon.RibbonButton, tools As ToolsCollection) As ToolBase

            Dim sequence As DravaRexequence
            Dim toolName As String
            Dim button As ButtonTool
            Dim menu As PopupMenuTool
            Dim index As Integer
            Dim sequenceId As Guid
            Select Case GetDravaRexequenceCount(GetFrameDravaRexequences(_frameConfiguration))
                Case 0
                    Return Nothing
                Case 1
                    Return CreateButtonTool(sourceButton, tools, GetRibbonItemKey(sourceButton))
            End Select
            ' The split flag is set on sourceButton before the menu tool is built from it.
            SetButtonSplit(sourceButton, True)
            menu = CreatePopupMenuTool(sourceButton, tools, GetRibbonItemKey(sourceButton))
            SetSettingsShowToolTips(GetPopupMenuSettings(menu), DefaultableBoolean.True)
            ' The default sequence gets its own key format string and a suffix appended to its
            ' name. Its key therefore cannot collide with the keys made for the other entries.
            sequence = CType(GetDefaultDravaRexequence(GetFrameDravaRexequences(_frameConfiguration)), DravaRexequence)
            toolName = FormatLocalizedGuid(ResourceStrings.StringTable.GetString(34592), GetSequenceGuid(sequence), "")
            button = CreateToolButton(toolName, ConcatStrings(GetSequenceName(sequence), ResourceStrings.StringTable.GetString(34614)), GetSequenceDescription(sequence), GetSequenceTooltip(sequence), GetSequenceImage(sequence))
            InsertToolAt(GetPopupMenuTools(menu), 0, GetToolKey(button))
            index = 1
            ' The remaining sequences follow in sorted order, and the default is skipped by GUID
            ' so it is not listed twice. With A as the default and sorted sequences B, A, C, the
            ' menu reads A+suffix, B, C at indices 0, 1 and 2.
            For Each sequence In GetSortedDravaRexequences(CType(GetFrameDravaRexequences(_frameConfiguration), DravaRexequenceCollection))
                sequenceId = GetSequenceGuid(sequence)
                If Not sequenceId.Equals(GetSequenceGuid(GetDefaultDravaRexequence(GetFrameDravaRexequences(_frameConfiguration)))) Then
                    toolName = FormatLocalizedGuid(ResourceStrings.StringTable.GetString(34638), GetSequenceGuid(sequence), "")
                    button = CreateToolButton(toolName, GetSequenceName(sequence), GetSequenceDescription(sequence), GetSequenceTooltip(sequence), GetSequenceImage(sequence))
                    InsertToolAt(GetPopupMenuTools(menu), index, GetToolKey(button))
                    index += 1
                End If
            Next
            Return menu

        End Function

        ''' <summary>
        ''' Works like BuildSequenceTool but has no default entry and returns nothing. The created
        ''' tool is stored in _lastTool instead.
        ''' </summary>
        Private Sub AddDecubifierTools(sourceButton As DesktopRibbon.RibbonButton, tools As ToolsCollection)

            Dim sequence As DedravaRexequence
            Dim toolName As String
            Dim button As ButtonTool
            Dim menu As PopupMenuTool
            Dim index As Integer
            Select Case GetDedravaRexequenceCount(GetFrameDedravaRexequences(_frameConfiguration))
                ' With no entries, the method returns without creating a tool, and _lastTool keeps
                ' its previous value.
                Case 0
                    Return
                Case 1
                    button = CreateButtonTool(sourceButton, tools, GetRibbonItemKey(sourceButton))
                    _lastTool = button
                    Return
            End Select
            menu = CreatePopupMenuTool(sourceButton, tools, GetRibbonItemKey(sourceButton))
            _lastTool = menu
            ' Entries start at index 0 because no default entry comes first.
            index = 0
            For Each sequence In GetSortedDedravaRexequences(CType(GetFrameDedravaRexequences(_frameConfiguration), DedravaRexequenceCollection))
                toolName = FormatLocalizedGuid(ResourceStrings.StringTable.GetString(34660), GetSequenceGuid(sequence), "")
                button = CreateToolButton(toolName, GetSequenceName(sequence), GetSequenceDescription(sequence), GetSequenceDescription(sequence), GetSequenceImage(sequence))
                InsertToolAt(GetPopupMenuTools(menu), index, GetToolKey(button))
                index += 1
            Next

        End Sub

        ''' <summary>
        ''' Produces the list of model views and hands it to one of two builders, chosen by the
        ''' large-button setting.
        ''' </summary>
        Private Sub AddModuleTools(sourceButton As DesktopRibbon.RibbonButton, tools As ToolsCollection)

            Dim allModelViews As ReadOnlyCollection(Of ModuleInfo)
            Dim modelViews As ReadOnlyCollection(Of ModuleInfo)
            Dim orderedViews As List(Of ModuleInfo)
            Dim otherViews As List(Of ModuleInfo)
            Dim sortedOtherViews As ReadOnlyCollection(Of ModuleInfo)
            Dim info As ModuleInfo
            allModelViews = CType(_moduleLoader, ModuleLoader).ModelViewInfoCollection(False)
            ' With configured top views, those come first in configured order. IDs the loader
            ' cannot resolve are dropped without error.
            If GetGuidCount(GetRibbonTopModelViews(GetRibbonConfiguration(_frameConfiguration))) <> 0 Then
                orderedViews = New List(Of ModuleInfo)
                For Each viewId As Guid In CType(GetRibbonTopModelViews(GetRibbonConfiguration(_frameConfiguration)), Collection(Of Guid))
                    info = CType(FindModelViewInfo(_moduleLoader, viewId), ModuleInfo)
                    If info IsNot Nothing Then
                        orderedViews.Add(info)
                    End If
                Next
                ' When the resolved top views cover every loaded view, nothing else is appended.
                ' Otherwise, with 5 loaded views and 2 top views, the list becomes top1, top2,
                ' Nothing, then the 3 others sorted.
                If GetModuleInfoCount(allModelViews) <> GetModuleInfoListCount(orderedViews) Then
                    ' A Nothing entry marks the boundary between top views and the rest, so both
                    ' builders below must accept Nothing in modelViews.
                    orderedViews.Add(CType(Nothing, ModuleInfo))
                    otherViews = New List(Of ModuleInfo)
                    For Each info In allModelViews
                        ' Exclusion is checked against the configured ID list rather than the
                        ' resolved views.
                        If Not GuidCollectionContains(GetRibbonTopModelViews(GetRibbonConfiguration(_frameConfiguration)), GetModuleGuid(info)) Then
                            otherViews.Add(info)
                        End If
                    Next
                    sortedOtherViews = GetSortedCoreModules(otherViews.AsReadOnly())
                    For Each info In sortedOtherViews
                        orderedViews.Add(info)
                    Next
                End If
                modelViews = orderedViews.AsReadOnly()
            Else
                ' Without configured top views, all loaded views are simply sorted.
                modelViews = GetSortedCoreModules(allModelViews)
            End If
            If Not GetUseLargeModelViewButtons(GetRibbonConfiguration(_frameConfiguration)) Then
                BuildModuleMenu(sourceButton, tools, ResourceStrings.StringTable.GetString(34686), modelViews, ResourceStrings.StringTable.GetString(34728), ResourceStrings.StringTable.GetString(34752))
            Else
                AddRibbonModuleTools(tools, modelViews)
            End If

        End Sub

#End Region

    End Class
End Namespace
