' Builds the 3D palette's drag-and-drop ribbon group from the module configuration. A configured
' value sets DragAndDropMode and decides whether a three-option set is shown, and a separate
' configuration check decides whether a toggle button is added. The group is attached to the tab
' only when it will hold at least one tool.
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Ribbon

Namespace Geometry3D
Partial Public MustInherit Class palette3DBase
    Inherits UserControl

    Private _dragAndDropToggleButton As RibbonToggleButton
    ''' <summary>
    ''' Supplies the checked state the drag-and-drop toggle starts with when it is created.
    ''' </summary>
    Private _dragAndDropChecked As Boolean
    Private _creatingClippingPlaneTools As Boolean

#Region "Selection mode tools"

    Private Sub CreateSelectionModeRibbonTools(moduleConfig As ModuleConfiguration, ByRef ribbonTab As RibbonTab)
        Dim value As String = String.Empty
        Dim noOptionSet As Boolean = False
        Dim hideToggle As Boolean = False
        Dim optionSet As RibbonOptionSet = Nothing

        ' Nothing is set or added unless the configuration holds at least one of these two
        ' entries, so DragAndDropMode keeps whatever value it had before.
        If moduleConfig.Contains("") OrElse moduleConfig.Contains("") Then
            If moduleConfig.TryGetValue("", value) Then
                ' Each recognised value sets the mode and either creates an option set or marks it
                ' as suppressed. An unrecognised value falls back to Objects and still gets an
                ' option set.
                Select Case value
                    Case ""
                        DragAndDropMode = DragAndDropMode.Objects
                        optionSet = New RibbonOptionSet("", "")
                    Case ""
                        DragAndDropMode = DragAndDropMode.Data
                        optionSet = New RibbonOptionSet("", "")
                    Case ""
                        DragAndDropMode = DragAndDropMode.Tooltip
                        optionSet = New RibbonOptionSet("", "")
                    Case ""
                        DragAndDropMode = DragAndDropMode.Objects
                        noOptionSet = True
                    Case ""
                        DragAndDropMode = DragAndDropMode.Data
                        noOptionSet = True
                    Case ""
                        DragAndDropMode = DragAndDropMode.Tooltip
                        noOptionSet = True
                    Case Else
                        DragAndDropMode = DragAndDropMode.Objects
                        optionSet = New RibbonOptionSet("", "")
                End Select
            Else
                ' The entry exists but no value could be read, so the mode is left unchanged and
                ' no option set is shown.
                noOptionSet = True
            End If

            If Not moduleConfig.Contains("") Then
                hideToggle = True
            End If

            ' If both the option set and the toggle are suppressed, no empty group is added to the
            ' tab.
            If Not noOptionSet OrElse Not hideToggle Then
                Dim ribbonGroup As New RibbonGroup(strings.DragAndDrop, strings.palette3DBase__1)

                ' optionSet is never Nothing here, because every branch that leaves noOptionSet
                ' False also assigns an option set.
                If Not noOptionSet Then
                    Dim objectsOption As New RibbonOption("", strings.DragAndDropObjects, strings.DragAndDropObjectsTooltip)
                    Dim dataOption As New RibbonOption("", strings.DragAndDropData, strings.DragAndDropDataTooltip)
                    Dim tooltipOption As New RibbonOption("", strings.DragAndDropTooltip, strings.DragAndDropTooltipTooltip)
                    optionSet.Options.Add(objectsOption)
                    optionSet.Options.Add(dataOption)
                    optionSet.Options.Add(tooltipOption)
                    ribbonGroup.Tools.Add(optionSet)
                End If

                If Not hideToggle Then
                    ' The button is kept in a field rather than a local, so this class holds a
                    ' reference to it after the tab is built.
                    _dragAndDropToggleButton = New RibbonToggleButton("", strings.DragAndDropToggleCaption, strings.DragAndDropToggleTooltip, RibbonButtonSize.Large, My.Resources.DragAndDrop_16, My.Resources.DragAndDrop_32,
                                                                     _dragAndDropChecked, strings.DragAndDropToggleDescription)
                    ribbonGroup.Tools.Add(_dragAndDropToggleButton)
                End If

                ribbonTab.Groups.Add(ribbonGroup)
            End If
        End If
    End Sub

#End Region

#Region "Show/hide panes tool"


#End Region

#Region "Clipping planes tool"


#End Region
End Class
End Namespace
