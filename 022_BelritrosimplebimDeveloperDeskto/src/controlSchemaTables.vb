Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Infragistics.Win.UltraWinTree

''' <summary>
'''     The 'Schema Tables' control user control.
''' </summary>
''' 
Public Class controlSchemaTables

#Region "PROPERTIES"

    ''' <summary>
    '''     The image provider.
    ''' </summary>
    Private _imageProvider As ImageProvider

    ''' <summary>
    '''     The player of the Schema Table module.
    ''' </summary>
    Private WithEvents _modelPlayer As SingleModelPlayer

    ''' <summary>
    '''     The module configuration.
    ''' </summary>
    ''' 
    Private _configuration As ModuleConfiguration

    ''' <summary>
    '''     The module configuration.
    ''' </summary>
    Friend ReadOnly Property Configuration As ModuleConfiguration
        Get
            Return _configuration
        End Get
    End Property

    ''' <summary>
    '''     Whether empty tables are hidden.
    ''' </summary>
    Private _hideEmpty As Boolean

    ''' <summary>
    '''     The key of the selected TableView node.
    ''' </summary>
    Private _selectedKey As String

#End Region

#Region "METHODS"

    ''' <summary>
    '''     Builds the control for the player; the control holds the module configuration.
    ''' </summary>
    Public Sub New(ByVal modelPlayer As SingleModelPlayer)
        InitializeComponent()
        ' The named node appearances the tree methods look up; the designer creates none.
        For Each key As Integer In {2416, 2430, 2448, 2542, 2586}
            utrvTables.Appearances.Add(Licensing.LicenseManager.ResolveString(key))
        Next
        _modelPlayer = modelPlayer
        _configuration = New ModuleConfiguration()
    End Sub

    ''' <summary>
    '''     Disposes the control.
    ''' </summary>
    Friend Sub DisposeControl()
        ' The tree is cleared while the player and configuration are still set, before the
        ' references are released and the control is disposed.
        ClearTree()
        ' Assigning Nothing to a WithEvents field detaches its Handles subscriptions, so the model
        ' events stop reaching this control.
        _modelPlayer = Nothing
        _imageProvider = Nothing
        _configuration = Nothing
        MyBase.Dispose()
    End Sub

    ''' <summary>
    '''     The method loads the available classifications into the style list.
    ''' </summary>
    Friend Sub LoadStyles()
        uceStyle.Items.Clear()
        uceStyle.Items.Add(Licensing.LicenseManager.ResolveString(2616), Licensing.LicenseManager.ResolveString(2628))

        For Each classification As ClassificationBase In _modelPlayer.Cube.Classifications
            If TypeOf classification Is SemanticClassificationSystem Then
                ' Only semantic classification systems can be chosen as a style. Their source key
                ' is the item value that ReloadTree passes to loadClassification.
                uceStyle.Items.Add(classification.SourceKey, classification.Name)
            End If
        Next

        ' This raises ValueChanged, which does nothing until _isLoaded is True. For that reason
        ' the model is loaded directly afterwards.
        uceStyle.SelectedIndex = 0
        LoadModel()
        _isLoaded = True
    End Sub

    ''' <summary>
    '''     Loads the model views.
    ''' </summary>
    Private Sub LoadModel()
        utrvTables.Nodes.Clear()

        ' The tree stays empty when no model view is active.
        If _modelPlayer.ActiveModelView Is Nothing Then
            Return
        End If

        Dim classificationKey As String = Nothing
        Dim classification As ClassificationBase = Nothing

        ' The colouring classification comes from the module configuration, not from the style
        ' list. Without a stored key, tables are coloured only by content.
        If Configuration.TryGetValue(Licensing.LicenseManager.ResolveString(2640), classificationKey) Then
            classification = _modelPlayer.Cube.Classifications(classificationKey)
        End If

        ' Iterate in model and add TableView-s.
        For Each table As TableView In _modelPlayer.ActiveModelView.ModelView.InScopeTables
            ' Filtered-in tables are always listed unless empty and hidden. Filtered-out tables
            ' appear only when they carry the configured classification.
            If table.IsFilteredIn Then
                ' A table counts as empty if it is empty or has no rows. Or evaluates both
                ' properties.
                If table.IsEmpty _
                    Or
                       Not table.HasRows Then
                    ' Without a classification, every empty table gets the empty appearance, or is
                    ' skipped when empty tables are hidden.
                    If classification Is Nothing Then
                        '--- CLASSIFICATION NOT SELECTED
                        If _hideEmpty Then Continue For
                        ' add node to tree
                        Dim node As UltraTreeNode = utrvTables.Nodes.Add(table.DefaultIdentity.SourceKey.ToString(), _
                                                                         String.Format(Licensing.LicenseManager.ResolveString(2690), table.Name, table.FilteredInRows.Count))
                        node.Tag = table
                        node.Override.NodeAppearance = utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2448))
                    Else
                        '--- CLASSIFICATION SELECTED
                        If Not table.ColumnClassifications.HasClassifiedColumns(classification) Then
                            ' TableView was not classified
                            If _hideEmpty Then Continue For
                            Dim node As UltraTreeNode = utrvTables.Nodes.Add(table.DefaultIdentity.SourceKey.ToString(), _
                                                                             String.Format(Licensing.LicenseManager.ResolveString(2690), table.Name, table.FilteredInRows.Count))
                            node.Tag = table
                            node.Override.NodeAppearance = utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2448))
                        Else
                            ' TableView was classified
                            Dim node As UltraTreeNode = utrvTables.Nodes.Add(table.DefaultIdentity.SourceKey.ToString(), _
                                                                             String.Format(Licensing.LicenseManager.ResolveString(2690), table.Name, table.FilteredInRows.Count))
                            node.Tag = table
                            node.Override.NodeAppearance = utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2586))
                        End If
                    End If
                Else
                    ' DataModelView was NOT empty
                    Dim node As UltraTreeNode = utrvTables.Nodes.Add(table.DefaultIdentity.SourceKey.ToString(), _
                                                                     String.Format(Licensing.LicenseManager.ResolveString(2690), table.Name, table.FilteredInRows.Count))
                    node.Tag = table
                    ' Non-empty tables are coloured by whether their model table has 3D reference
                    ' geometry.
                    If table.ModelTable.HasReferenceGeometry3D Then
                        node.Override.NodeAppearance = utrvTables.Appearances.Item(Licensing.LicenseManager.ResolveString(2430))
                    Else
                        node.Override.NodeAppearance = utrvTables.Appearances.Item(Licensing.LicenseManager.ResolveString(2416))
                    End If
                End If
            Else
                ' FilteredOut
                If classification Is Nothing Then Continue For
                If Not table.ModelView.TableClassifications.HasClassification(classification, table) Then Continue For
                ' add new
                Dim node As UltraTreeNode = utrvTables.Nodes.Add(table.DefaultIdentity.SourceKey.ToString(), table.Name)
                node.Tag = table
                node.Override.NodeAppearance = Me.utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2586))
            End If
        Next

        ' Select the known selected table view
        SelectKnownNode()
    End Sub

    ''' <summary>
    '''     Removes all nodes of the tree.
    ''' </summary>
    Private Sub ClearTree()
        utrvTables.Nodes.Clear()
    End Sub

    ''' <summary>
    '''     Looks for the previously selected TableView node and selects it.
    ''' </summary>
    Private Sub SelectKnownNode()
        If _selectedKey IsNot Nothing Then
            ' _selectedKey is String.Empty after a non-table node was selected, so nothing is
            ' reselected then.
            If utrvTables.Nodes.Exists(_selectedKey) Then
                Dim selectedNode As UltraTreeNode = utrvTables.Nodes.Item(_selectedKey)
                selectedNode.Selected = True
                selectedNode.BringIntoView()
            Else
                Return
            End If
        End If
    End Sub

    ''' <summary>
    '''     Loads the tree of the given classification.
    ''' </summary>
    ''' <param name="key">The key of the classification.</param>
    Public Sub loadClassification(key As String)
        ClearTree()

        Dim classification As ClassificationBase
        Dim rootNode As UltraTreeNode

        If _modelPlayer.ActiveModelView Is Nothing Then
            Return
        End If
        classification = _modelPlayer.ActiveModel.Cube.Classifications(key)
        rootNode = Me.utrvTables.Nodes.Add(classification.SourceKey.ToString(), classification.Name)
        rootNode.Override.NodeAppearance = Me.utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2542))
        rootNode.Tag = classification

        AddClassificationChildren(classification, rootNode)
        If _hideEmpty Then
            RemoveUncheckedNodes(rootNode)
        End If
        SelectKnownNode()
    End Sub

    ''' <summary>
    '''     Recursively removes the unchecked child nodes of the given node.
    ''' </summary>
    ''' <param name="parentNode">The node whose children are checked.</param>
    Private Sub RemoveUncheckedNodes(ByVal parentNode As UltraTreeNode)
        Dim uncheckedNodes As New List(Of UltraTreeNode)
        ' Unchecked nodes are collected first and removed afterwards, because removing from the
        ' collection while enumerating it would break the For Each.
        For Each childNode As UltraTreeNode In parentNode.Nodes
            If childNode.CheckedState = CheckState.Unchecked Then uncheckedNodes.Add(childNode)
        Next
        ' remove the unchecked nodes
        For Each childNode As UltraTreeNode In uncheckedNodes
            parentNode.Nodes.Remove(childNode)
        Next
        ' Only the surviving children are searched further. The root node itself is never removed.
        For Each childNode As UltraTreeNode In parentNode.Nodes
            RemoveUncheckedNodes(childNode)
        Next
    End Sub

    ''' <summary>
    '''     Recursive method adding the nodes of the children of the given classification to the given node with their respective
    '''     TableView-s.
    ''' </summary>
    ''' <param name="classification">The classification which children will be added.</param>
    ''' <param name="parentNode">The tree node that will be the parent of the newly added nodes.</param>
    Private Sub AddClassificationChildren(ByVal classification As ClassificationBase, ByVal parentNode As UltraTreeNode)
        ' add children
        For Each child As ClassificationBase In classification.Children
            Dim childNode As UltraTreeNode = parentNode.Nodes.Add(child.SourceKey.ToString(), child.Name)
            childNode.Override.NodeAppearance = Me.utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2542))
            childNode.Tag = child
            ' Classification nodes start unchecked and become checked only through
            ' CheckParentChain, when a non-empty table lies somewhere below them.
            ' RemoveUncheckedNodes depends on this.
            childNode.CheckedState = CheckState.Unchecked

            ' find tables in this classification
            For Each table As TableView In _modelPlayer.ActiveModelView.ModelView.FilteredInTables
                If table.Classifications.ContainsDirectly(child.Key) Then
                    Dim tableNode As UltraTreeNode = childNode.Nodes.Add(table.DefaultIdentity.SourceKey.ToString(), _
                                                                         table.Name & Licensing.LicenseManager.ResolveString(2712) & table.FilteredInRows.Count & ")")
                    tableNode.Tag = table
                    If table.IsEmpty Then
                        ' TableView was empty
                        tableNode.Override.NodeAppearance = utrvTables.Appearances.Item(Licensing.LicenseManager.ResolveString(2448))
                        tableNode.CheckedState = CheckState.Unchecked
                    Else
                        ' TableView was non empty
                        tableNode.Override.NodeAppearance = utrvTables.Appearances.Item(Licensing.LicenseManager.ResolveString(2416))
                        tableNode.CheckedState = CheckState.Checked
                        ' Marks the whole branch up to and including the root as having content.
                        CheckParentChain(childNode)
                    End If
                End If
            Next
            ' Recursion runs after this node's tables are added, so the tables come before the
            ' sub-classifications.
            AddClassificationChildren(child, childNode)
        Next
    End Sub

    ''' <summary>
    '''     Recursive function setting a node and its whole parent chain to checked.
    ''' </summary>
    ''' <param name="node">The node to check.</param>
    Private Sub CheckParentChain(ByVal node As UltraTreeNode)
        node.Override.NodeAppearance = utrvTables.Appearances(Licensing.LicenseManager.ResolveString(2510))
        node.CheckedState = CheckState.Checked
        If Not node.IsRootLevelNode Then
            CheckParentChain(node.Parent)
        End If
    End Sub

    ''' <summary>
    '''     Reloads the tree for the selected style.
    ''' </summary>
    Private Sub ReloadTree()
        Dim style As String = uceStyle.SelectedItem.DataValue.ToString()
        ' The first style item is the plain model list. The text filter is applied only to that
        ' list, not to a classification tree.
        If style = Licensing.LicenseManager.ResolveString(2616) Then
            LoadModel()
            ApplyFilter()
        Else
            loadClassification(uceStyle.SelectedItem.DataValue.ToString())
        End If
    End Sub

    ''' <summary>
    '''     Shows only the root nodes whose text contains the filter text.
    ''' </summary>
    Private Sub ApplyFilter()
        ' Both sides are upper-cased, so matching ignores case. For example, "wall" matches a node
        ' whose text contains "Walls".
        Dim filterText As String = utxtFilter.Text.ToUpper()
        ' Only root nodes are checked. In the model list these are the tables.
        For Each node As UltraTreeNode In utrvTables.Nodes
            If String.IsNullOrEmpty(filterText) Then
                node.Visible = True
            ElseIf node.Text.ToUpper().Contains(filterText) Then
                node.Visible = True
            Else
                node.Visible = False
            End If
        Next
    End Sub

#Region "EVENTS"

#Region "All changes synchro event"

    ''' <summary>
    '''     Handles the event of selection changed to handle the sync.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">
    '''     The selection change event es argument contains the currect and the
    '''     previous selected item.
    ''' </param>
    Private Sub OnTreeAfterSelect(ByVal sender As Object, ByVal e As SelectEventArgs) Handles utrvTables.AfterSelect
        Dim selectedNode As UltraTreeNode
        Dim selectedTable As TableView

        ' When a selection event carries no new nodes, the remembered key is kept.
        If e.NewSelections.Count = 0 Then Return

        selectedNode = e.NewSelections(0)
        ' select in model player
        _selectedKey = String.Empty
        If TypeOf selectedNode.Tag Is TableView Then
            ' The key is kept for filtered-out tables too, but only filtered-in tables are
            ' selected in the player.
            _selectedKey = selectedNode.Key
            selectedTable = CType(selectedNode.Tag, TableView)
            If selectedTable.IsFilteredIn Then
                _modelPlayer.SetTableViewSelection(selectedTable)
                Return
            End If
        End If
    End Sub

    ''' <summary>
    '''     Handles the LostFocus event of the utrvTables control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' 
    Private Sub OnTreeLostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles utrvTables.LostFocus
        ' Clearing the selection on focus loss means that clicking the same node again raises
        ' AfterSelect again.
        utrvTables.SelectedNodes.Clear()
    End Sub

    ''' <summary>
    '''     Handles the SelectionDragStart event of the utrvTables control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' 
    Private Sub OnTreeSelectionDragStart(ByVal sender As Object, ByVal e As EventArgs) Handles utrvTables.SelectionDragStart
        Dim draggedNode As UltraTreeNode
        Dim wrapper As DragDropWrapper = Nothing
        Dim draggedObject As Object = Nothing

        draggedNode = utrvTables.SelectedNodes(0)
        If draggedNode Is Nothing Then Return

        draggedObject = draggedNode.Tag

        If TypeOf draggedObject Is TableView Then
            wrapper = New DragDropWrapper(CType(draggedObject, TableView))
        ElseIf TypeOf draggedObject Is ColumnView Then
            wrapper = New DragDropWrapper(CType(draggedObject, ColumnView))
        End If

        ' begin drag
        If wrapper IsNot Nothing Then
            ' Tables and columns are offered with the Link effect only. Other tags start no drag.
            utrvTables.DoDragDrop(wrapper, DragDropEffects.Link)
        End If
    End Sub

    Private _isMouseDown As Boolean
    Private _mouseDownNode As UltraTreeNode
    Private _mouseDownLocation As Point

    ''' <summary>
    '''     Handles the MouseDown event of the utrvTables control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' 
    Private Sub OnTreeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utrvTables.MouseDown
        ' store the node under the cursor
        _mouseDownNode = utrvTables.GetNodeFromPoint(e.Location)
        ' A drag can start only from a press on a node. Pressing on empty space disarms it.
        If _mouseDownNode Is Nothing Then
            _isMouseDown = False
        Else
            _isMouseDown = True
            _mouseDownLocation = e.Location

        End If
    End Sub

    ''' <summary>
    '''     Handles the MouseUp event of the utrvTables control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' 
    Private Sub OnTreeMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utrvTables.MouseUp
        _isMouseDown = False
    End Sub

    ''' <summary>
    '''     Handles the MouseMove event of the utrvTables control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' 
    Private Sub OnTreeMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles utrvTables.MouseMove
        Dim wrapper As DragDropWrapper = Nothing

        ' Any movement of one pixel or more starts the drag. The flag is cleared before DoDragDrop
        ' so that one press starts at most one drag.
        If _isMouseDown AndAlso e.Location <> _mouseDownLocation Then
            _isMouseDown = False
            ' take the object of the node under the cursor
            Me.Tag = _mouseDownNode.Tag
            If TypeOf Me.Tag Is TableView Then
                ' filteredIn, drag only
                If CType(Me.Tag, TableView).IsFilteredIn Then
                    wrapper = New DragDropWrapper(CType(Me.Tag, TableView))
                End If
            ElseIf TypeOf Me.Tag Is ColumnView Then
                wrapper = New DragDropWrapper(CType(Me.Tag, ColumnView))
            End If
        End If

        ' begin drag
        If wrapper IsNot Nothing Then
            utrvTables.DoDragDrop(wrapper, DragDropEffects.Link)
        End If
    End Sub

#End Region

    ''' <summary>
    '''     Handles the ValueChanged event of the filter text box.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnFilterValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles utxtFilter.ValueChanged
        If _isLoaded Then
            ApplyFilter()
        End If
    End Sub

    ''' <summary>
    '''     Handles the CheckedChanged event of the 'Hide empty' check box.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnHideEmptyCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles uceHideEmpty.CheckedChanged
        If _isLoaded Then
            ' Reads the check box only here. Until the first change, _hideEmpty keeps its initial
            ' False.
            _hideEmpty = uceHideEmpty.Checked
            ReloadTree()
        End If
    End Sub

    ''' <summary>
    '''     Handles the ValueChanged event of the style list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnStyleValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles uceStyle.ValueChanged
        If _isLoaded Then
            ReloadTree()
        End If
    End Sub

    ''' <summary>
    '''     Handles the 'Active model view changed' event.
    ''' </summary>
    ''' <param name="player"></param>
    ''' <param name="args"></param>
    Private Sub OnModelViewActivated(ByVal player As SingleModelPlayer, ByVal args As ModelViewActivateEventArgs) Handles _modelPlayer.ModelViewActivated
        ' Model events can still arrive after disposal, when the tree no longer exists.
        If IsDisposed Then
            Return
        End If

        LoadModel()
    End Sub

    ''' <summary>
    '''     Handles the 'Active model view configuration changed' event.
    ''' </summary>
    ''' <param name="player"></param>
    ''' <param name="args"></param>
    Private Sub OnActiveModelViewConfigurationChanged(ByVal player As SingleModelPlayer, ByVal args As EventArgs) _
        Handles _modelPlayer.ActiveModelViewConfigurationChanged
        If Me.IsDisposed Then
            Return
        End If
        ' the tree was already loaded by the reload
        If _reloaded Then
            _reloaded = False
            Return
        End If

        LoadModel()
    End Sub

    ''' <summary>
    ''' Set only by the reload handler and cleared by the next configuration-changed event or once
    ''' the pending messages are processed, so the tree is not rebuilt twice when a reload also
    ''' raises a configuration change.
    ''' </summary>
    Private _reloaded As Boolean

    ''' <summary>
    '''     Handles the 'Active model view reloaded' event.
    ''' </summary>
    ''' <param name="player"></param>
    ''' <param name="args"></param>
    Private Sub OnActiveModelViewReloaded(ByVal player As SingleModelPlayer, ByVal args As ModelViewReloadEventArgs) _
        Handles _modelPlayer.ActiveModelViewReloaded
        If Me.IsDisposed Then
            Return
        End If

        ' The data-cube was entirely changed on the physical level
        LoadModel()
        ' Set after LoadModel so the configuration-changed event that may follow skips its own
        ' LoadModel. The flag is consumed once, or cleared once the pending messages are processed.
        If IsHandleCreated Then
            _reloaded = True
            BeginInvoke(New MethodInvoker(Sub() _reloaded = False))
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The filter, hide-empty and style handlers do nothing while this is False.
    ''' </summary>
    Private _isLoaded As Boolean


End Class
