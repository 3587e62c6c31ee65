''' <summary>
''' A palette panel that shows, as a tree, the identities and classifications of the one table view
''' or column view selected in the linked model player. It also fills a detail panel with the data
''' of whichever tree node the user then selects. Each selection event rebuilds the tree from
''' nothing through ClearProperties, giving every node a key from a shared counter and storing the
''' model object in its Tag. The select and drag handlers read that Tag back. SetPlayer links a
''' player and clears the idle flag; Unload empties the tree, drops the player and sets the flag.
''' </summary>
Public Class controlSchemaProperties
    Implements IPaletteModule

#Region "Initialization"

    ''' <summary>
    ''' Being WithEvents, assigning a player here attaches the Handles methods below to it, and
    ''' setting it to Nothing in Unload detaches them.
    ''' </summary>
    Private WithEvents _modelPlayer As Players.SingleModelPlayer

    ''' <summary>
    ''' Starts as an empty Guid and is filled once, on the first read of InstanceGuid, so each
    ''' instance keeps one identifier for its lifetime.
    ''' </summary>
    Private _guidObject As Guid
    ''' <summary>
    ''' Never reset, not even when the tree is cleared, so every key handed out by GetNextIndex
    ''' differs from all earlier ones.
    ''' </summary>
    Private _iNextIndex As Integer
    Private _imageList As New ImageProvider

    ''' <summary>
    ''' When True, view activation and configuration changes leave the tree alone; only Unload sets
    ''' it and only SetPlayer clears it.
    ''' </summary>
    Private _bIdle As Boolean = False

#End Region

#Region "Methods"

    ''' <summary>
    ''' Increments before returning, so the first call gives "1", the next "2", and so on; the
    ''' result is used as the node key for every node this control adds.
    ''' </summary>
    Private Function GetNextIndex() As String
        _iNextIndex += 1
        Return _iNextIndex.ToString()
    End Function

#End Region

#Region "Implemented Items"
    Public ReadOnly Property Guid As Guid Implements IPaletteModule.Guid
        Get
            ' Built from a resource string on each read, so the value is the same for every
            ' instance; the Guid constructor throws if that string is not in a GUID format.
            Return New Guid(My.Resources.GUID_SCHEMA_PROPERTIES)
        End Get
    End Property

    Public ReadOnly Property InstanceGuid As Guid Implements IPaletteModule.InstanceGuid
        Get
            ' Comparing a Guid with Nothing tests for Guid.Empty, so a new identifier is made only
            ' on the first read.
            If _guidObject = Nothing Then
                _guidObject = Guid.NewGuid
            End If
            Return _guidObject
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IPaletteModule.Name
        Get
            Return My.Resources.label_ControlSchemaProperties
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IPaletteModule.Description
        Get
            Return My.Resources.message_ControlSchemaProperties
        End Get
    End Property

    Public ReadOnly Property Image As Bitmap Implements IPaletteModule.Image
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements IPaletteModule.Enabled
        Get
            Return True
        End Get
    End Property

    Public Sub SetPlayer(modelPlayer As Players.SingleModelPlayer) Implements IPaletteModule.SetPlayer
        _modelPlayer = modelPlayer
        _bIdle = False
    End Sub

    Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
        Get
            ' The control itself is the content the palette hosts.
            Return Me
        End Get
    End Property

    Public Sub Load() Implements IPaletteModule.Load

    End Sub

    Public Sub Unload() Implements IPaletteModule.Unload
        ' The tree is cleared before the player is dropped, so no nodes keep Tags that point into
        ' a model that is no longer linked.
        ClearProperties()
        _modelPlayer = Nothing
        _bIdle = True
    End Sub

    Private Sub _modelPlayer_ModelViewActivated(playerLinked As Players.SingleModelPlayer, e As Players.ModelViewActivateEventArgs) Handles _modelPlayer.ModelViewActivated
        ' Once unloaded, and until a player is set again, activation and configuration changes
        ' no longer touch the tree.
        If _bIdle Then Return
        ' A newly activated view makes the shown selection stale, so the tree and the detail panel
        ' are emptied.
        ClearProperties()
    End Sub
    Private Sub _modelPlayer_ActiveModelViewConfigurationChanged(playerLinked As Players.SingleModelPlayer, e As EventArgs) Handles _modelPlayer.ActiveModelViewConfigurationChanged
        If _bIdle Then Return
        ClearProperties()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree for a table view: a root node for the view, an expanded identities header
    ''' with one node per identity, and, only when the view has classifications, a classifications
    ''' header.
    ''' </summary>
    Private Sub _modelPlayer_TableViewSelectionChanged(playerLinked As Players.SingleModelPlayer, e As Players.TableViewSelectionChangedEventArgs) Handles _modelPlayer.TableViewSelectionChanged
        Dim tvSelected As Core.DataCube.DataModelView.TableView
        Dim nodTable As Infragistics.Win.UltraWinTree.UltraTreeNode, nodIdentities As Infragistics.Win.UltraWinTree.UltraTreeNode, nodIdentityValues As Infragistics.Win.UltraWinTree.UltraTreeNode

        ClearProperties()

        ' The tree was already cleared, so selecting zero or two table views leaves an empty tree
        ' and a blank detail panel.
        If e.Selection.Count <> 1 Then Exit Sub

        tvSelected = e.Selection.First

        ' add tableview node
        nodTable = utrvProperties.Nodes.Add(GetNextIndex, tvSelected.Name)
        ' The TableView Tag is neither an identity nor a classification, so selecting this node
        ' clears the detail panel in AfterSelect.
        nodTable.Tag = tvSelected

        nodTable.Override.NodeAppearance.Image = _imageList.GetTableImage(tvSelected.ModelTable, ImageSize.Small)

        nodTable.Expanded = True

        ' add identities node
        nodIdentities = nodTable.Nodes.Add(GetNextIndex, My.Resources.label_Identities)
        ' The integer is an index into the tree's image list; table headers use 1 where column
        ' headers use 3.
        nodIdentities.Override.NodeAppearance.Image = 1
        nodIdentities.Expanded = True

        ' loop trough identities
        For Each idBase As Core.DataCube.Identification.IdentityBase In tvSelected.Identities
            ' The default identity is found by Equals, so only the identity equal to
            ' DefaultIdentity gets the default marker appended to its text.
            ExpandNodeWithIdentity(idBase, nodIdentities, idBase.Equals(tvSelected.DefaultIdentity))
        Next

        ' clasifications of tableview
        If tvSelected.Classifications.Count = 0 Then Exit Sub

        ' identity header
        nodIdentityValues = nodTable.Nodes.Add(GetNextIndex, My.Resources.label_Classifications)
        nodIdentityValues.Override.NodeAppearance.Image = 1
        nodIdentityValues.Expanded = True

        ' anderer klassifications
        For Each cla As Core.DataCube.Identification.ClassificationBase In tvSelected.Classifications
            ' Members of a classification system get that system's name appended in parentheses,
            ' while a classification that is itself a system is skipped inside
            ' ExpandClassification.
            If cla.IsSystemMember = False Then
                ExpandClassification(cla, nodIdentityValues)
            Else
                ExpandClassification(cla, nodIdentityValues, cla.System.Name)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Same shape as the table case, with an extra mapping node showing the model column, image
    ''' index 3 for the headers, and headers left collapsed.
    ''' </summary>
    Private Sub _modelPlayer_ColumnViewSelectionChanged(playerLinked As Players.SingleModelPlayer, e As Players.ColumnViewSelectionChangedEventArgs) Handles _modelPlayer.ColumnViewSelectionChanged
        Dim idBase As Core.DataCube.Identification.IdentityBase
        Dim cvSelected As Core.DataCube.DataModelView.ColumnView
        Dim nodColumn As Infragistics.Win.UltraWinTree.UltraTreeNode, nodIdentities As Infragistics.Win.UltraWinTree.UltraTreeNode, nodIdentityValues As Infragistics.Win.UltraWinTree.UltraTreeNode

        ClearProperties()

        If e.Selection.Count <> 1 Then Exit Sub

        cvSelected = e.Selection.First

        ' add columnview node
        nodColumn = utrvProperties.Nodes.Add(GetNextIndex, cvSelected.Name)
        nodColumn.Tag = cvSelected
        nodColumn.Override.NodeAppearance.Image = _imageList.GetColumnImage(cvSelected.ModelColumn, ImageSize.Small)

        ' mapping node
        nodColumn.Nodes.Add(GetNextIndex, My.Resources.header_mapping & cvSelected.ModelColumn.ToString()).Override.NodeAppearance.Image = 6

        ' add identities node
        nodIdentities = nodColumn.Nodes.Add(GetNextIndex, My.Resources.label_Identities)
        nodIdentities.Override.NodeAppearance.Image = 3

        ' loop trough identities
        For Each idBase In cvSelected.Identities
            ExpandNodeWithIdentity(idBase, nodIdentities, idBase.Equals(cvSelected.DefaultIdentity))
        Next

        ' clasifications of columnview
        If cvSelected.Classifications.Count = 0 Then Exit Sub

        ' classification header
        nodIdentityValues = nodColumn.Nodes.Add(GetNextIndex, My.Resources.label_Classifications)
        nodIdentityValues.Override.NodeAppearance.Image = 3

        ' anderer klassifications
        For Each cla As Core.DataCube.Identification.ClassificationBase In cvSelected.Classifications
            ' An empty suffix is passed here, so column classifications never show a system name
            ' even when they belong to one.
            ExpandClassification(cla, nodIdentityValues, "")
        Next

    End Sub

    ''' <summary>
    ''' Every rebuild starts here, so old nodes and details never mix with a new selection.
    ''' </summary>
    Private Sub ClearProperties()
        utrvProperties.Nodes.Clear()

        ClearDetailPanel()
    End Sub

    ''' <summary>
    ''' Also called from AfterSelect when the selected node carries neither an identity nor a
    ''' classification.
    ''' </summary>
    Private Sub ClearDetailPanel()
        ' Methode zum Löschen der Details

        ulblSourceKey.Text = ""

        ulblName.Text = ""
        ulblDescription.Text = ""
        ulblType.Text = ""

        ulblDefinedBy.Text = ""
        ulblReference.Text = ""
        ulblLevel.Text = ""
    End Sub

    ''' <summary>
    ''' Expands the node with given identity.
    ''' </summary>
    ''' <param name="idSelected">The identity to be added to the tree node.</param>
    ''' <param name="trnIdentities">The parent tree node where to add the identity node.</param>
    ''' <param name="bIsDefault">Boolean value to mark this identity as default.</param>
    Private Sub ExpandNodeWithIdentity(idSelected As Core.DataCube.Identification.IdentityBase, trnIdentities As Infragistics.Win.UltraWinTree.UltraTreeNode, bIsDefault As Boolean)

        Dim trnIdentityValues As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim strNodeName As String

        ' set nodename default
        strNodeName = idSelected.Name

        ' is this the default identity
        If bIsDefault Then
            ' For example, an identity named "Id" that is the default shows as "Id" followed by
            ' the resource's marker text.
            strNodeName &= My.Resources.messagebox_DefaultItemIdentifier
        End If

        ' add tree node
        Dim trnIdentity As Infragistics.Win.UltraWinTree.UltraTreeNode = trnIdentities.Nodes.Add(GetNextIndex, strNodeName)
        trnIdentity.Override.NodeAppearance.Image = 2
        trnIdentity.Tag = idSelected
        ' Scrolls the tree so the new node is visible; with many identities the view ends on the
        ' last one added.
        trnIdentity.BringIntoView()

        ' get metdata values of identity
        If idSelected.Metadata.Count = 0 Then Exit Sub

        ' header
        trnIdentityValues = trnIdentity.Nodes.Add(GetNextIndex, My.Resources.label_MetadataItems)
        ' The metadata header is added only when the identity has at least one item, so identities
        ' without metadata have no empty header.
        trnIdentityValues.BringIntoView()

        ' add singlevalue nodes
        For Each mdi As Core.DataCube.Identification.MetadataItem In idSelected.Metadata.Items
            ExpandIdentityValue(mdi, trnIdentityValues)
        Next

    End Sub

    ''' <summary>
    ''' Expands node for given identity value.
    ''' </summary>
    ''' <param name="valIdentity">Identity value to add.</param>
    ''' <param name="trnParent">Parent node.</param>
    Private Sub ExpandIdentityValue(valIdentity As Core.DataCube.Identification.MetadataItem, trnParent As Infragistics.Win.UltraWinTree.UltraTreeNode)

        ' V1.2 is the value nothing?
        If String.IsNullOrEmpty(valIdentity.Value) Then
            ' A null or empty value uses a different format that takes only the key, so no blank
            ' value is shown.
            trnParent.Nodes.Add(GetNextIndex, String.Format(My.Resources.message_Metadata_ValuesEmpty, valIdentity.Key))
            Exit Sub
        End If

        ' add subball value
        trnParent.Nodes.Add(GetNextIndex, String.Format(My.Resources.message_Metadata_Values, valIdentity.Key, valIdentity.Value))

    End Sub

    ''' <summary>
    ''' Expands node for given classification
    ''' </summary>
    ''' <param name="claSelected">Classification to add</param>
    ''' <param name="trnParent">Parent node</param>
    Private Sub ExpandClassification(claSelected As Core.DataCube.Identification.ClassificationBase, trnParent As Infragistics.Win.UltraWinTree.UltraTreeNode, Optional strAddText As String = "")

        Dim trnClassification As Infragistics.Win.UltraWinTree.UltraTreeNode

        ' A system classification gets no node, and this also stops the parent recursion further
        ' down once it reaches one.
        If claSelected.IsSystem Then Exit Sub

        ' add classification to parent node
        If strAddText = "" Then
            trnClassification = trnParent.Nodes.Add(GetNextIndex, claSelected.Name)
        Else
            ' For example, a classification "Color" whose system is "Paint" shows as "Color
            ' (Paint)".
            trnClassification = trnParent.Nodes.Add(GetNextIndex, String.Concat(claSelected.Name, " (", strAddText, ")"))
        End If

        trnClassification.Override.NodeAppearance.Image = 2

        ' set tag object
        trnClassification.Tag = claSelected
        ' After this node, its parent is added beneath it, then that parent's parent, and so on
        ' until a root or a system classification ends the recursion. For the chain Leaf, Mid,
        ' Root the tree nests Leaf > Mid > Root. Parents get no suffix because the recursive call
        ' uses the default empty text.
        trnClassification.BringIntoView()

        ' Ist es eine Wurzelklassifikation, dann geh raus
        If claSelected.IsRoot Then Exit Sub

        ' if classification has parents, then process them
        ExpandClassification(claSelected.Parent, trnClassification)

    End Sub

    ''' <summary>
    ''' Fills the detail panel from the Tag of the first newly selected node. Semantic types also
    ''' show the defining group, reference and level, named types blank those three, and any other
    ''' Tag clears the panel.
    ''' </summary>
    Private Sub utrvProperties_AfterSelect(sender As Object, e As Infragistics.Win.UltraWinTree.SelectEventArgs) Handles utrvProperties.AfterSelect

        ' A deselection with nothing newly selected leaves the panel as it was.
        If e.NewSelections.Count = 0 Then Exit Sub

        If TypeOf e.NewSelections(0).Tag Is Core.DataCube.Identification.IdentityBase Then

            Dim idBase As Core.DataCube.Identification.IdentityBase = e.NewSelections(0).Tag

            ulblSourceKey.Text = idBase.SourceKey
            ulblName.Text = idBase.Name
            ulblDescription.Text = idBase.Description

            If TypeOf idBase Is Core.DataCube.Identification.SemanticIdentity Then
                ulblType.Text = My.Resources.message_SemanticIdentity
                ulblDefinedBy.Text = CType(CType(idBase, Core.DataCube.Identification.SemanticIdentity).Source, Core.DataCube.Identification.IdentificationGroupBase).Name
                ulblReference.Text = CType(idBase, Core.DataCube.Identification.SemanticIdentity).DefinitionReference.ToString()
                ulblLevel.Text = CType(idBase, Core.DataCube.Identification.SemanticIdentity).SemanticLevel.ToString()
            ElseIf TypeOf idBase Is Core.DataCube.Identification.NamedIdentity Then
                ulblType.Text = My.Resources.message_NamedIdentity
                ulblDefinedBy.Text = ""
                ulblReference.Text = ""
                ulblLevel.Text = ""
            End If
        ElseIf TypeOf e.NewSelections(0).Tag Is Core.DataCube.Identification.ClassificationBase Then
            Dim cla As Core.DataCube.Identification.ClassificationBase = e.NewSelections(0).Tag

            ulblSourceKey.Text = cla.SourceKey
            ulblName.Text = cla.Name
            ulblDescription.Text = cla.Description

            If TypeOf cla Is Core.DataCube.Identification.SemanticClassification Then
                ulblType.Text = My.Resources.message_SemanticIdentity
                ulblDefinedBy.Text = CType(CType(cla, Core.DataCube.Identification.SemanticClassification).Source, Core.DataCube.Identification.IdentificationGroupBase).Name
                ulblReference.Text = CType(cla, Core.DataCube.Identification.SemanticClassification).DefinitionReference.ToString()
                ' Unlike the identity case, the level of a semantic classification is read from
                ' its source group, and its type label uses the same resource text as semantic
                ' identities.
                ulblLevel.Text = CType(cla, Core.DataCube.Identification.SemanticClassification).Source.SemanticLevel.ToString()

            ElseIf TypeOf cla Is Core.DataCube.Identification.NamedClassification Then
                ulblType.Text = My.Resources.message_NamedIdentity
                ulblDefinedBy.Text = ""
                ulblReference.Text = ""
                ulblLevel.Text = ""
            End If

        Else
            ClearDetailPanel()
        End If
    End Sub

    ''' <summary>
    ''' Only identity nodes can be dragged; the identity is wrapped together with the model view of
    ''' the player's active view and offered as a link.
    ''' </summary>
    Private Sub utrvProperties_SelectionDragStart(sender As Object, e As EventArgs) Handles utrvProperties.SelectionDragStart

        Dim trnSelected As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim ddv As DragDropWrapper = Nothing

        trnSelected = utrvProperties.SelectedNodes(0)
        If trnSelected Is Nothing Then Exit Sub

        Dim objDraggable As Object = trnSelected.Tag

        If TypeOf objDraggable Is Core.DataCube.Identification.IdentityBase Then
            ddv = New DragDropWrapper(CType(objDraggable, Core.DataCube.Identification.IdentityBase), _modelPlayer.ActiveModelView.ModelView)
        End If

        ' Classification and header nodes leave the wrapper unset, so no drag operation starts for
        ' them.
        If ddv Is Nothing = False Then utrvProperties.DoDragDrop(ddv, DragDropEffects.Link)

    End Sub
#End Region

    Private Sub uchkDetails_CheckedChanged(sender As Object, e As EventArgs) Handles uchkDetails.CheckedChanged
        ' The check box shows the detail panel when checked and collapses it when unchecked.
        scInfo.Panel2Collapsed = Not uchkDetails.Checked
    End Sub

    Private Sub tsmiCopyKey_Click(sender As Object, e As EventArgs) Handles tsmiCopyKey.Click
        ' Copies only when a source key is shown, which also keeps Clipboard.SetText from being
        ' called with empty text, which it rejects.
        If ulblSourceKey.Text <> "" Then Clipboard.SetText(ulblSourceKey.Text)
    End Sub

End Class
