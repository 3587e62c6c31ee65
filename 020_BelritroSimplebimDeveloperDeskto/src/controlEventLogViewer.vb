''' <summary>
''' Shows a sequence of event-log items as an indented tree with a type icon on each row, and lets
''' the user filter the rows by type from the footer status bar. FillContent rebuilds the tree from
''' the items' levels, stores each node's TypeFolder in its Tag, records node keys per type in
''' collFolders, and raises each ancestor's icon to the most severe type below it. EventFolder
''' applies the footer panels' checked states: it shows or hides the nodes of one type, can expand
''' their ancestors, and then either shows all group titles or hides titles left with nothing
''' visible. collFolders is rebuilt by FillContent and read by every filter step, so the footer
''' filters act on the last fill. Other footer buttons copy the visible tree to the clipboard as
''' tab-indented text or close the hosting form.
''' </summary>
Public Class controlEventLogViewer

    ''' <summary>
    ''' Values are stored in each node's Tag and used as collFolders keys; Expander1 marks no node
    ''' type and only selects the title-visibility step in EventFolder.
    ''' </summary>
    Private Enum TypeFolder
        Title = 0
        Expander1 = 1
        [Error] = 2
        Warning = 3
        Info = 4
        Exception = 5
    End Enum

#Region "Variables"

    ''' <summary>
    ''' Maps a TypeFolder value to the keys of the nodes of that type, where a key is the item's
    ''' position in the collection passed to FillContent; a type's set is created on its first item.
    ''' </summary>
    Private collFolders As Dictionary(Of Integer, HashSet(Of Integer))
    ''' <summary>
    ''' The images are read once and kept so that AddFoldersInStack can match a cell image against
    ''' these same instances with Equals.
    ''' </summary>
    Private imgError As Image = My.Resources.[Error]
    Private imgWarning As Image = My.Resources.Warning
    Private imgInfo As Image = My.Resources.Info
    Private imgException As Image = My.Resources.Exclamation

#End Region

#Region "Constructor"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Public methods"

    ''' <summary>
    ''' Nodes are keyed by the item counter i; levelMax only decides whether anything is built, and
    ''' a value of zero or less leaves the tree empty and the footer counts untouched.
    ''' </summary>
    Friend Sub FillContent(itemCollection As Global.System.Collections.Generic.IEnumerable(Of Global.Belritro.Simplebim.Developer.Core.EventLogItemEventArgs), levelMax As Integer)

        Dim i As Integer
        Dim imgIcon As Image = Nothing
        Dim noTypeImageIndex As TypeFolder
        Dim parentNode As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing, defaultNode As Infragistics.Win.UltraWinTree.UltraTreeNode = Nothing
        Dim lastNodeLevel As Integer
        Dim nodeCollection As Infragistics.Win.UltraWinTree.TreeNodesCollection

        Me.utReport.SuspendLayout()

        Me.utReport.Nodes.Clear()

        Me.collFolders = New Dictionary(Of Integer, HashSet(Of Integer))

        ' Nesting is tracked one step at a time: lastNodeLevel starts at the first item's level
        ' and moves by one for each item whose level differs from it.
        If levelMax > 0 Then
            i = 0

            'Settings
            For Each row As Global.Belritro.Simplebim.Developer.Core.EventLogItemEventArgs In itemCollection
                lastNodeLevel = row.Level
                Exit For
            Next

            nodeCollection = Me.utReport.Nodes

            Me.collFolders = New Dictionary(Of Integer, HashSet(Of Integer))

            For Each row As Global.Belritro.Simplebim.Developer.Core.EventLogItemEventArgs In itemCollection
                Select Case row.Type
                    Case Core.EventLogItemType.[Error]
                        imgIcon = Me.imgError
                        noTypeImageIndex = TypeFolder.[Error]

                    Case Core.EventLogItemType.Warning
                        imgIcon = Me.imgWarning
                        noTypeImageIndex = TypeFolder.Warning

                    Case Core.EventLogItemType.Info
                        noTypeImageIndex = TypeFolder.Info
                        imgIcon = Me.imgInfo

                    Case Core.EventLogItemType.Exception
                        noTypeImageIndex = TypeFolder.Exception
                        imgIcon = Me.imgException

                    Case Core.EventLogItemType.GroupStart
                        noTypeImageIndex = TypeFolder.Title
                        imgIcon = My.Resources.Star

                End Select

                ' A deeper item nests under the previously added node, and a shallower one climbs
                ' one parent. With levels 0, 1, 1, 0 the second and third items become children of
                ' the first, and the fourth returns to the root collection because parentNode is
                ' at level 0.
                If row.Level > lastNodeLevel Then
                    parentNode = defaultNode
                    nodeCollection = parentNode.Nodes
                    lastNodeLevel += 1
                ElseIf row.Level < lastNodeLevel Then
                    ' Needs a parent from an earlier deeper step; a parent at level 0 sends later
                    ' items back to the root collection.
                    If parentNode.Level = 0 Then
                        parentNode = Nothing
                        nodeCollection = Me.utReport.Nodes
                    Else
                        parentNode = parentNode.Parent
                        nodeCollection = parentNode.Nodes
                    End If
                    lastNodeLevel -= 1
                End If

                ' GroupEnd items are never added as nodes, but they still change the nesting above
                ' and still advance i, so node keys can skip numbers.
                If row.Type <> Core.EventLogItemType.GroupEnd Then
                    ' The key is the item's position, which is how collFolders and EventFolder
                    ' find this node again through GetNodeByKey.
                    defaultNode = nodeCollection.Add(i.ToString(), row.Message)
                    defaultNode.Tag = noTypeImageIndex

                    defaultNode.Cells("Message").Value = row.Message
                    defaultNode.Cells("Type").Appearance.Image = imgIcon

                    ' Called before the icon is pushed upward, so the node is counted under its
                    ' own type even when an ancestor's icon changes.
                    Me.AddFolderIfDefault(i, row.Type)

                    ' Group titles keep their star to themselves, while every other type pushes
                    ' its icon up through its ancestors.
                    If row.Type <> Core.EventLogItemType.GroupStart Then
                        Me.AddFoldersInStack(defaultNode)
                    End If

                End If

                ' Only shades a node added for this same item, because a GroupStart item always
                ' passes the add branch above.
                If row.Type = Core.EventLogItemType.GroupStart Then
                    defaultNode.Cells("Message").Appearance.BackColor = Drawing.Color.WhiteSmoke
                    defaultNode.Cells("Type").Appearance.BackColor = Drawing.Color.WhiteSmoke
                End If

                i += 1
            Next

            Me.usbFooter.Panels("Error").Text = Me.GetCountByType(TypeFolder.[Error]) & " Errors"

            Me.usbFooter.Panels("Warning").Text = Me.GetCountByType(TypeFolder.Warning) & " Warnings"

            Me.usbFooter.Panels("Info").Text = Me.GetCountByType(TypeFolder.Info) & " Informations"

            ' When there are no errors and no warnings, the Info panel is forced on so that the
            ' filter calls below leave something visible.
            If Me.GetCountByType(TypeFolder.[Error]) = 0 And Me.GetCountByType(TypeFolder.Warning) = 0 Then
                Me.usbFooter.Panels("Info").Checked = True
            End If

            ' Reapplies the current panel states to the new tree; the Expander1 call runs last so
            ' the title pass sees the final visibility of the typed nodes.
            Me.EventFolder(TypeFolder.[Error], Me.usbFooter.Panels("Error").Checked)
            Me.EventFolder(TypeFolder.Warning, Me.usbFooter.Panels("Warning").Checked)
            Me.EventFolder(TypeFolder.Info, Me.usbFooter.Panels("Info").Checked)
            Me.EventFolder(TypeFolder.Expander1, Me.usbFooter.Panels("expander1").Checked)

            ' The Type column is sized both before and after the layout pass.
            Me.utReport.ColumnSettings.RootColumnSet.Columns("Type").PerformAutoResize()
            Me.utReport.PerformLayout()
            Me.utReport.ColumnSettings.RootColumnSet.Columns("Type").PerformAutoResize()
        End If

        Me.utReport.ResumeLayout(True)

        ' The close button is offered only when the control sits directly on a form, because its
        ' handler closes ParentForm.
        If TypeOf Me.Parent Is Form Then
            Me.usbFooter.Panels("ButtonAll").Visible = True
        Else
            Me.usbFooter.Panels("ButtonAll").Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Walks up from a node and gives each ancestor the node's icon only if that ancestor does not
    ''' already show an icon of equal or higher rank, ranked Error, Warning, Info, Exception. A
    ''' Warning under a parent that already shows Error stops at once; an Error under a star-marked
    ''' title replaces the star and continues upward.
    ''' </summary>
    Private Sub AddFoldersInStack(nodeCurrent As Infragistics.Win.UltraWinTree.UltraTreeNode)
        ' Top-level nodes have no parent whose icon could change.
        If nodeCurrent.Level = 0 Then
            Exit Sub
        End If

        ' Each branch recurses only after changing the parent, so the climb stops at the first
        ' ancestor that already outranks or matches this icon.
        If nodeCurrent.Cells("Type").Appearance.Image.Equals(Me.imgError) Then
            If Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgError) Then
                nodeCurrent.Parent.Cells("Type").Appearance.Image = Me.imgError
                Me.AddFoldersInStack(nodeCurrent.Parent)
            End If

        ElseIf nodeCurrent.Cells("Type").Appearance.Image.Equals(Me.imgWarning) Then
            If Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgError) And Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgWarning) Then
                nodeCurrent.Parent.Cells("Type").Appearance.Image = Me.imgWarning
                Me.AddFoldersInStack(nodeCurrent.Parent)
            End If

        ElseIf nodeCurrent.Cells("Type").Appearance.Image.Equals(Me.imgInfo) Then
            If Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgError) And Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgWarning) And Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgInfo) Then
                nodeCurrent.Parent.Cells("Type").Appearance.Image = Me.imgInfo
                Me.AddFoldersInStack(nodeCurrent.Parent)
            End If

        ElseIf nodeCurrent.Cells("Type").Appearance.Image.Equals(Me.imgException) Then
            If Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgError) And Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgWarning) And Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgInfo) And Not nodeCurrent.Parent.Cells("Type").Appearance.Image.Equals(Me.imgException) Then
                nodeCurrent.Parent.Cells("Type").Appearance.Image = Me.imgException
                Me.AddFoldersInStack(nodeCurrent.Parent)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds itemCode to the set for the folder matching nodeType, creating that set on first use;
    ''' adding the same code twice leaves the set unchanged.
    ''' </summary>
    Private Sub AddFolderIfDefault(itemCode As Integer, nodeType As Belritro.Simplebim.Developer.Core.EventLogItemType)
        Dim folderType As TypeFolder

        Select Case nodeType
            Case Core.EventLogItemType.Warning
                folderType = TypeFolder.Warning

            Case Core.EventLogItemType.Info
                folderType = TypeFolder.Info

            Case Core.EventLogItemType.GroupStart
                folderType = TypeFolder.Title

            Case Core.EventLogItemType.[Error]
                folderType = TypeFolder.[Error]

            Case Core.EventLogItemType.Exception
                folderType = TypeFolder.Exception

        End Select

        If Not Me.collFolders.ContainsKey(CInt(folderType)) Then
            Me.collFolders.Add(CInt(folderType), New HashSet(Of Integer)())
        End If

        Me.collFolders(CInt(folderType)).Add(itemCode)
    End Sub

    ''' <summary>
    ''' Moves a node key from the set named by the node's Tag to the set for newType; both sets must
    ''' already exist in collFolders.
    ''' </summary>
    Private Sub MoveFolderDefault(nodeCode As Infragistics.Win.UltraWinTree.UltraTreeNode, newType As TypeFolder)
        Me.collFolders(CInt(nodeCode.Tag)).Remove(CInt(nodeCode.Key))

        Me.collFolders(CInt(newType)).Add(CInt(nodeCode.Key))
    End Sub

    ''' <summary>
    ''' A type that never had an item has no set, so it counts as zero.
    ''' </summary>
    Private Function GetCountByType(typeElement As TypeFolder) As Integer
        If Not Me.collFolders.ContainsKey(CInt(typeElement)) Then
            Return 0
        Else
            Return Me.collFolders(CInt(typeElement)).Count
        End If
    End Function

    ''' <summary>
    ''' Step one sets the visibility of every node of the given type, expanding its ancestor chain
    ''' when it is shown and the expander2 panel is checked. Step two depends on the expander1
    ''' panel: checked shows all titles, but only on the Expander1 call; unchecked rechecks every
    ''' root subtree with ValidateCases after any call.
    ''' </summary>
    Private Sub EventFolder(folderType As TypeFolder, Checked As Boolean)
        Dim nodeCurrent As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator

        ' Expander1 has no nodes of its own, so it skips the per-type step.
        If folderType <> TypeFolder.Expander1 AndAlso Me.collFolders.ContainsKey(CInt(folderType)) Then
            For Each itemCode As Integer In Me.collFolders(CInt(folderType))
                nodeCurrent = Me.utReport.GetNodeByKey(itemCode.ToString())
                nodeCurrent.Visible = Checked
                If Checked And Me.usbFooter.Panels("expander2").Checked Then
                    Me.ExpandNode(nodeCurrent)
                End If
            Next
        End If

        If Me.usbFooter.Panels("expander1").Checked Then
            If folderType = TypeFolder.Expander1 AndAlso Me.collFolders.ContainsKey(CInt(TypeFolder.Title)) Then
                For Each itemCode As Integer In Me.collFolders(CInt(TypeFolder.Title))
                    nodeCurrent = Me.utReport.GetNodeByKey(itemCode.ToString())
                    nodeCurrent.Visible = True
                Next
            End If
        Else
            enumerator = Me.utReport.Nodes.GetEnumerator()

            While enumerator.MoveNext()
                nodeCurrent = enumerator.Current
                Me.ValidateCases(nodeCurrent)
            End While
        End If

    End Sub

    ''' <summary>
    ''' Expands the node and then its ancestors, stopping at the root or at the first ancestor that
    ''' is already expanded.
    ''' </summary>
    Private Sub ExpandNode(nodeCurrent As Infragistics.Win.UltraWinTree.UltraTreeNode)

        nodeCurrent.Expanded = True

        If nodeCurrent.Level <> 0 AndAlso Not nodeCurrent.Parent.Expanded Then
            Me.ExpandNode(nodeCurrent.Parent)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when a title node has nothing visible to show and may be hidden; non-title
    ''' nodes always return False and their visibility is left as it is. Titles at level 0 are never
    ''' hidden, but they still report True or False to the caller.
    ''' </summary>
    Private Function ValidateCases(nodeRecent As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim showResult As Boolean
        Dim hasVisibleChild As Boolean
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator
        Dim nodeChild As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim countChild As Integer

        If CInt(nodeRecent.Tag) <> TypeFolder.Title Then

            showResult = False

        Else

            ' The title is made visible first, so that a hidden title can reappear when a filter
            ' is turned back on.
            nodeRecent.Visible = True

            ' With title children, every child is checked, so nested titles are updated even after
            ' one of them is found non-empty.
            If Me.HasTitleChild(nodeRecent) Then
                countChild = 0

                _enumerator = nodeRecent.Nodes.GetEnumerator()

                While _enumerator.MoveNext()
                    nodeChild = _enumerator.Current
                    If Me.ValidateCases(nodeChild) Then
                        countChild += 1
                    End If
                End While

                ' A non-title child always counts as not empty, so in this branch any such child
                ' keeps the title shown whatever its own visibility. A title whose only child is
                ' an empty title gets countChild 1 against Nodes.Count 1 and is hidden as well.
                If countChild <> nodeRecent.Nodes.Count Then
                    showResult = False
                Else
                    If nodeRecent.Level <> 0 Then
                        nodeRecent.Visible = False
                    End If
                    showResult = True
                End If

            Else
                ' Without title children, the title stays shown only if at least one direct
                ' non-title child is visible.
                hasVisibleChild = Me.HasVisibleChild(nodeRecent)

                If nodeRecent.Level <> 0 Then
                    nodeRecent.Visible = hasVisibleChild
                End If

                showResult = Not hasVisibleChild
            End If

        End If

        Return showResult

    End Function

    ''' <summary>
    ''' Looks at direct children only, and counts just the non-title ones that are currently
    ''' visible.
    ''' </summary>
    Private Function HasVisibleChild(nodeCurrent As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim showResult As Boolean
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator
        Dim nodeChild As Infragistics.Win.UltraWinTree.UltraTreeNode

        If nodeCurrent.HasNodes Then
            _enumerator = nodeCurrent.Nodes.GetEnumerator()

            While _enumerator.MoveNext()
                nodeChild = _enumerator.Current
                If CInt(nodeChild.Tag) <> TypeFolder.Title AndAlso nodeChild.Visible Then
                    Return True
                End If
            End While

            showResult = False
        Else
            showResult = False
        End If

        Return showResult
    End Function

    ''' <summary>
    ''' True as soon as one direct child carries the Title tag.
    ''' </summary>
    Private Function HasTitleChild(nodeCurrent As Infragistics.Win.UltraWinTree.UltraTreeNode) As Boolean
        Dim showResult As Boolean
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator

        If nodeCurrent.HasNodes Then
            _enumerator = nodeCurrent.Nodes.GetEnumerator()

            While _enumerator.MoveNext()
                If CInt(_enumerator.Current.Tag) = TypeFolder.Title Then
                    Return True
                End If
            End While

            showResult = False
        Else
            showResult = False
        End If

        Return showResult
    End Function

#End Region

#Region "Event actions"

    ''' <summary>
    ''' Dispatches by panel key; toggling expander2 reapplies the three type filters so that shown
    ''' nodes get expanded or stay as they are.
    ''' </summary>
    Private Sub usbFooter_ButtonClick(sender As Object, e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles usbFooter.ButtonClick
        Dim str As String
        str = e.Panel.Key

        Select Case str
            Case "Error"
                Me.EventFolder(TypeFolder.[Error], e.Panel.Checked)
            Case "Warning"
                Me.EventFolder(TypeFolder.Warning, e.Panel.Checked)
            Case "Info"
                Me.EventFolder(TypeFolder.Info, e.Panel.Checked)
            Case "expander1"
                Me.EventFolder(TypeFolder.Expander1, e.Panel.Checked)
            Case "expander2"
                ' The stored checked states are reused here, so nothing changes apart from the
                ' expansion.
                Me.EventFolder(TypeFolder.[Error], Me.usbFooter.Panels("Error").Checked)
                Me.EventFolder(TypeFolder.Warning, Me.usbFooter.Panels("Warning").Checked)
                Me.EventFolder(TypeFolder.Info, Me.usbFooter.Panels("Info").Checked)
            Case "Exceptions"
                Me.CopyReport()
            Case "ButtonAll"
                Me.ParentForm.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Builds the text from visible nodes only and leaves the clipboard unchanged when nothing is
    ''' visible.
    ''' </summary>
    Private Sub CopyReport()
        Dim nodeCurrent As Infragistics.Win.UltraWinTree.UltraTreeNode
        Dim strReport As System.Text.StringBuilder
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator

        strReport = New System.Text.StringBuilder()

        _enumerator = Me.utReport.Nodes.GetEnumerator()

        While _enumerator.MoveNext()
            nodeCurrent = _enumerator.Current
            Me.ScanReports(nodeCurrent, strReport)
        End While

        If strReport.Length > 0 Then
            Clipboard.SetText(strReport.ToString())
        End If

    End Sub

    ''' <summary>
    ''' Writes one line per visible node, shaped as level-many tabs, a type label, a tab and the
    ''' node text, and then does the same for its children depth-first. A hidden node skips its
    ''' whole subtree, so a child at level 2 under a visible title is written as two tabs, then
    ''' "Info:", a tab and its text.
    ''' </summary>
    Private Sub ScanReports(nodeRecentRoot As Infragistics.Win.UltraWinTree.UltraTreeNode, ByRef strReport As System.Text.StringBuilder)
        Dim typeRecentNode As TypeFolder
        Dim i As Integer
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator
        Dim nodeChild As Infragistics.Win.UltraWinTree.UltraTreeNode

        If Not nodeRecentRoot.Visible Then
            Exit Sub
        End If

        For i = 1 To nodeRecentRoot.Level
            strReport.Append(vbTab)
        Next

        typeRecentNode = DirectCast(nodeRecentRoot.Tag, TypeFolder)

        Select Case typeRecentNode
            Case TypeFolder.Warning
                strReport.Append("Warning:")
            Case TypeFolder.Exception
                strReport.Append("Exception:")
            Case TypeFolder.[Error]
                strReport.Append("Error:")
            Case TypeFolder.Info
                strReport.Append("Info:")
            Case TypeFolder.Title
                strReport.Append("Title:")
        End Select

        strReport.Append(vbTab)

        strReport.Append(nodeRecentRoot.Text)

        strReport.Append(Environment.NewLine)

        _enumerator = nodeRecentRoot.Nodes.GetEnumerator()

        While _enumerator.MoveNext()
            nodeChild = _enumerator.Current

            Me.ScanReports(nodeChild, strReport)

        End While
    End Sub

    ''' <summary>
    ''' Expands the single selected node and its direct children only; deeper levels keep their
    ''' current state.
    ''' </summary>
    Private Sub tsmiExpandChildren_Click(sender As Object, e As EventArgs) Handles tsmiExpandChildren.Click
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator
        Dim nodeSelected As Infragistics.Win.UltraWinTree.UltraTreeNode

        If Me.utReport.SelectedNodes.Count = 1 Then
            nodeSelected = Me.utReport.SelectedNodes(0)
            nodeSelected.Expanded = True

            _enumerator = nodeSelected.Nodes.GetEnumerator()

            While _enumerator.MoveNext()
                _enumerator.Current.Expanded = True
            End While
        End If

    End Sub

    ''' <summary>
    ''' Collapses every level below the selected node's children, while the selected node itself
    ''' stays as it was.
    ''' </summary>
    Private Sub tsmiCollapseChildren_Click(sender As Object, e As EventArgs) Handles tsmiCollapseChildren.Click
        Dim _enumerator As Infragistics.Win.UltraWinTree.NodeEnumerator
        Dim rootNode As Infragistics.Win.UltraWinTree.UltraTreeNode

        If Me.utReport.SelectedNodes.Count = 1 Then
            rootNode = Me.utReport.SelectedNodes(0)

            If rootNode IsNot Nothing Then
                _enumerator = rootNode.Nodes.GetEnumerator()

                While _enumerator.MoveNext()
                    _enumerator.Current.CollapseAll()
                End While
            End If
        End If

    End Sub
#End Region

End Class
