' Stand-in for the control vendor's toolbars manager and ribbon (Infragistics.Win.UltraWinToolbars) on
' a MenuStrip: each visible ribbon tab (and the application menu) is a top menu, its groups are
' sections of the drop-down, and the tools are menu items, check items, combo and text boxes
' raising the manager's ToolClick and ToolValueChanged events.
Imports Infragistics.Win

Namespace Infragistics.Win
    Public Class UIElementEventArgs
        Inherits EventArgs
        Public Sub New(element As UIElement)
            Me.Element = element
        End Sub
        Public ReadOnly Property Element As UIElement
    End Class
    Public Delegate Sub UIElementEventHandler(sender As Object, e As UIElementEventArgs)

    Public Class UltraComponentControlManagerBase
        Inherits Component
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Event MouseEnterElement As UIElementEventHandler
        Public Property UseAppStyling As Boolean = True
        Public Property StyleLibraryName As String
        Public Property StyleSetName As String
        Friend Sub OnMouseEnterElement(e As UIElementEventArgs)
            RaiseEvent MouseEnterElement(Me, e)
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinToolbars
    Public Enum ToolbarStyle
        [Default]
        Office2003
        Office2007
        Office2010
        Office2013
    End Enum
    Public Enum MenuAnimationStyle
        [Default]
        None
        Random
        Unfold
        Slide
        Fade
    End Enum
    Public Enum ToolDisplayStyle
        [Default]
        DefaultForToolType
        ImageOnlyOnToolbars
        TextOnlyAlways
        TextOnlyInMenus
        ImageAndText
    End Enum
    Public Enum DockedPosition
        Top
        Bottom
        Left
        Right
        Floating
    End Enum
    Public Enum RibbonToolSize
        [Default]
        ImageOnly
        Normal
        Large
    End Enum
    Public Enum RibbonGroupToolLayoutDirection
        Vertical
        Horizontal
    End Enum
    Public Enum StateButtonMenuDisplayStyle
        DisplayCheckmark
        DisplayToolImage
    End Enum
    Public Enum StateButtonToolbarDisplayStyle
        Button
        Glyph
        CheckBox
    End Enum
    Public Enum LabelMenuDisplayStyle
        Standard
        Header
    End Enum
    Public Enum DropDownArrowStyle
        [Default]
        None
        Standard
        Segmented
    End Enum
    Public Enum RibbonGroupLayoutAlignment
        Near
        Center
        Far
    End Enum

    Public Class ToolAppearances
        Public Property Appearance As AppearanceBase = New Appearance
        Public Property AppearanceOnMenu As AppearanceBase = New Appearance
    End Class

    Public MustInherit Class ToolPropsBase
        Public Property Caption As String
        Public Property DisplayStyle As ToolDisplayStyle
        Public Property AppearancesSmall As New ToolAppearances
        Public Property AppearancesLarge As New ToolAppearances
        Public Property Width As Integer
    End Class

    Public Class SharedProps
        Inherits ToolPropsBase
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property ToolTipText As String
        Public Property ToolTipTitle As String
        Public Property Category As String
        Public Property DescriptionOnMenu As String
        Public Property Tag As Object
    End Class

    Public Class InstanceProps
        Inherits ToolPropsBase
        Public Property IsFirstInGroup As Boolean
        Public Property PreferredSizeOnRibbon As RibbonToolSize
        Public Property Visible As DefaultableBoolean
    End Class

    ''' <summary>A tool; a collection that adds a tool by key holds the manager's root tool itself.</summary>
    Public MustInherit Class ToolBase
        Protected Sub New(key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As String
        Public Property Tag As Object
        Public ReadOnly Property SharedProps As New SharedProps
        Public ReadOnly Property InstanceProps As New InstanceProps
        Public Property ToolbarsManager As UltraToolbarsManager
        Public ReadOnly Property SharedPropsInternal As SharedProps
            Get
                Return SharedProps
            End Get
        End Property
        Public Property Caption As String
            Get
                Return SharedProps.Caption
            End Get
            Set(v As String)
                SharedProps.Caption = v
            End Set
        End Property

        ''' <summary>The menu items that show the tool, with the manager raising its events.</summary>
        Friend Overridable Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Dim i As New ToolStripMenuItem
            AddHandler i.Click, Sub() m.OnToolClick(Me, Nothing)
            Return {Decorate(i)}
        End Function

        Friend Function Decorate(i As ToolStripItem) As ToolStripItem
            i.Text = If(SharedProps.Caption, Key)
            i.Enabled = SharedProps.Enabled
            i.ToolTipText = SharedProps.ToolTipText
            i.Image = If(TryCast(SharedProps.AppearancesSmall.Appearance.Image, Image), TryCast(InstanceProps.AppearancesSmall.Appearance.Image, Image))
            i.Tag = Me
            Return i
        End Function
    End Class

    Public Class ButtonTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class ButtonToolBase
        Inherits ButtonTool
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
    End Class

    Public Class LabelTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Friend Overrides Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Return {Decorate(New ToolStripLabel)}
        End Function
    End Class

    Public Class StateButtonTool
        Inherits ToolBase
        Private _checked As Boolean
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Property MenuDisplayStyle As StateButtonMenuDisplayStyle
        Public Property ToolbarDisplayStyle As StateButtonToolbarDisplayStyle
        ''' <summary>Tools of one option set are checked one at a time.</summary>
        Public Property OptionSet As OptionSet
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(v As Boolean)
                _checked = v
                ' The option set's SelectedTool is never updated here and stays whatever was last
                ' assigned to it; in Infragistics SelectedTool follows the checked tool of the
                ' set.
                If v AndAlso OptionSet IsNot Nothing AndAlso ToolbarsManager IsNot Nothing Then
                    For Each t In ToolbarsManager.Tools.OfType(Of StateButtonTool)().Where(Function(x) x IsNot Me AndAlso x.OptionSet Is OptionSet)
                        t._checked = False
                    Next
                End If
            End Set
        End Property
        Friend Overrides Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Dim i As New ToolStripMenuItem With {.Checked = Checked}
            AddHandler i.Click, Sub()
                                    ' With an option set, a click always leaves the tool checked
                                    ' and AllowAllUp is never read; in Infragistics an option set
                                    ' whose AllowAllUp is true lets a click on the checked tool
                                    ' uncheck it.
                                    Checked = If(OptionSet Is Nothing, Not Checked, True)
                                    m.OnToolClick(Me, Nothing)
                                End Sub
            Return {Decorate(i)}
        End Function
    End Class

    Public Class OptionSet
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As String
        Public Property AllowAllUp As Boolean = True
        Public Property SelectedTool As StateButtonTool
    End Class

    Public Class OptionSetCollection
        Inherits KeyedItems(Of OptionSet)
        Public Sub New()
            MyBase.New(Function(x) x.Key)
        End Sub
        Public Overloads Function Add(key As String) As OptionSet
            Dim o As New OptionSet(key)
            Add(o)
            Return o
        End Function
        ''' <summary>Adds a set and returns its index.</summary>
        Public Overloads Function Add(allowAllUp As Boolean, key As String) As Integer
            Add(key).AllowAllUp = allowAllUp
            Return Count - 1
        End Function
    End Class

    Public Class PopupMenuSettings
        Public Property ShowToolTips As DefaultableBoolean
        Public Property LabelDisplayStyle As LabelMenuDisplayStyle
        Public Property ShowIconArea As DefaultableBoolean
        Public Property SideStripVisible As DefaultableBoolean
    End Class

    Public Class PopupMenuTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
            Tools = New ToolsCollection(Function() ToolbarsManager)
        End Sub
        Public ReadOnly Property Tools As ToolsCollection
        Public ReadOnly Property Settings As New PopupMenuSettings
        Public Property DropDownArrowStyle As DropDownArrowStyle
        Friend Overrides Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Dim i As New ToolStripMenuItem
            i.DropDownItems.Add("")
            AddHandler i.DropDownOpening, Sub()
                                              i.DropDownItems.Clear()
                                              m.Fill(i.DropDownItems, Tools)
                                          End Sub
            Return {Decorate(i)}
        End Function
    End Class

    Public Class ComboBoxTool
        Inherits ToolBase
        Private _index As Integer = -1
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Property ValueList As New ValueList
        ''' <summary>
        ''' Ignored by this stub: the menu combo is always a drop-down list that takes no typed
        ''' text. In Infragistics, DropDownStyle.DropDown gives an editable combo.
        ''' </summary>
        Public Property DropDownStyle As DropDownStyle
        Public Property SelectedIndex As Integer
            Get
                Return _index
            End Get
            Set(v As Integer)
                _index = v
            End Set
        End Property
        Public Property Value As Object
            Get
                Return If(_index >= 0 AndAlso _index < ValueList.ValueListItems.Count, ValueList.ValueListItems(_index).DataValue, Nothing)
            End Get
            Set(v As Object)
                _index = ValueList.ValueListItems.ToList().FindIndex(Function(x) Equals(x.DataValue, v))
            End Set
        End Property
        Public ReadOnly Property SelectedItem As ValueListItem
            Get
                Return If(_index >= 0 AndAlso _index < ValueList.ValueListItems.Count, ValueList.ValueListItems(_index), Nothing)
            End Get
        End Property
        Public ReadOnly Property Text As String
            Get
                Return SelectedItem?.ToString()
            End Get
        End Property
        Friend Overrides Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Dim c As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            c.Items.AddRange(ValueList.ValueListItems.ToArray())
            c.SelectedIndex = If(_index < c.Items.Count, _index, -1)
            AddHandler c.SelectedIndexChanged, Sub()
                                                   _index = c.SelectedIndex
                                                   m.OnToolValueChanged(Me)
                                               End Sub
            Return {Decorate(c)}
        End Function
    End Class

    Public Class TextBoxTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public Property Text As String = ""
        ''' <summary>
        ''' Ignored by this stub, so the menu text box shows typed text plainly; in Infragistics a
        ''' set PasswordChar masks the input.
        ''' </summary>
        Public Property PasswordChar As Char
        Friend Overrides Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Dim t As New ToolStripTextBox
            Decorate(t)
            t.Text = Text
            AddHandler t.TextChanged, Sub()
                                          Text = t.Text
                                          m.OnToolValueChanged(Me)
                                      End Sub
            Return {t}
        End Function
    End Class

    Public Class ListToolItem
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Sub New(key As String, text As String)
            Me.Key = key
            Me.Text = text
        End Sub
        Public Property Key As String
        Public Property Text As String
        Public Property Tag As Object
        Public Property Value As Object
        Public Property Checked As Boolean
        Public Property Appearance As New Appearance
    End Class

    Public Class ListToolItemsCollection
        Inherits KeyedItems(Of ListToolItem)
        Public Sub New()
            MyBase.New(Function(x) x.Key)
        End Sub
        Public Overloads Function Add(key As String, text As String) As ListToolItem
            Dim i As New ListToolItem(key, text)
            Add(i)
            Return i
        End Function
        Public Overloads Sub Remove(key As String)
            If Exists(key) Then MyBase.Remove(Me(key))
        End Sub
    End Class

    Public Class ListTool
        Inherits ToolBase
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub
        Public ReadOnly Property ListToolItems As New ListToolItemsCollection
        Public ReadOnly Property Items As ListToolItemsCollection
            Get
                Return ListToolItems
            End Get
        End Property
        Public Property DisplayCheckmark As Boolean = True
        Public Property SelectedItem As ListToolItem
        Friend Overrides Function CreateItems(m As UltraToolbarsManager) As IEnumerable(Of ToolStripItem)
            Return ListToolItems.Select(Function(li)
                                            Dim i As New ToolStripMenuItem(If(li.Text, li.Key)) With {.Tag = Me, .Enabled = SharedProps.Enabled, .Checked = li.Checked AndAlso DisplayCheckmark}
                                            AddHandler i.MouseEnter, Sub() m.OnMouseEnterElement(New UIElementEventArgs(New UIElement(Nothing, i.Bounds, li)))
                                            AddHandler i.Click, Sub()
                                                                    SelectedItem = li
                                                                    m.OnToolClick(Me, li)
                                                                End Sub
                                            Return CType(i, ToolStripItem)
                                        End Function).ToList()
        End Function
    End Class

    Public Class ToolEnumerator
        Inherits ItemEnumerator(Of ToolBase)
        Friend Sub New(e As IEnumerator(Of ToolBase))
            MyBase.New(e)
        End Sub
    End Class

    ''' <summary>Tools in a menu, group or toolbar; tools added by key are the manager's root tools.</summary>
    Public Class ToolsCollection
        Inherits KeyedItems(Of ToolBase)
        Private ReadOnly _manager As Func(Of UltraToolbarsManager)
        Friend Sub New(manager As Func(Of UltraToolbarsManager))
            MyBase.New(Function(x) x.Key)
            _manager = manager
        End Sub
        Protected ReadOnly Property Manager As UltraToolbarsManager
            Get
                Return _manager?.Invoke()
            End Get
        End Property
        Public Overloads Function Contains(key As String) As Boolean
            Return Exists(key)
        End Function
        ''' <summary>
        ''' Adds the root tool object itself, so InstanceProps changed through any collection show
        ''' in every place that key was added. In Infragistics each AddTool makes a separate
        ''' instance tool with its own InstanceProps that shares SharedProps with the root tool.
        ''' </summary>
        Public Function AddTool(key As String) As ToolBase
            Dim t = Manager.Tools(key)
            Add(t)
            Return t
        End Function
        Public Function InsertTool(index As Integer, key As String) As ToolBase
            ' Inserts the root tool object itself, as AddTool does; Infragistics inserts a new
            ' instance tool instead.
            Dim t = Manager.Tools(key)
            Insert(index, t)
            Return t
        End Function
        Public Shadows Function GetEnumerator() As ToolEnumerator
            Return New ToolEnumerator(MyBase.GetEnumerator())
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As ToolBase)
            MyBase.InsertItem(index, item)
            Manager?.Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Manager?.Changed()
        End Sub
    End Class

    Public Class RootToolsCollection
        Inherits ToolsCollection
        Friend Sub New(manager As UltraToolbarsManager)
            MyBase.New(Function() manager)
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As ToolBase)
            item.ToolbarsManager = Manager
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class NonInheritedTools
        Inherits ToolsCollection
        Friend Sub New(manager As Func(Of UltraToolbarsManager))
            MyBase.New(manager)
        End Sub
    End Class

    Public Class UltraToolbarBase
        Friend Sub New(key As String, manager As Func(Of UltraToolbarsManager))
            Me.Key = key
            NonInheritedTools = New NonInheritedTools(manager)
        End Sub
        Public Property Key As String
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public Property DockedPosition As DockedPosition
        Public ReadOnly Property Settings As New PopupMenuSettings
        Public ReadOnly Property NonInheritedTools As NonInheritedTools
        Public ReadOnly Property Tools As ToolsCollection
            Get
                Return NonInheritedTools
            End Get
        End Property
    End Class

    Public Class ApplicationMenu
        Friend Sub New(manager As Func(Of UltraToolbarsManager))
            ToolAreaLeft = New UltraToolbarBase("ToolAreaLeft", manager)
            ToolAreaRight = New UltraToolbarBase("ToolAreaRight", manager)
            FooterToolbar = New UltraToolbarBase("FooterToolbar", manager)
        End Sub
        Public ReadOnly Property ToolAreaLeft As UltraToolbarBase
        Public ReadOnly Property ToolAreaRight As UltraToolbarBase
        Public ReadOnly Property FooterToolbar As UltraToolbarBase
    End Class

    Public Class RibbonGroup
        Friend Manager As UltraToolbarsManager
        Public Sub New(key As String)
            Me.Key = key
            Tools = New ToolsCollection(Function() Manager)
        End Sub
        Public Sub New(key As String, caption As String)
            Me.New(key)
            Me.Caption = caption
        End Sub
        Public ReadOnly Property Key As String
        Public Property Caption As String
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property LayoutDirection As RibbonGroupToolLayoutDirection
        Public Property LayoutAlignment As RibbonGroupLayoutAlignment
        Public ReadOnly Property Tools As ToolsCollection
        Public Property Tab As RibbonTab
    End Class

    Public Class RibbonGroupCollection
        Inherits KeyedItems(Of RibbonGroup)
        Private ReadOnly _tab As RibbonTab
        Friend Sub New(tab As RibbonTab)
            MyBase.New(Function(x) x.Key)
            _tab = tab
        End Sub
        Public Overloads Function Add(key As String) As RibbonGroup
            Dim g As New RibbonGroup(key)
            Add(g)
            Return g
        End Function
        Public Overloads Function Add(key As String, caption As String) As RibbonGroup
            Dim g As New RibbonGroup(key, caption)
            Add(g)
            Return g
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As RibbonGroup)
            item.Tab = _tab
            item.Manager = _tab.Manager
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class RibbonTab
        Friend Manager As UltraToolbarsManager
        Private _visible As Boolean = True
        Public Sub New(key As String)
            Me.Key = key
            Groups = New RibbonGroupCollection(Me)
        End Sub
        Public Sub New(key As String, caption As String)
            Me.New(key)
            Me.Caption = caption
        End Sub
        Public ReadOnly Property Key As String
        Public Property Caption As String
        Public Property Tag As Object
        Public ReadOnly Property Groups As RibbonGroupCollection
        Public Property ContextualTabGroup As ContextualTabGroup
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v
                Manager?.Changed()
            End Set
        End Property
        ''' <summary>Fills in the look of the tab's caption: the menu font and colour.</summary>
        Public Sub ResolveTabItemAppearance(ByRef appData As AppearanceData)
            If appData Is Nothing Then appData = New AppearanceData
            If appData.FontData.Name Is Nothing Then appData.FontData.Name = SystemFonts.MenuFont.Name
            If appData.ForeColor.IsEmpty Then appData.ForeColor = SystemColors.MenuText
        End Sub
        Public ReadOnly Property Index As Integer
            Get
                Return If(Manager Is Nothing, -1, Manager.Ribbon.Tabs.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class RibbonTabCollectionBase
        Inherits KeyedItems(Of RibbonTab)
        Private ReadOnly _manager As UltraToolbarsManager
        Friend Sub New(manager As UltraToolbarsManager)
            MyBase.New(Function(x) x.Key)
            _manager = manager
        End Sub
        Public Overloads Function Add(key As String) As RibbonTab
            Dim t As New RibbonTab(key)
            Add(t)
            Return t
        End Function
        Public Overloads Function Add(key As String, caption As String) As RibbonTab
            Dim t As New RibbonTab(key, caption)
            Add(t)
            Return t
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As RibbonTab)
            item.Manager = _manager
            For Each g In item.Groups
                g.Manager = _manager
            Next
            MyBase.InsertItem(index, item)
            _manager.Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _manager.Changed()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _manager.Changed()
        End Sub
    End Class

    Public Class NonInheritedRibbonTabs
        Inherits RibbonTabCollectionBase
        Friend Sub New(manager As UltraToolbarsManager)
            MyBase.New(manager)
        End Sub
    End Class

    Public Class ContextualTabGroup
        Friend Manager As UltraToolbarsManager
        Private _visible As Boolean = True
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Sub New(key As String, caption As String)
            Me.New(key)
            Me.Caption = caption
        End Sub
        Public ReadOnly Property Key As String
        Public Property Caption As String
        Public Property Tag As Object
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v
                Manager?.Changed()
            End Set
        End Property
        ''' <summary>The ribbon's tabs that belong to this group.</summary>
        Public ReadOnly Property Tabs As List(Of RibbonTab)
            Get
                Return If(Manager Is Nothing, New List(Of RibbonTab), Manager.Ribbon.Tabs.Where(Function(t) t.ContextualTabGroup Is Me).ToList())
            End Get
        End Property
    End Class

    Public Class ContextualTabGroupCollection
        Inherits KeyedItems(Of ContextualTabGroup)
        Private ReadOnly _manager As UltraToolbarsManager
        Friend Sub New(manager As UltraToolbarsManager)
            MyBase.New(Function(x) x.Key)
            _manager = manager
        End Sub
        Public Shadows Function Add(group As ContextualTabGroup) As Integer
            MyBase.Add(group)
            Return Count - 1
        End Function
        Public Shadows Function Add(key As String) As ContextualTabGroup
            Dim g As New ContextualTabGroup(key)
            Add(g)
            Return g
        End Function
        Public Shadows Function Add(key As String, caption As String) As ContextualTabGroup
            Dim g As New ContextualTabGroup(key, caption)
            Add(g)
            Return g
        End Function
        Protected Overrides Sub InsertItem(index As Integer, item As ContextualTabGroup)
            item.Manager = _manager
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class Ribbon
        Private ReadOnly _manager As UltraToolbarsManager
        Private _visible As Boolean
        Friend Sub New(manager As UltraToolbarsManager)
            _manager = manager
            NonInheritedRibbonTabs = New NonInheritedRibbonTabs(manager)
            ContextualTabGroups = New ContextualTabGroupCollection(manager)
            ApplicationMenu = New ApplicationMenu(Function() manager)
            TabItemToolbar = New UltraToolbarBase("TabItemToolbar", Function() manager)
        End Sub
        Public ReadOnly Property NonInheritedRibbonTabs As NonInheritedRibbonTabs
        Public ReadOnly Property Tabs As RibbonTabCollectionBase
            Get
                Return NonInheritedRibbonTabs
            End Get
        End Property
        Public ReadOnly Property ContextualTabGroups As ContextualTabGroupCollection
        Public ReadOnly Property ApplicationMenu As ApplicationMenu
        Public ReadOnly Property TabItemToolbar As UltraToolbarBase
        Public Property Caption As String
        Public Property FileMenuButtonCaption As String
        Public Property ApplicationMenuButtonImage As Image
        Public Property AllowAutoHide As DefaultableBoolean
        Public Property IsMinimized As Boolean
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v
                _manager.Changed()
            End Set
        End Property
        Public Property SelectedTab As RibbonTab
    End Class

    Public Class ToolEventArgs
        Inherits EventArgs
        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub
        Public ReadOnly Property Tool As ToolBase
    End Class
    Public Class ToolClickEventArgs
        Inherits ToolEventArgs
        Public Sub New(tool As ToolBase, listToolItem As ListToolItem)
            MyBase.New(tool)
            Me.ListToolItem = listToolItem
        End Sub
        Public ReadOnly Property ListToolItem As ListToolItem
    End Class
    Public Class CancelableToolEventArgs
        Inherits CancelEventArgs
        Public Sub New(tool As ToolBase)
            Me.Tool = tool
        End Sub
        Public ReadOnly Property Tool As ToolBase
    End Class
    Public Class RibbonTabEventArgs
        Inherits EventArgs
        Public Sub New(tab As RibbonTab)
            Me.Tab = tab
        End Sub
        Public ReadOnly Property Tab As RibbonTab
    End Class
    Public Delegate Sub ToolEventHandler(sender As Object, e As ToolEventArgs)
    Public Delegate Sub ToolClickEventHandler(sender As Object, e As ToolClickEventArgs)
    Public Delegate Sub CancelableToolEventHandler(sender As Object, e As CancelableToolEventArgs)
    Public Delegate Sub RibbonTabEventHandler(sender As Object, e As RibbonTabEventArgs)

    Public Class UltraToolbarsManager
        Inherits UltraComponentControlManagerBase
        Friend ReadOnly Menu As New MenuStrip With {.Dock = DockStyle.Top}
        Private _updating As Integer
        Public Sub New()
            Tools = New RootToolsCollection(Me)
            Ribbon = New Ribbon(Me)
        End Sub
        Public Sub New(container As IContainer)
            Me.New()
            container?.Add(Me)
        End Sub
        Public ReadOnly Property Tools As RootToolsCollection
        Public ReadOnly Property Ribbon As Ribbon
        Public Property DockWithinContainer As Control
        Public Property DockWithinContainerBaseType As Type
        ''' <summary>
        ''' Stored only; the MenuStrip looks the same for every style, whereas Infragistics draws
        ''' the ribbon and toolbars in the chosen Office look.
        ''' </summary>
        Public Property Style As ToolbarStyle
        Public Property MenuAnimationStyle As MenuAnimationStyle
        Public Property ShowFullMenusDelay As Integer
        Public Property Office2007UICompatibility As Boolean
        Public Property AutoGenerateKeyTips As Boolean
        Public Property DesignerFlags As Integer
        Public Property HideToolbars As Boolean
        Public Property AllowCustomize As Boolean = True
        Public Property LockToolbars As Boolean
        Public Property ShowToolTips As Boolean = True
        Public Property AlwaysShowMenusExpanded As Boolean
        Public ReadOnly Property OptionSets As New OptionSetCollection
        Public Property Enabled As Boolean
            Get
                Return Menu.Enabled
            End Get
            Set(v As Boolean)
                Menu.Enabled = v
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return Menu.Visible
            End Get
            Set(v As Boolean)
                Menu.Visible = v
            End Set
        End Property
        Public Event ToolClick As ToolClickEventHandler
        Public Event ToolValueChanged As ToolEventHandler
        ''' <summary>
        ''' Never raised in this stub. Infragistics raises it before a tool such as a combo or text
        ''' box becomes active and lets a handler cancel the activation.
        ''' </summary>
        Public Event BeforeToolActivate As CancelableToolEventHandler
        Public Event AfterRibbonTabSelected As RibbonTabEventHandler

        Public Sub BeginUpdate()
            _updating += 1
        End Sub
        Public Sub EndUpdate(Optional refresh As Boolean = True)
            _updating = Math.Max(0, _updating - 1)
            If refresh Then Changed()
        End Sub
        Public Sub Refresh()
            Changed()
        End Sub
        Public Function GetDockHeight(position As DockedPosition) As Integer
            Return If(position = DockedPosition.Top AndAlso Menu.Visible, Menu.Height, 0)
        End Function

        Friend Sub OnToolClick(tool As ToolBase, item As ListToolItem)
            RaiseEvent ToolClick(Me, New ToolClickEventArgs(tool, item))
        End Sub
        Friend Sub OnToolValueChanged(tool As ToolBase)
            RaiseEvent ToolValueChanged(Me, New ToolEventArgs(tool))
        End Sub

        ''' <summary>Shows the application menu and the visible ribbon tabs as the strip's top menus.</summary>
        Friend Sub Changed()
            If _updating > 0 Then Return
            Menu.Items.Clear()
            If Not Ribbon.Visible Then Return
            If Ribbon.ApplicationMenu.ToolAreaLeft.Tools.Count + Ribbon.ApplicationMenu.ToolAreaRight.Tools.Count > 0 Then
                Dim app As New ToolStripMenuItem(If(Ribbon.FileMenuButtonCaption, "File"))
                app.DropDownItems.Add("")
                AddHandler app.DropDownOpening, Sub()
                                                    app.DropDownItems.Clear()
                                                    Fill(app.DropDownItems, Ribbon.ApplicationMenu.ToolAreaLeft.Tools)
                                                    Fill(app.DropDownItems, Ribbon.ApplicationMenu.ToolAreaRight.Tools)
                                                End Sub
                Menu.Items.Add(app)
            End If
            For Each rt In Ribbon.Tabs.Where(Function(t) t.Visible AndAlso (t.ContextualTabGroup Is Nothing OrElse t.ContextualTabGroup.Visible))
                Dim t = rt
                Dim item As New ToolStripMenuItem(If(t.Caption, t.Key)) With {.Tag = t}
                item.DropDownItems.Add("")
                AddHandler item.DropDownOpening, Sub()
                                                     item.DropDownItems.Clear()
                                                     For Each g In t.Groups.Where(Function(x) x.Visible)
                                                         If item.DropDownItems.Count > 0 Then item.DropDownItems.Add(New ToolStripSeparator())
                                                         Fill(item.DropDownItems, g.Tools)
                                                     Next
                                                     Ribbon.SelectedTab = t
                                                     ' Raised each time the tab's menu opens, even when
                                                     ' that tab was already the selected one;
                                                     ' Infragistics raises it when the ribbon's selected
                                                     ' tab changes.
                                                     RaiseEvent AfterRibbonTabSelected(Me, New RibbonTabEventArgs(t))
                                                 End Sub
                Menu.Items.Add(item)
            Next
        End Sub

        Friend Sub Fill(items As ToolStripItemCollection, tools As ToolsCollection)
            For Each tool As ToolBase In tools
                If Not tool.SharedProps.Visible OrElse tool.InstanceProps.Visible = DefaultableBoolean.False Then Continue For
                If tool.InstanceProps.IsFirstInGroup AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator())
                items.AddRange(tool.CreateItems(Me).ToArray())
            Next
        End Sub
    End Class

    ''' <summary>The form edge where the manager's menu strip is shown (the top area shows it).</summary>
    Public Class UltraToolbarsDockArea
        Inherits Panel
        Private _manager As UltraToolbarsManager
        Public Sub New()
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
        End Sub
        Public Property DockedPosition As DockedPosition
        Public Property InitialResizeAreaExtent As Integer
        Public Property ToolbarsManager As UltraToolbarsManager
            Get
                Return _manager
            End Get
            Set(v As UltraToolbarsManager)
                _manager = v
                ' Bottom, Left and Right dock areas stay empty in this stub, whereas in
                ' Infragistics each dock area hosts the toolbars docked at its edge.
                If v IsNot Nothing AndAlso DockedPosition = DockedPosition.Top Then Controls.Add(v.Menu)
            End Set
        End Property
        Public Property UseAppStyling As Boolean = True
    End Class
End Namespace
