' Handles dock-manager events for palette panes and gives lookups over the palette modules kept in
' `_modulesById`. When a pane is created, its Guid tag is resolved to a module and stored in
' `_defaultId`, and `WorkspaceChanged` is raised as either activated or shown. The close button
' closes the pane, and the last flag passed depends on whether the module's key is also in
' `_modulesByName`. While a dirty or busy flag is set, a resize of the parent form resizes the
' content panel from saved dimensions and then relayouts.
Imports Belritro.simplebim.Developer.Desktop
Imports Infragistics.Win.UltraWinDock
Imports System.Collections.ObjectModel
Imports PaletteEvents
Imports PaletteHost

Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker
    Implements IPaletteInstanceBroker

    Private _owner As Object
    Private _paneRole As Object

    ''' <summary>
    ''' A null tag throws. A non-Guid tag returns quietly only when its text is "3" and throws
    ''' otherwise. A Guid with no module in `_modulesById` is ignored.
    ''' </summary>
    Private Sub OnPaneCreated(ByVal sender As Object, ByVal e As ControlPaneEventArgs)
        Dim oPaletteModule As IPaletteModule
        Dim oId As Guid
        Dim oHandler As PaneRole
        If e.ControlPane.Tag Is Nothing Then
            Throw New System.Exception("Have no palette instance as Tag of dockable pane.")
        End If
        If Not TypeOf (e.ControlPane.Tag) Is Guid Then
            If e.ControlPane.Tag.ToString() <> "3" Then
                Throw New System.Exception("Have no palette instance as Tag of dockable pane.")
            End If
            Exit Sub
        End If
        If e.ControlPane.Tag.ToString() = "" Then
            Exit Sub
        End If
        oId = CType(e.ControlPane.Tag, Guid)
        If Me._modulesById.ContainsKey(oId) Then
            oPaletteModule = Me._modulesById(oId)
        Else
            Exit Sub
        End If
        ' If this id is already stored in `_defaultId`, the method returns, so repeated events for
        ' the same pane raise nothing. Otherwise the id is stored before the event is raised.
        If _defaultId.Equals(oId) Then
            Exit Sub
        End If
        _defaultId = oId
        ' A visible pane reports `PaneActivated`, and any other pane reports `PaneShown`. Both
        ' branches pass the same module.
        If Me.IsPaneVisible(oId) Then
            Me.WriteLogMessage("" & oPaletteModule.Name)
            ' The event delegate is read into a local, so the null check and the invoke use the
            ' same value.
            oHandler = Me.WorkspaceChangedEvent
            If oHandler IsNot Nothing Then
                oHandler.Invoke(Me, New PaletteModuleEventArgs(PaletteActivationState.PaneActivated, oPaletteModule))
            End If
        Else
            Me.WriteLogMessage("" & oPaletteModule.Name)
            oHandler = Me.WorkspaceChangedEvent
            If oHandler IsNot Nothing Then
                oHandler.Invoke(Me, New PaletteModuleEventArgs(PaletteActivationState.PaneShown, oPaletteModule))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the Close button on a `DockableControlPane` is handled; every other button or pane type
    ''' returns at once. The tag must be a Guid, and any other tag throws.
    ''' </summary>
    Private Sub OnPaneButtonClicked(ByVal sender As Object, ByVal e As PaneButtonEventArgs)
        Dim bIsNamedPalette As Boolean
        Dim oPaletteName As String
        Dim oId As Guid
        Dim oDockableControlPane As DockableControlPane
        oPaletteName = String.Empty
        If Not TypeOf e.Pane Is DockableControlPane Then
            Exit Sub
        End If
        oDockableControlPane = CType(e.Pane, DockableControlPane)
        Select Case e.Button
            Case PaneButton.Close

            Case Else
                Exit Sub
        End Select
        If e.Pane.Tag Is Nothing Then
            Throw New System.Exception("Tag cannot be null")
        Else
            If TypeOf e.Pane.Tag Is Guid Then
                oId = CType(e.Pane.Tag, Guid)
            Else
                Throw New System.Exception("Tag cannot be null")
            End If
        End If
        bIsNamedPalette = False
        ' The module counts as named only when the Guid maps to a key that also exists in
        ' `_modulesByName`. A failed lookup leaves the name empty and the flag False.
        If TryFindModuleKey(oId, oPaletteName) Then
            If Me._modulesByName.ContainsKey(oPaletteName) Then
                bIsNamedPalette = True
            End If
        End If
        If bIsNamedPalette = True Then
            Me.ClosePalettePane(oDockableControlPane, True, False)
        Else
            Me.ClosePalettePane(oDockableControlPane, True, True)
        End If
    End Sub
    ''' <summary>
    ''' The method does nothing unless `_isDirty` or `_isBusy` is set.
    ''' </summary>
    Private Sub OnFormResize(sender As Object, e As EventArgs)
        Dim iWidth As Integer
        Dim iHeight As Integer
        If Not _isDirty Then
            If Not _isBusy Then
                Return
            End If
        End If
        ' Each dimension is the saved size plus the form size minus an offset. For example, with a
        ' form width of 1000, `_initialOffsetX` of 200 and `_savedWidth` of 300, the panel width
        ' becomes 1100.
        iWidth = Me._parentForm.Width - _initialOffsetX
        iHeight = Me._parentForm.Height - _activeCount
        Me.ContentPanel.Size = New Drawing.Size(_savedWidth + iWidth, _savedHeight + iHeight)
        Me.UpdatePaneLayout()
        Me.RefreshHost()
    End Sub

#Region " Palette Code "
    Public Event PaletteAdded As IPaletteInstanceBroker.PaletteAddedEventHandler Implements IPaletteInstanceBroker.PaletteAdded
    Public Event PaletteRemoved As IPaletteInstanceBroker.PaletteRemovedEventHandler Implements IPaletteInstanceBroker.PaletteRemoved

    ''' <summary>
    ''' An unknown Guid returns Nothing instead of throwing.
    ''' </summary>
    Public Function GetPaletteInstance(instanceGuid As Guid) As IPaletteModule Implements IPaletteInstanceBroker.GetPaletteInstance
        If Not Me._modulesById.ContainsKey(instanceGuid) Then Return Nothing
        Return Me._modulesById(instanceGuid)
    End Function
    ''' <summary>
    ''' This matches on each module's own Guid, not on the dictionary key, so several instances of
    ''' one module can be returned. If none match, the collection is empty.
    ''' </summary>
    Public Function GetPaletteInstances(moduleGuid As Guid) As ReadOnlyCollection(Of IPaletteModule) Implements IPaletteInstanceBroker.GetPaletteInstances
        Dim oKeyValuePair As KeyValuePair(Of Guid, IPaletteModule)
        Dim oResult As New List(Of IPaletteModule)
        For Each oKeyValuePair In Me._modulesById
            If oKeyValuePair.Value.Guid.Equals(moduleGuid) Then
                oResult.Add(oKeyValuePair.Value)
            End If
        Next
        ' The read-only wrapper is over a new list, so later changes to `_modulesById` do not
        ' alter the returned collection.
        Return oResult.AsReadOnly
    End Function
    Public Function GetPaletteInstances() As ReadOnlyCollection(Of IPaletteModule) Implements IPaletteInstanceBroker.GetPaletteInstances
        Dim oKeyValuePair As KeyValuePair(Of Guid, IPaletteModule)
        Dim oResult As New List(Of IPaletteModule)
        For Each oKeyValuePair In Me._modulesById
            oResult.Add(oKeyValuePair.Value)
        Next
        Return oResult.AsReadOnly
    End Function


#End Region


End Class
End Namespace
