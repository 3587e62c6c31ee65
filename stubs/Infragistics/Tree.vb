' Stand-in for the control vendor's tree (Infragistics.Win.UltraWinTree) on TreeView. Each node keeps
' all its child nodes; the TreeView shows the visible ones. Column cells are shown in the node text.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinTree
    Public Enum ViewStyle
        [Default]
        Standard
        OutlookExpress
        Grid
        FreeForm
    End Enum
    Public Enum SelectType
        [Default]
        None
        [Single]
        Extended
    End Enum
    Public Enum AutoFitColumns
        [Default]
        None
        ResizeAllColumns
        ExtendLastColumn
    End Enum
    Public Enum LayoutSizing
        [Default]
        None
        Horizontal
        Vertical
        Both
    End Enum
    Public Enum ButtonDisplayStyle
        [Default]
        Always
        OnMouseEnter
        Never
    End Enum
    Public Enum NodeLayoutLabelPosition
        [Default]
        None
        Left
        Top
    End Enum

    Public Class Override
        Friend Node As UltraTreeNode
        Private _nodeAppearance As AppearanceBase = New Appearance
        ''' <summary>Setting it shows its colour, boldness and image index on the node.</summary>
        Public Property NodeAppearance As AppearanceBase
            Get
                Return _nodeAppearance
            End Get
            Set(v As AppearanceBase)
                _nodeAppearance = v
                If Node Is Nothing OrElse v Is Nothing Then Return
                Node.ForeColor = v.ForeColor
                If v.FontData.Bold <> DefaultableBoolean.Default Then Node.NodeFont = New Font(SystemFonts.DefaultFont, If(v.FontData.Bold = DefaultableBoolean.True, FontStyle.Bold, FontStyle.Regular))
                If TypeOf v.Image Is Integer Then Node.ImageIndex = CInt(v.Image) : Node.SelectedImageIndex = CInt(v.Image)
            End Set
        End Property
        Public Property SelectionType As SelectType
    End Class

    Public Class UltraTreeNodeCell
        Friend Node As UltraTreeNode
        Private _value As Object
        Public Property Appearance As New Appearance
        Public Property Value As Object
            Get
                Return _value
            End Get
            Set(v As Object)
                _value = v
                Node?.ShowCells()
            End Set
        End Property
    End Class

    Public Class UltraTreeNodeColumn
        Public Property Key As String
        Public Property DataType As Type
        Public Property ButtonDisplayStyle As ButtonDisplayStyle
        Public Property LayoutInfo As New Infragistics.Win.Layout.GridBagConstraint
        Public Property CellAppearance As New Appearance
        Public Property Header As New UltraWinGrid.ColumnHeader
        ''' <summary>
        ''' In this stub the method does nothing, so no column changes width; the vendor's column
        ''' resizes itself to fit its contents.
        ''' </summary>
        Public Sub PerformAutoResize()
        End Sub
    End Class

    Public Class UltraTreeNodeColumnsCollection
        Inherits KeyedItems(Of UltraTreeNodeColumn)
        Public Sub New()
            MyBase.New(Function(x) x.Key)
        End Sub
    End Class

    Public Class UltraTreeColumnSet
        Public Property Key As String
        Public ReadOnly Property Columns As New UltraTreeNodeColumnsCollection
        Public Property AllowCellSizing As LayoutSizing
        Public Property AllowColMoving As Infragistics.Win.Layout.GridBagLayoutAllowMoving
        Public Property LabelPosition As NodeLayoutLabelPosition
        Public Property NodeTextColumnIndex As Integer
    End Class

    Public Class ColumnSettings
        Public Property RootColumnSet As UltraTreeColumnSet
        Public Property AutoFitColumns As AutoFitColumns
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property CellAppearance As New Appearance
    End Class

    ''' <summary>Enumerates a node collection, hidden nodes too.</summary>
    Public Class NodeEnumerator
        Inherits ItemEnumerator(Of UltraTreeNode)
        Friend Sub New(e As IEnumerator(Of UltraTreeNode))
            MyBase.New(e)
        End Sub
    End Class

    Public Class TreeNodesCollection
        Implements IEnumerable(Of UltraTreeNode)
        Private ReadOnly _list As New List(Of UltraTreeNode)
        Private ReadOnly _display As TreeNodeCollection
        Friend ReadOnly ParentNode As UltraTreeNode
        Friend Sub New(display As TreeNodeCollection, parent As UltraTreeNode)
            _display = display
            ParentNode = parent
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As UltraTreeNode
            Get
                Return _list(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(key As String) As UltraTreeNode
            Get
                Return _list.First(Function(n) n.Key = key)
            End Get
        End Property
        Public Function Exists(key As String) As Boolean
            Return _list.Any(Function(n) n.Key = key)
        End Function
        ''' <summary>The node of that key at any depth, hidden ones too; Nothing if there is none.</summary>
        Friend Function Find(key As String) As UltraTreeNode
            Return _list.Select(Function(n) If(n.Key = key, n, n.Nodes.Find(key))).FirstOrDefault(Function(n) n IsNot Nothing)
        End Function
        Public Function IndexOf(node As UltraTreeNode) As Integer
            Return _list.IndexOf(node)
        End Function
        Public Function Add(key As String, text As String) As UltraTreeNode
            Return Add(New UltraTreeNode(key, text))
        End Function
        Public Function Add(text As String) As UltraTreeNode
            Return Add(New UltraTreeNode(Nothing, text))
        End Function
        Public Function Add(node As UltraTreeNode) As UltraTreeNode
            Insert(_list.Count, node)
            Return node
        End Function
        Public Sub Insert(index As Integer, node As UltraTreeNode)
            node.Owner = Me
            _list.Insert(index, node)
            Sync()
        End Sub
        Public Sub AddRange(nodes As UltraTreeNode())
            For Each n In nodes
                Add(n)
            Next
        End Sub
        Public Sub Remove(node As UltraTreeNode)
            If _list.Remove(node) Then node.Owner = Nothing : Sync()
        End Sub
        Public Sub RemoveAt(index As Integer)
            Remove(_list(index))
        End Sub
        Public Sub Clear()
            For Each n In _list
                n.Owner = Nothing
            Next
            _list.Clear()
            _display.Clear()
        End Sub
        Friend Sub Sync()
            Dim shown = _list.Where(Function(n) n.Visible).Cast(Of TreeNode).ToArray()
            For Each n In _display.Cast(Of TreeNode).Except(shown).ToArray() : n.Remove() : Next
            For i = 0 To shown.Length - 1
                If i = _display.Count OrElse _display(i) IsNot shown(i) Then _display.Insert(i, shown(i))
            Next
        End Sub
        Public Function GetEnumerator() As NodeEnumerator
            Return New NodeEnumerator(_list.ToList().GetEnumerator())
        End Function
        Private Function GetEnumerator1() As IEnumerator(Of UltraTreeNode) Implements IEnumerable(Of UltraTreeNode).GetEnumerator
            Return GetEnumerator()
        End Function
        Private Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class UltraTreeNodeCellsCollection
        Private ReadOnly _node As UltraTreeNode
        Friend ReadOnly Cells As New List(Of KeyValuePair(Of String, UltraTreeNodeCell))
        Friend Sub New(node As UltraTreeNode)
            _node = node
        End Sub
        Default Public ReadOnly Property Item(key As String) As UltraTreeNodeCell
            Get
                Dim c = Cells.FirstOrDefault(Function(p) String.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase)).Value
                If c Is Nothing Then c = New UltraTreeNodeCell With {.Node = _node} : Cells.Add(New KeyValuePair(Of String, UltraTreeNodeCell)(key, c))
                Return c
            End Get
        End Property
    End Class

    Public Class UltraTreeNode
        Inherits TreeNode
        Friend Owner As TreeNodesCollection
        Private _visible As Boolean = True
        Public Sub New()
            Me.New(Nothing, "")
        End Sub
        Public Sub New(key As String, text As String)
            MyBase.New(text)
            Name = key
            Nodes = New TreeNodesCollection(MyBase.Nodes, Me)
            Cells = New UltraTreeNodeCellsCollection(Me)
        End Sub
        Public Property Key As String
            Get
                Return Name
            End Get
            Set(v As String)
                Name = v
            End Set
        End Property
        Public Shadows ReadOnly Property Nodes As TreeNodesCollection
        Public ReadOnly Property Cells As UltraTreeNodeCellsCollection
        Public ReadOnly Property Override As New Override With {.Node = Me}
        ''' <summary>
        ''' Only stored here: setting it to False neither greys the node out nor stops it being
        ''' selected, as the vendor's node is.
        ''' </summary>
        Public Property Enabled As Boolean = True
        ''' <summary>
        ''' A TreeNode check box has only two states, so setting Indeterminate is stored as
        ''' unchecked and reads back as Unchecked; the vendor's node keeps all three check states.
        ''' </summary>
        Public Property CheckedState As CheckState
            Get
                Return If(Checked, CheckState.Checked, CheckState.Unchecked)
            End Get
            Set(v As CheckState)
                Checked = (v = CheckState.Checked)
            End Set
        End Property
        Public ReadOnly Property IsRootLevelNode As Boolean
            Get
                Return Parent Is Nothing
            End Get
        End Property
        Public Shadows ReadOnly Property Parent As UltraTreeNode
            Get
                Return Owner?.ParentNode
            End Get
        End Property
        Public Shadows ReadOnly Property Level As Integer
            Get
                Return If(Parent Is Nothing, 0, Parent.Level + 1)
            End Get
        End Property
        Public ReadOnly Property HasNodes As Boolean
            Get
                Return Nodes.Count > 0
            End Get
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(v As Boolean)
                _visible = v
                Owner?.Sync()
            End Set
        End Property
        Public Property Expanded As Boolean
            Get
                Return IsExpanded
            End Get
            Set(v As Boolean)
                If v Then Expand() Else Collapse()
            End Set
        End Property
        Public Property Selected As Boolean
            Get
                Return IsSelected
            End Get
            Set(v As Boolean)
                If TreeView IsNot Nothing Then TreeView.SelectedNode = If(v, Me, Nothing)
            End Set
        End Property
        Public Shadows Sub CollapseAll()
            MyBase.Collapse(False)
        End Sub
        Public Sub BringIntoView()
            EnsureVisible()
        End Sub
        Friend Sub ShowCells()
            Text = String.Join("   ", Cells.Cells.Select(Function(p) Convert.ToString(p.Value.Value)))
        End Sub
    End Class

    Public Class SelectEventArgs
        Inherits EventArgs
        Public Sub New(newSelections As List(Of UltraTreeNode))
            Me.NewSelections = newSelections
        End Sub
        Public ReadOnly Property NewSelections As List(Of UltraTreeNode)
    End Class
    Public Delegate Sub AfterNodeSelectEventHandler(sender As Object, e As SelectEventArgs)

    Public Class UltraTree
        Inherits TreeView
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Sub New()
            Nodes = New TreeNodesCollection(MyBase.Nodes, Nothing)
            HideSelection = False
        End Sub
        Public Shadows ReadOnly Property Nodes As TreeNodesCollection
        ''' <summary>
        ''' Nothing links this tree-wide Override to any node, because its Node field stays Nothing,
        ''' so settings made on it show on no node. In the vendor's tree they apply to every node
        ''' that does not set its own.
        ''' </summary>
        Public Property Override As New Override
        Public Property ColumnSettings As New ColumnSettings
        Public Property ViewStyle As ViewStyle
        Public Property Appearance As New Appearance
        Public Property UseAppStyling As Boolean = True
        Public Property StyleSetName As String
        Public Property DisplayStyle As Integer
        Public Shadows Event AfterSelect As AfterNodeSelectEventHandler
        Public Event SelectionDragStart As EventHandler
        Public ReadOnly Property Appearances As New AppearancesCollection
        Protected Overrides Sub OnItemDrag(e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            If e.Item IsNot SelectedNode AndAlso TypeOf e.Item Is TreeNode Then SelectedNode = DirectCast(e.Item, TreeNode)
            RaiseEvent SelectionDragStart(Me, EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' The list holds at most the one node selected in the TreeView, and the SelectionType set
        ''' on an Override is never read. The vendor's tree can keep several nodes selected under
        ''' Extended selection.
        ''' </summary>
        Public ReadOnly Property SelectedNodes As List(Of UltraTreeNode)
            Get
                Dim l As New List(Of UltraTreeNode)
                If TypeOf SelectedNode Is UltraTreeNode Then l.Add(DirectCast(SelectedNode, UltraTreeNode))
                Return l
            End Get
        End Property
        Public Property ImageTransparentColor As Color
        Public Property NodeConnectorColor As Color
        ''' <summary>The node of that key at any depth, shown or hidden; Nothing if there is none.</summary>
        Public Function GetNodeByKey(key As String) As UltraTreeNode
            Return Nodes.Find(key)
        End Function
        Public Function GetNodeFromPoint(p As Point) As UltraTreeNode
            Return TryCast(GetNodeAt(p), UltraTreeNode)
        End Function
        Public Function GetNodeFromPoint(x As Integer, y As Integer) As UltraTreeNode
            Return GetNodeFromPoint(New Point(x, y))
        End Function
        Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent AfterSelect(Me, New SelectEventArgs(SelectedNodes))
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.Layout
    Public Enum GridBagLayoutAllowMoving
        [Default]
        None
        AllowAll
    End Enum
    Public Class GridBagConstraint
        Public Property OriginX As Integer
        Public Property OriginY As Integer
        Public Property SpanX As Integer
        Public Property SpanY As Integer
        Public Property PreferredCellSize As Size
        Public Property PreferredLabelSize As Size
        Public Property MinimumCellSize As Size
        Public Property MinimumLabelSize As Size
        Public Property WeightX As Single
        Public Property AllowCellSizing As UltraWinTree.LayoutSizing
        Public Property AllowLabelSizing As UltraWinTree.LayoutSizing
        Public Property LabelPosition As Integer
    End Class
End Namespace
