' Stand-in for the control vendor's tab control (Infragistics.Win.UltraWinTabControl) on TabControl,
' and its tool tip manager (Infragistics.Win.UltraWinToolTip) on ToolTip.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinTabControl
    Public Enum UltraTabControlStyle
        [Default]
        Flat
        Office2007Ribbon
        PropertyPage2003
        Wizard
    End Enum

    Public Class UltraTabPageControl
        Inherits TabPage
        Friend Tab As UltraTab
    End Class

    ''' <summary>Controls shown on every tab; kept off the tab strip.</summary>
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Friend Owner As UltraTabControl
        Private _page As UltraTabPageControl, _text As String = "", _visible As Boolean = True
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Key As String
        Public Property Tag As Object
        Public Property Appearance As New Appearance
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(v As String)
                _text = If(v, "")
                If _page IsNot Nothing Then _page.Text = _text
            End Set
        End Property
        Public Property TabPage As UltraTabPageControl
            Get
                Return _page
            End Get
            Set(v As UltraTabPageControl)
                _page = v
                If v IsNot Nothing Then v.Tab = Me : v.Text = _text
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return If(Owner Is Nothing, -1, Owner.Tabs.IndexOf(Me))
            End Get
        End Property
        ''' <summary>A hidden tab's page leaves the tab strip until it is shown again.</summary>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v
                Owner?.SyncPages()
            End Set
        End Property
        Public Property Selected As Boolean
            Get
                Return Owner IsNot Nothing AndAlso Owner.SelectedTab Is Me
            End Get
            Set(v As Boolean)
                If v AndAlso Owner IsNot Nothing Then Owner.SelectedTab = Me
            End Set
        End Property
    End Class

    Public Class UltraTabsCollection
        Inherits KeyedItems(Of UltraTab)
        Private ReadOnly _owner As UltraTabControl
        Friend Sub New(owner As UltraTabControl)
            MyBase.New(Function(x) x.Key)
            _owner = owner
        End Sub
        Public Overloads Function Add(key As String, text As String) As UltraTab
            Dim t As New UltraTab(key) With {.Text = text, .TabPage = New UltraTabPageControl()}
            Add(t)
            Return t
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As UltraTab)
            MyBase.InsertItem(index, item)
            item.Owner = _owner
            _owner.SyncPages()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _owner.SyncPages()
        End Sub
    End Class

    Public Class UltraTabControl
        Inherits TabControl
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
        End Sub
        Public ReadOnly Property Tabs As UltraTabsCollection
        Public Property SharedControlsPage As UltraTabSharedControlsPage
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        ''' <summary>
        ''' Style, Appearance and the app styling settings are stored only, so tabs draw as a plain
        ''' TabControl, unlike the vendor's control, whose look changes with them.
        ''' </summary>
        Public Property Style As UltraTabControlStyle
        Public ReadOnly Property TabPageMargins As New System.Drawing.Printing.Margins(0, 0, 0, 0)

        Public Shadows Property SelectedTab As UltraTab
            Get
                Return TryCast(MyBase.SelectedTab, UltraTabPageControl)?.Tab
            End Get
            Set(v As UltraTab)
                If v?.TabPage IsNot Nothing AndAlso TabPages.Contains(v.TabPage) Then MyBase.SelectedTab = v.TabPage
            End Set
        End Property

        ''' <summary>Shows the pages of the visible tabs, in the tabs' order.</summary>
        Friend Sub SyncPages()
            Dim wanted = Tabs.Where(Function(t) t.Visible AndAlso t.TabPage IsNot Nothing).Select(Function(t) CType(t.TabPage, TabPage)).ToList()
            If wanted.SequenceEqual(TabPages.Cast(Of TabPage)) Then Return
            Dim sel = MyBase.SelectedTab
            TabPages.Clear()
            TabPages.AddRange(wanted.ToArray())
            If sel IsNot Nothing AndAlso wanted.Contains(sel) Then MyBase.SelectedTab = sel
        End Sub

        Protected Overrides Function CreateControlsInstance() As Control.ControlCollection
            Return New PageCollection(Me)
        End Function

        ''' <summary>Takes the tab pages; the shared controls page stays off the tab strip.</summary>
        Private Class PageCollection
            Inherits TabControl.ControlCollection
            Public Sub New(owner As TabControl)
                MyBase.New(owner)
            End Sub
            Public Overrides Sub Add(value As Control)
                ' Any control that is not a tab page, the shared controls page included, is
                ' dropped without error, so it is never shown; the vendor's control shows its
                ' shared controls page on every tab.
                If TypeOf value Is TabPage Then MyBase.Add(value)
            End Sub
        End Class
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinToolTip
    Public Class UltraToolTipInfo
        Public Sub New()
        End Sub
        Public Sub New(toolTipText As String, toolTipImage As ToolTipImage, toolTipTitle As String, enabled As DefaultableBoolean)
            Me.ToolTipText = toolTipText
            Me.ToolTipImage = toolTipImage
            Me.ToolTipTitle = toolTipTitle
            Me.Enabled = enabled
        End Sub
        Public Property ToolTipText As String
        Public Property ToolTipTitle As String
        Public Property ToolTipImage As ToolTipImage
        Public Property Image As Image
        Public Property ToolTipImageCustom As Image
        Public Property Enabled As DefaultableBoolean
        Public Property ToolTipTextStyle As ToolTipTextStyle
        Public Property Appearance As New Appearance
        ''' <summary>Formatted text; shown with its tags dropped.</summary>
        Public Property ToolTipTextFormatted As String
            Get
                Return ToolTipText
            End Get
            Set(v As String)
                ' The vendor's tool tip renders this markup as formatting; here only line-break
                ' tags survive, as line breaks, and every other tag is removed.
                ToolTipText = System.Text.RegularExpressions.Regex.Replace(If(v, ""), "<br\s*/?>|<n>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                ToolTipText = System.Text.RegularExpressions.Regex.Replace(ToolTipText, "<[^>]+>", "")
            End Set
        End Property
    End Class

    Public Class UltraToolTipManager
        Inherits Component
        Private ReadOnly _tip As New ToolTip
        Private ReadOnly _infos As New Dictionary(Of Control, UltraToolTipInfo)
        Public Sub New()
        End Sub
        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub
        Public Property ContainingControl As ContainerControl
        Public Property StyleSetName As String
        Public Property Appearance As New Appearance
        Public Property ToolTipTitleAppearance As New Appearance
        Public Property DisplayStyle As ToolTipDisplayStyle
        Public Property ToolTipTextStyle As ToolTipTextStyle
        Public Property ToolTipTitle As String
        Public Property Tag As Object
        Public Property InitialDelay As Integer
            Get
                Return _tip.InitialDelay
            End Get
            Set(v As Integer)
                _tip.InitialDelay = v
            End Set
        End Property
        Public Property AutoPopDelay As Integer
            Get
                Return _tip.AutoPopDelay
            End Get
            Set(v As Integer)
                _tip.AutoPopDelay = v
            End Set
        End Property
        Public Function GetUltraToolTip(control As Control) As UltraToolTipInfo
            Dim i As UltraToolTipInfo = Nothing
            If Not _infos.TryGetValue(control, i) Then i = New UltraToolTipInfo() : _infos(control) = i
            Return i
        End Function
        Public Sub SetUltraToolTip(control As Control, info As UltraToolTipInfo)
            _infos(control) = info
            _tip.SetToolTip(control, If(info Is Nothing OrElse info.Enabled = DefaultableBoolean.False, Nothing, info.ToolTipText))
            ' One ToolTip serves every control, so the title set last applies to all of them,
            ' unlike the vendor's manager, which keeps a title in each control's info.
            _tip.ToolTipTitle = If(info?.ToolTipTitle, ToolTipTitle)
        End Sub
        Public Sub ShowToolTip(control As Control)
            Dim i = GetUltraToolTip(control)
            _tip.ToolTipTitle = If(i.ToolTipTitle, ToolTipTitle)
            _tip.Show(If(i.ToolTipText, ""), control, 0, control.Height, _tip.AutoPopDelay)
        End Sub
        Public Sub ShowToolTip(control As Control, showImmediately As Boolean)
            ShowToolTip(control)
        End Sub
        Public Sub ShowToolTip(control As Control, location As Point)
            Dim i = GetUltraToolTip(control)
            _tip.Show(If(i.ToolTipText, ""), control, control.PointToClient(location), _tip.AutoPopDelay)
        End Sub
        Public Sub HideToolTip()
            For Each c In _infos.Keys
                _tip.Hide(c)
            Next
        End Sub
        Public ReadOnly Property IsToolTipVisible As Boolean
            Get
                ' True whenever the ToolTip is active and any control has info, not only while a
                ' tip is on screen, unlike the vendor's property, which tells whether a tip is
                ' shown.
                Return _tip.Active AndAlso _infos.Count > 0
            End Get
        End Property
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
