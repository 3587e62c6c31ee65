' Reads a pane's palette id from its Tag, strips the parent form's UserControls, turns dock
' manager pane events into a layout pass, and brackets suspended layout with the _isReady flag.
' The logging helpers write only when the session's logging flags allow it. ClearState drops every
' reference the broker keeps to the form, the dock manager, the panes and the module tables.
Imports Belritro.simplebim.Developer.Desktop
Imports Infragistics.Win.UltraWinDock
Imports System.Collections.ObjectModel
Imports PaletteEvents
Imports PaletteHost

' Members of PaletteInstanceBroker.PaneEvents that nothing calls, built on names defined nowhere: kept out of the build (README).

Namespace PaletteDocking
Partial Friend Class PaletteInstanceBroker

    ''' <summary>
    ''' Only a Guid in the Tag counts; a null or non-Guid Tag gives False with oId set to
    ''' Guid.Empty, so oId is always assigned.
    ''' </summary>
    Private Function TryGetPaneId(ByVal oPane As DockableControlPane, ByRef oId As Guid) As Boolean
        If oPane.Tag Is Nothing Then
        Else
            If TypeOf oPane.Tag Is Guid Then
                oId = CType(oPane.Tag, Guid)
                Return True
            End If
        End If
        oId = Guid.Empty
        Return False
    End Function

    ''' <summary>
    ''' Controls are gathered first and removed in a second loop, because removing from the form's
    ''' Controls inside the For Each would change the collection being enumerated. Only direct
    ''' children that are UserControls are hidden, removed and disposed.
    ''' </summary>
    Private Sub RebuildControlList()
        Dim oControl As System.Windows.Forms.Control
        Dim oControls As System.Collections.Generic.List(Of System.Windows.Forms.Control)
        oControls = New System.Collections.Generic.List(Of System.Windows.Forms.Control)
        For Each oControl In Me._parentForm.Controls
            If TypeOf (oControl) Is System.Windows.Forms.UserControl Then
                oControl.Visible = False
                oControls.Add(oControl)
            End If
        Next
        For Each oControl In oControls
            Me._parentForm.Controls.Remove(oControl)
            oControl.Dispose()
        Next
    End Sub

    Private Sub OnBeforeDockChange(ByVal sender As Object, ByVal e As BeforeDockChangeEventArgs)
    End Sub

    Private Sub OnPaneStateChanged(ByVal sender As Object, ByVal e As PaneEventArgs)
        Me.UpdatePaneLayout()
    End Sub

    Private Sub OnPanesStateChanged(ByVal sender As Object, ByVal e As PanesEventArgs)
        Me.UpdatePaneLayout()
    End Sub

    ''' <summary>
    ''' BeginSuspend and ResumeLayout must be paired: _isReady is True only between them, and
    ''' ResumeLayout passes oFromCache as performLayout, so True lays the form out at once.
    ''' </summary>
    Private Sub BeginSuspend()
        _isReady = True
        Me._parentForm.SuspendLayout()
    End Sub

    Private Sub ResumeLayout(ByVal oFromCache As Boolean)
        _isReady = False
        Me._parentForm.ResumeLayout(oFromCache)
    End Sub

    Private Sub WriteDebugIf(ByVal sMessage As String)
        If Me._parentForm.Session.Logging.IsDebugEnabled Then
            Trace.WriteLine(sMessage)
        End If
    End Sub

    Private Sub WriteTraceIf(ByVal sMessage As String)
        If Me._parentForm.Session.Logging.IsTraceEnabled Then
            Trace.WriteLine(sMessage)
        End If
    End Sub

    ''' <summary>
    ''' Errors are gated by the trace flag, the same one WriteTraceIf and FlushIfEnabled check.
    ''' </summary>
    Private Sub WriteErrorIf(ByVal sMessage As String)
        If Me._parentForm.Session.Logging.IsTraceEnabled Then
            Trace.TraceError(sMessage)
        End If
    End Sub

    Private Sub FlushIfEnabled()
        If Me._parentForm.Session.Logging.IsTraceEnabled Then
            Trace.Flush()
        End If
    End Sub

    ''' <summary>
    ''' The first pane whose Tag equals the sender's Guid is renamed and the search stops; a null or
    ''' empty caption falls back to the module name.
    ''' </summary>
    Private Sub OnPaletteCaptionChanged(sender As IPaletteModule, e As PaletteCaptionChangedEventArgs)
        Dim oPane As DockableControlPane
        Dim oEnum As DockableControlPaneEnumerator
        oEnum = CType(Me._ultraDockManager.ControlPanes.GetEnumerator(), DockableControlPaneEnumerator)
        While oEnum.MoveNext()
            oPane = CType(oEnum.Current, DockableControlPane)
            If oPane.Tag.Equals(sender.Guid) Then
                If String.IsNullOrEmpty(e.Caption) Then
                    oPane.Text = sender.Name
                Else
                    oPane.Text = String.Format("", sender.Name, e.Caption)
                End If
                Exit While
            End If
        End While
    End Sub

    ''' <summary>
    ''' After this, any member that reaches _parentForm or _ultraDockManager fails on a null
    ''' reference, so this call belongs after the broker's last use.
    ''' </summary>
    Friend Sub ClearState()
        _owner = Nothing
        _layoutPanels = Nothing
        _moduleTable = Nothing
        _modulesByName = Nothing
        _cachedCanvas = Nothing
        Me._parentForm = Nothing
        Me._ultraDockManager = Nothing
        Me.ContentPanel = Nothing
        _activePane = Nothing
        _leftAreaPane = Nothing
        _dockableGroupSide = Nothing
        _dockCache = Nothing
        _dockableGroupFloat = Nothing
        _anchorPane = Nothing
        _dockableGroupTop = Nothing
        _bottomAreaPane = Nothing
        _rightAreaPane = Nothing
        _centerAreaPane = Nothing
        _cachedPane = Nothing
        _anchor = Nothing
        _modulesById = Nothing
        _activeInstances = Nothing
        _anchorControl = Nothing
    End Sub

End Class
End Namespace
