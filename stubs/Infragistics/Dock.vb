' Stand-in for the control vendor's docking manager (Infragistics.Win.UltraWinDock) on panels and
' splitters: each dock area is a panel docked on its side of the host with a splitter, its groups
' split side by side, one above the other, or into tabs, and each control pane shows its control.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinDock
    Public Enum DockedLocation
        Floating
        DockedLeft
        DockedRight
        DockedTop
        DockedBottom
    End Enum
    Public Enum ChildPaneStyle
        VerticalSplit
        HorizontalSplit
        TabGroup
        SlidingGroup
    End Enum
    Public Enum DockAreaLayoutStyle
        [Default]
        FillContainer
    End Enum
    Public Enum DragIndicatorStyle
        [Default]
        None
        VisualStudio2005
        VisualStudio2008
    End Enum
    Public Enum DragWindowStyle
        [Default]
        Standard
        LayeredWindow
        LayeredWindowWithIndicators
    End Enum
    Public Enum NavigatorStyle
        [Default]
        VisualStudio2005
        VisualStudio2008
    End Enum
    Public Enum PaneDoubleClickAction
        [Default]
        None
        ToggleDockState
    End Enum
    Public Enum CaptionGrabHandleStyle
        [Default]
        None
        Standard
    End Enum
    Public Enum Location
        [Default]
        Top
        Bottom
        Left
        Right
    End Enum

    Public Enum PaneButton
        Close
        Pin
        Maximize
        Minimize
    End Enum
    Public Class PaneEventArgs
        Inherits EventArgs
        Public Sub New(pane As DockablePaneBase)
            Me.Pane = pane
        End Sub
        Public ReadOnly Property Pane As DockablePaneBase
    End Class
    Public Class PanesEventArgs
        Inherits EventArgs
        Public Sub New(panes As IEnumerable(Of DockablePaneBase))
            Me.Panes = panes.ToArray()
        End Sub
        Public ReadOnly Property Panes As DockablePaneBase()
    End Class
    Public Class PaneButtonEventArgs
        Inherits PaneEventArgs
        Public Sub New(pane As DockablePaneBase, button As PaneButton)
            MyBase.New(pane)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As PaneButton
    End Class
    Public Class ControlPaneEventArgs
        Inherits EventArgs
        Public Sub New(pane As DockableControlPane)
            ControlPane = pane
        End Sub
        Public ReadOnly Property ControlPane As DockableControlPane
    End Class
    Public Class BeforeDockChangeEventArgs
        Inherits CancelEventArgs
        Public Sub New(pane As DockablePaneBase)
            Me.Pane = pane
        End Sub
        Public ReadOnly Property Pane As DockablePaneBase
    End Class

    ''' <summary>
    ''' Of these settings only AllowClose is read, in DockableControlPane.Build. The docking
    ''' permissions, caption, padding, tab location and appearance are kept but change nothing,
    ''' whereas UltraDockManager applies them.
    ''' </summary>
    Public Class PaneSettings
        Public Property AllowClose As DefaultableBoolean
        Public Property AllowPin As DefaultableBoolean
        Public Property AllowFloating As DefaultableBoolean
        Public Property AllowDockAsTab As DefaultableBoolean
        Public Property AllowMaximize As DefaultableBoolean
        Public Property AllowMinimize As DefaultableBoolean
        Public Property AllowDockLeft As DefaultableBoolean
        Public Property AllowDockRight As DefaultableBoolean
        Public Property AllowDockTop As DefaultableBoolean
        Public Property AllowDockBottom As DefaultableBoolean
        Public Property ShowCaption As DefaultableBoolean
        Public Property CaptionGrabHandleStyle As CaptionGrabHandleStyle
        Public Property DoubleClickAction As PaneDoubleClickAction
        Public Property TabLocation As Location
        Public Property PaddingBottom As Integer
        Public Property PaddingLeft As Integer
        Public Property PaddingRight As Integer
        Public Property PaddingTop As Integer
        Public Property Appearance As New Appearance
    End Class

    Public Class GroupSettings
        Inherits PaneSettings
    End Class

    Public Class NavigatorSettings
        Public Property Enabled As DefaultableBoolean
        Public Property NavigatorStyle As NavigatorStyle
    End Class

    Public MustInherit Class DockablePaneBase
        Friend Manager As UltraDockManager
        Private _closed As Boolean
        Public Property Key As String
        Public Property Text As String
        Public Property Tag As Object
        Public Property Size As Size = New Size(250, 200)
        ''' <summary>
        ''' Nothing here reads Pinned, so a pane set unpinned stays docked in place.
        ''' UltraDockManager would hide it behind a tab on the edge of its area.
        ''' </summary>
        Public Property Pinned As Boolean = True
        Public ReadOnly Property Settings As New PaneSettings
        Public Property Parent As DockableGroupPane
        Public Property Closed As Boolean
            Get
                Return _closed
            End Get
            Set(v As Boolean)
                _closed = v
                Manager?.Changed()
            End Set
        End Property
        Public ReadOnly Property DockAreaPane As DockAreaPane
            Get
                Dim p As DockablePaneBase = Me
                While p IsNot Nothing AndAlso Not TypeOf p Is DockAreaPane
                    p = p.Parent
                End While
                Return DirectCast(p, DockAreaPane)
            End Get
        End Property
        Public ReadOnly Property IsVisible As Boolean
            Get
                Return Not Closed AndAlso (Parent Is Nothing OrElse Parent.IsVisible)
            End Get
        End Property
        Public Sub Close()
            Closed = True
        End Sub
        Public Sub Show()
            Closed = False
        End Sub
        Public Overridable Sub Activate()
            Closed = False
        End Sub
        Friend MustOverride Function Build() As Control
    End Class

    Public Class DockableControlPane
        Inherits DockablePaneBase
        Public Sub New(control As Control)
            Me.Control = control
        End Sub
        Public Sub New(key As String, control As Control, text As String)
            Me.New(control)
            Me.Key = key
            Me.Text = text
        End Sub
        Public ReadOnly Property Control As Control
        ''' <summary>Brings the pane's tab forward and focuses its control.</summary>
        Public Overrides Sub Activate()
            MyBase.Activate()
            Manager?.OnPaneActivate(Me)
            Dim page = TryCast(Control?.Parent, TabPage)
            If page IsNot Nothing Then DirectCast(page.Parent, TabControl).SelectedTab = page
            Control?.Focus()
        End Sub
        ''' <summary>The control under a caption bar with a close button, unless closing is not allowed.</summary>
        Friend Overrides Function Build() As Control
            Control.Dock = DockStyle.Fill
            If Settings.AllowClose = DefaultableBoolean.False Then Return Control
            Dim box As New Panel With {.Dock = DockStyle.Fill}
            Dim bar As New Panel With {.Dock = DockStyle.Top, .Height = 20, .BackColor = SystemColors.InactiveCaption}
            ' The caption bar gets only a close button, whatever ShowPinButton, AllowPin or
            ' AllowMaximize hold, where UltraDockManager also shows the pin and other pane
            ' buttons.
            Dim close As New Button With {.Text = "x", .Dock = DockStyle.Right, .Width = 20, .FlatStyle = FlatStyle.Flat}
            AddHandler close.Click, Sub() Manager.OnPaneButtonClick(Me, PaneButton.Close)
            bar.Controls.Add(New Label With {.Text = Text, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft})
            bar.Controls.Add(close)
            box.Controls.Add(Control)
            box.Controls.Add(bar)
            Return box
        End Function
    End Class

    Public Class DockableGroupPane
        Inherits DockablePaneBase
        Public Sub New()
            Panes = New DockablePanesCollection(Me)
        End Sub
        Public Sub New(key As String)
            Me.New()
            Me.Key = key
        End Sub
        Public ReadOnly Property Panes As DockablePanesCollection
        Public Property ChildPaneStyle As ChildPaneStyle
        Public ReadOnly Property GroupSettings As New GroupSettings

        ''' <summary>The group's visible panes in tabs or split one after another.</summary>
        Friend Overrides Function Build() As Control
            Dim shown = Panes.Where(Function(p) Not p.Closed).Select(Function(p) Tuple.Create(p, p.Build())).Where(Function(x) x.Item2 IsNot Nothing).ToList()
            If shown.Count = 0 Then Return Nothing
            If ChildPaneStyle = ChildPaneStyle.TabGroup Then
                ' TabLocation is not read, so the tabs sit where a TabControl puts them by
                ' default, unlike UltraDockManager, which places them by that setting.
                Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
                For Each s In shown
                    Dim page As New TabPage(If(s.Item1.Text, s.Item1.Key))
                    page.Controls.Add(s.Item2)
                    tabs.TabPages.Add(page)
                Next
                Return tabs
            End If
            Dim host As New Panel With {.Dock = DockStyle.Fill}
            ' SlidingGroup has no sliding behaviour here: like VerticalSplit, it docks its panes
            ' one above the other.
            Dim edge = If(ChildPaneStyle = ChildPaneStyle.HorizontalSplit, DockStyle.Left, DockStyle.Top)
            For i = 0 To shown.Count - 1
                Dim c = shown(i).Item2
                If i = shown.Count - 1 Then
                    c.Dock = DockStyle.Fill
                    host.Controls.Add(c)
                    c.BringToFront()
                Else
                    Dim box As New Panel With {.Dock = edge, .Size = shown(i).Item1.Size}
                    box.Controls.Add(c)
                    host.Controls.Add(box)
                    box.BringToFront()
                    Dim bar As New Splitter With {.Dock = edge}
                    host.Controls.Add(bar)
                    bar.BringToFront()
                End If
            Next
            Return host
        End Function
    End Class

    Public Class DockAreaPane
        Inherits DockableGroupPane
        Public Sub New(location As DockedLocation)
            DockedLocation = location
        End Sub
        Public Sub New(location As DockedLocation, key As String)
            Me.New(location)
            Me.Key = key
        End Sub
        Public Property DockedLocation As DockedLocation
    End Class

    Public Class DockablePanesCollection
        Inherits KeyedItems(Of DockablePaneBase)
        Private ReadOnly _owner As DockableGroupPane
        Friend Sub New(owner As DockableGroupPane)
            MyBase.New(Function(x) x.Key)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As DockablePaneBase)
            item.Parent = _owner
            If item.Manager Is Nothing Then item.Manager = _owner.Manager
            MyBase.InsertItem(index, item)
            _owner.Manager?.Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
            _owner.Manager?.Changed()
        End Sub
    End Class

    Public Class DockAreasCollection
        Inherits System.Collections.ObjectModel.Collection(Of DockAreaPane)
        Private ReadOnly _manager As UltraDockManager
        Friend Sub New(manager As UltraDockManager)
            _manager = manager
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As DockAreaPane)
            _manager.Adopt(item)
            MyBase.InsertItem(index, item)
            _manager.Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _manager.Changed()
        End Sub
    End Class

    Public Class DockableControlPaneEnumerator
        Inherits ItemEnumerator(Of DockableControlPane)
        Friend Sub New(e As IEnumerator(Of DockableControlPane))
            MyBase.New(e)
        End Sub
    End Class

    ''' <summary>Every control pane of the manager, docked in a group or not yet.</summary>
    Public Class ControlPanesCollection
        Inherits KeyedItems(Of DockableControlPane)
        Private ReadOnly _manager As UltraDockManager
        Friend Sub New(manager As UltraDockManager)
            MyBase.New(Function(x) x.Key)
            _manager = manager
        End Sub
        Public Overloads Function Add(control As Control) As DockableControlPane
            Return Add(control.Name, control, control.Text)
        End Function
        Public Overloads Function Add(key As String, control As Control, text As String) As DockableControlPane
            Dim p As New DockableControlPane(key, control, text)
            Add(p)
            Return p
        End Function
        Public Shadows Function GetEnumerator() As DockableControlPaneEnumerator
            Return New DockableControlPaneEnumerator(MyBase.GetEnumerator())
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As DockableControlPane)
            item.Manager = _manager
            MyBase.InsertItem(index, item)
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            Dim p = Me(index)
            p.Parent?.Panes.Remove(p)
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class UltraDockManager
        Inherits UltraComponentControlManagerBase
        Private _host As Control
        Private ReadOnly _built As New List(Of Control)
        Public Sub New()
            DockAreas = New DockAreasCollection(Me)
            ControlPanes = New ControlPanesCollection(Me)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            container?.Add(Me)
        End Sub
        Public ReadOnly Property DockAreas As DockAreasCollection
        Public ReadOnly Property ControlPanes As ControlPanesCollection
        Public ReadOnly Property DefaultPaneSettings As New PaneSettings
        Public ReadOnly Property NavigatorSettings As New NavigatorSettings
        Public Property BorderStyle As UIElementBorderStyle
        Public Property DragIndicatorStyle As DragIndicatorStyle
        Public Property DragWindowStyle As DragWindowStyle
        Public Property DragWindowColor As Color
        Public Property LayoutStyle As DockAreaLayoutStyle
        Public Property ShowDisabledButtons As Boolean
        Public Property UseFlatMode As DefaultableBoolean
        Public Property SplitterBarWidth As Integer = 4
        Public Property AutoHideDelay As Integer
        Public Property SaveSettings As Boolean
        Public Property ShowPinButton As Boolean = True
        Public Event AfterPaneButtonClick As EventHandler(Of PaneButtonEventArgs)
        Public Event PaneActivate As EventHandler(Of ControlPaneEventArgs)

        ''' <summary>A close click closes the pane, unless a handler of the event has taken it.</summary>
        Friend Sub OnPaneButtonClick(pane As DockablePaneBase, button As PaneButton)
            ' UltraDockManager closes the pane first and then raises AfterPaneButtonClick. Here a
            ' handler replaces the close, so a subscriber that wants the pane closed must close it
            ' itself.
            If AfterPaneButtonClickEvent Is Nothing Then
                pane.Close()
            Else
                RaiseEvent AfterPaneButtonClick(Me, New PaneButtonEventArgs(pane, button))
            End If
        End Sub
        Friend Sub OnPaneActivate(pane As DockableControlPane)
            RaiseEvent PaneActivate(Me, New ControlPaneEventArgs(pane))
        End Sub
        Public Property HostControl As Control
            Get
                Return _host
            End Get
            Set(v As Control)
                _host = v
                Changed()
            End Set
        End Property

        ''' <summary>Takes the panes back out of their areas and removes the areas.</summary>
        Public Sub ResetLayout()
            DockAreas.Clear()
            Changed()
        End Sub

        Friend Sub Adopt(p As DockablePaneBase)
            p.Manager = Me
            If TypeOf p Is DockableControlPane AndAlso Not ControlPanes.Contains(DirectCast(p, DockableControlPane)) Then ControlPanes.Add(DirectCast(p, DockableControlPane))
            If TypeOf p Is DockableGroupPane Then
                For Each c In DirectCast(p, DockableGroupPane).Panes
                    Adopt(c)
                Next
            End If
        End Sub

        ''' <summary>Lays the dock areas out on the host again.</summary>
        Friend Sub Changed()
            If _host Is Nothing Then Return
            For Each a In DockAreas
                Adopt(a)
            Next
            _host.SuspendLayout()
            For Each p In ControlPanes
                If p.Control IsNot Nothing Then p.Control.Parent = Nothing
            Next
            For Each c In _built
                _host.Controls.Remove(c)
                c.Dispose()
            Next
            _built.Clear()
            Dim areas = DockAreas.Where(Function(a) Not a.Closed).Select(Function(a) Tuple.Create(a, a.Build())).Where(Function(x) x.Item2 IsNot Nothing).ToList()
            For i = 0 To areas.Count - 1
                Dim a = areas(i).Item1
                ' A Floating area is docked on the left like DockedLeft, because no floating
                ' window is made, whereas UltraDockManager shows it in a window of its own.
                Dim side = If(a.DockedLocation = DockedLocation.DockedRight, DockStyle.Right, If(a.DockedLocation = DockedLocation.DockedTop, DockStyle.Top, If(a.DockedLocation = DockedLocation.DockedBottom, DockStyle.Bottom, DockStyle.Left)))
                If i = areas.Count - 1 AndAlso LayoutStyle = DockAreaLayoutStyle.FillContainer Then side = DockStyle.Fill
                Dim box As New Panel With {.Dock = side, .Size = a.Size}
                box.Controls.Add(areas(i).Item2)
                _host.Controls.Add(box)
                box.BringToFront()
                _built.Add(box)
                If side <> DockStyle.Fill Then
                    ' The splitters only resize areas. Panes cannot be dragged to another side,
                    ' into tabs or out to float, so DragIndicatorStyle, DragWindowStyle and
                    ' DragWindowColor change nothing.
                    Dim bar As New Splitter With {.Dock = side, .Width = SplitterBarWidth, .Height = SplitterBarWidth}
                    _host.Controls.Add(bar)
                    bar.BringToFront()
                    _built.Add(bar)
                End If
            Next
            _host.ResumeLayout()
        End Sub
    End Class

    ''' <summary>The edge strip of unpinned panes; panes stay pinned here, so it stays empty.</summary>
    Public Class UnpinnedTabArea
        Inherits Panel
        Public Property Owner As UltraDockManager
    End Class

    Public Class AutoHideControl
        Inherits Panel
        Public Sub New()
            ' This control is made hidden and is never filled or shown, since no pane is unpinned
            ' here. UltraDockManager slides unpinned panes out in it.
            Visible = False
        End Sub
        Public Property Owner As UltraDockManager
    End Class
End Namespace
