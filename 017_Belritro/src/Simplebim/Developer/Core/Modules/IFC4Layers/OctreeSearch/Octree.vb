Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.References
Imports Belritro.Simplebim.Developer.Core.Libraries
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Developer.Core.Modules.IFC4Layers.OctreeSearch
    ''' <summary>Octree implementation in Visual Basic.NET 
    ''' Octrees Are Tree-Structures that can be used to optimized 3D spatial searches.</summary>
    <Serializable()> _
    Public Class Octree

        Public Enum ScopeEnum
            Included
            Selected
            All
        End Enum

        Private classificationDefault As SemanticClassification
        Private classificationSpace As SemanticClassification


        ''' <summary>
        ''' Creates octree with given AABB and add all row views of the given model view.
        ''' </summary>
        ''' <param name="AABB"></param>
        ''' <param name="maxItems"></param>
        ''' <param name="scope"></param>
        ''' <param name="modelview"></param>
        Public Sub New(ByVal AABB As AxisAlignedBoundingBox, ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As DataModelView.ModelView)
            ' The classification fields must be set before any rows are gathered, because the
            ' Included scope reads them when it picks default or space rows.
            InitializeSemanticReferences(modelview)
            ' The caller supplies the root box, so entries outside it depend on how
            ' OctreeNode.AddNode treats them. The third argument is the minimum size, as the
            ' constructor taking minSize shows.
            top = New OctreeNode(AABB, maxItems, -1, 1)
            ' Passing Nothing as the selection list means every in-scope table is walked, with no
            ' offset.
            Me.AddToOctree(modelview, scope, Nothing)
        End Sub


        ''' <summary>
        ''' Creates octree with calculated vertices for octree size-cube and add all row views of the given selection list.
        ''' </summary>
        ''' <param name="maxItems"></param>
        ''' <param name="scope"></param>
        ''' <param name="modelview"></param>
        ''' <param name="selectionList"></param>
        Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As ModelView, ByVal selectionList As List(Of TableView))
            InitializeSemanticReferences(modelview)
            ' The root box is computed from the same scope and selection list that AddToOctree
            ' uses next, so the two steps should be given matching arguments.
            Dim aabb As AxisAlignedBoundingBox = GetAABB(modelview, scope, selectionList, Nothing)
            top = New OctreeNode(aabb, maxItems, -1, 1)
            AddToOctree(modelview, scope, selectionList)
        End Sub

        ''' <summary>
        ''' Creates octree with calculated vertices for octree size-cube and add all row views of the given selection list.
        ''' </summary>
        ''' <param name="maxItems"></param>
        ''' <param name="scope"></param>
        ''' <param name="modelview"></param>
        ''' <param name="selectionList"></param>
        Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As ModelView, ByVal selectionList As List(Of TableView), ByVal offset As Double)
            InitializeSemanticReferences(modelview)
            Dim aabb As AxisAlignedBoundingBox = GetAABB(modelview, scope, selectionList, Nothing)
            top = New OctreeNode(aabb, maxItems, -1, 1)
            AddToOctree(modelview, scope, selectionList, offset)
        End Sub

        ''' <summary>
        ''' Creates octree with calculated vertices for octree size-cube and add all row views of the given selection list.
        ''' </summary>
        ''' <param name="modelview"></param>
        ''' <param name="selectionList"></param>
        Public Sub New(ByVal maxItems As Integer, ByVal minSize As Single, ByVal scope As ScopeEnum, ByVal modelview As ModelView, ByVal selectionList As List(Of TableView), ByVal offset As Double)
            InitializeSemanticReferences(modelview)
            Dim aabb As AxisAlignedBoundingBox = GetAABB(modelview, scope, selectionList, Nothing)
            top = New OctreeNode(aabb, maxItems, minSize, 1)
            AddToOctree(modelview, scope, selectionList, offset)
        End Sub

        ''' <summary>
        ''' selectedObjects supplies the rows for the Selected scope, both for the root box and for
        ''' the entries.
        ''' </summary>
        Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As ModelView, ByVal selectionList As List(Of TableView), ByVal offset As Double, ByVal selectedObjects As RowViewCollection)
            InitializeSemanticReferences(modelview)
            ' The root box gets a fixed 1-unit padding. It does not include the offset that
            ' AddToOctree later adds to each entry box.
            Dim aabb As AxisAlignedBoundingBox = GetAABB(modelview, scope, selectionList, selectedObjects)
            top = New OctreeNode(aabb, maxItems, -1, 1)
            AddToOctree(modelview, scope, selectionList, offset, selectedObjects)
        End Sub


        Private Sub InitializeSemanticReferences(ByVal o As ModelView)
            classificationDefault = Classifications.GetClassificationIdentity(IFC.Classifications.Default_16_digits, o.Model)
            classificationSpace = Classifications.GetClassificationIdentity(IFC.Classifications.Spaces_16_digits, o.Model)
        End Sub


        Private Sub AddToOctree(ByVal o As ModelView, ByVal s As ScopeEnum, ByVal u As List(Of TableView))
            Me.AddToOctree(o, s, u, 0)
        End Sub

        Private Sub AddToOctree(ByVal o As ModelView, ByVal s As ScopeEnum, ByVal u As List(Of TableView), ByVal v As Double)
            AddToOctree(o, s, u, v, Nothing)
        End Sub

        Private Sub AddToOctree(ByVal o As ModelView, ByVal s As ScopeEnum, ByVal u As List(Of TableView), ByVal v As Double, ByVal w As RowViewCollection)
            Dim onlySelectedTables As Boolean = False
            ' A Nothing or empty selection list means no table filter, so rows from every table
            ' are accepted.
            If u IsNot Nothing AndAlso u.Count > 0 Then onlySelectedTables = True
            If s = ScopeEnum.Selected Then
                'add actors.
                Dim AABB As AxisAlignedBoundingBox
                Dim rows As RowViewCollection

                'the selected rows are traversed: each row whose table is in the selection list (or any row when the list is empty) is added to octree
                'for each rows the box is detected converting its geometry representation and finally an octree node is created with the bounding box

                rows = w
                ' In the Selected scope only the rows in w are visited. Their tables are checked
                ' against the selection list one row at a time.
                For Each row As RowView In If(rows, New RowViewCollection())
                    Dim table As TableView = row.Table
                    'if the current table of the row is not present in the selection list, skip it.
                    If Not onlySelectedTables OrElse u.Contains(table) Then
                        ' 3D geometry takes priority. The 2D actors are used only for rows that
                        ' have no 3D reference geometry.
                        If row.HasReferenceGeometry3D Then
                            Dim actors As List(Of Actor3D) = Nothing
                            If ActorHelper.TryGetActors(row.ModelRow, o.Model, actors) Then
                                For Each actor As Actor3D In actors
                                    AABB = actor.AABBTransformed
                                    ' Each box is grown by v on all six sides. For example, with v
                                    ' = 0.5 an X range of 2..4 becomes 1.5..4.5, and a negative v
                                    ' shrinks the box instead.
                                    AABB = New AxisAlignedBoundingBox(AABB.XMin - v, AABB.YMin - v, AABB.ZMin - v, AABB.XMax + v, AABB.YMax + v, AABB.ZMax + v)
                                    ' A row with several actors is added once for each actor box.
                                    Call Me.AddNode(AABB, row)
                                Next
                            End If

                        ElseIf row.HasReferenceGeometry2D Then

                            Dim actors As List(Of Actor2D) = Nothing
                            If ActorHelper.TryGetActors(row.ModelRow, o.Model, actors) Then
                                For Each actor As Actor2D In actors
                                    AABB = actor.AABBTransformed
                                    AABB = New AxisAlignedBoundingBox(AABB.XMin - v, AABB.YMin - v, AABB.ZMin - v, AABB.XMax + v, AABB.YMax + v, AABB.ZMax + v)
                                    Call Me.AddNode(AABB, row)
                                Next
                            End If


                        End If
                    End If
                Next
            Else
                ' The Included and All scopes walk tables rather than rows, checking each table
                ' against the selection list.
                For Each table As TableView In o.InScopeTables
                    'if the current table in the scope traversal is not in the selection list, skip it.
                    If Not onlySelectedTables OrElse u.Contains(table) Then
                        ' A table whose model table has no reference geometry is skipped as a
                        ' whole. For such tables this branch adds none of their rows.
                        If table.ModelTable.HasReferenceGeometry Then
                            Dim rows As RowViewCollection = Nothing
                            Select Case s
                                Case ScopeEnum.Included
                                    ' For the Included scope, rows come from the default
                                    ' classification, or from the space classification as a
                                    ' fallback.
                                    rows = GetIncludedDefaultRows(table)
                                Case ScopeEnum.Selected
                                    If w Is Nothing Then Exit Sub
                                    rows = w
                                Case Else
                                    ' For the All scope, every in-scope row of the table is used.
                                    rows = New RowViewCollection(table.InScopeRows)
                            End Select
                            For Each row As RowView In rows
                                If row.HasReferenceGeometry3D Then
                                    Dim actors As List(Of Actor3D) = Nothing
                                    If ActorHelper.TryGetActors(row.ModelRow, o.Model, actors) Then
                                        For Each actor As Actor3D In actors
                                            Dim AABB As AxisAlignedBoundingBox = actor.AABBTransformed
                                            AABB = New AxisAlignedBoundingBox(AABB.XMin - v, AABB.YMin - v, AABB.ZMin - v, AABB.XMax + v, AABB.YMax + v, AABB.ZMax + v)
                                            Call Me.AddNode(AABB, row)
                                        Next
                                    End If
                                ElseIf row.HasReferenceGeometry2D Then
                                    Dim actors As List(Of Actor2D) = Nothing
                                    If ActorHelper.TryGetActors(row.ModelRow, o.Model, actors) Then
                                        For Each actor As Actor2D In actors
                                            Dim aabb As AxisAlignedBoundingBox = actor.AABBTransformed
                                            aabb = New AxisAlignedBoundingBox(aabb.XMin - v, aabb.YMin - v, aabb.ZMin - v, aabb.XMax + v, aabb.YMax + v, aabb.ZMax + v)
                                            Call Me.AddNode(aabb, row)
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        End Sub

        Private Function GetAABB(ByVal o As ModelView, ByVal s As ScopeEnum, ByVal u As List(Of TableView), ByVal v As RowViewCollection) As AxisAlignedBoundingBox
            ' This collects model rows only for computing bounds. Nothing is added to the tree
            ' here.
            Dim rows As RowCollection = New RowCollection
            ' A non-empty selection list limits the bounds to its tables. Otherwise every in-scope
            ' table, or every selected row, counts.
            If u IsNot Nothing AndAlso u.Count > 0 Then
                Select Case s
                    Case ScopeEnum.Included
                        For Each table As TableView In u
                            If table.ModelTable.HasReferenceGeometry Then
                                Dim addRows As RowViewCollection = GetIncludedDefaultRows(table)
                                For Each row As RowView In addRows
                                    If row.HasReferenceGeometry Then
                                        rows.Add(row.ModelRow)
                                    End If
                                Next
                            End If
                        Next

                    Case ScopeEnum.Selected
                        ' In the Selected scope the bounds come from v alone, filtered by the
                        ' selection list's tables.
                        For Each row As RowView In If(v, New RowViewCollection())
                            Dim table As TableView = row.Table
                            If u.Contains(table) Then
                                If row.HasReferenceGeometry AndAlso row.HasReferenceGeometry Then
                                    rows.Add(row.ModelRow)
                                End If
                            End If
                        Next

                    Case Else
                        For Each table As TableView In u
                            If table.ModelTable.HasReferenceGeometry Then
                                Dim addRows As RowViewCollection = New RowViewCollection(table.InScopeRows)
                                For Each row As RowView In addRows
                                    If row.HasReferenceGeometry Then
                                        rows.Add(row.ModelRow)
                                    End If
                                Next
                            End If
                        Next
                End Select

            Else

                Select Case s
                    Case ScopeEnum.Included

                        For Each table As TableView In o.InScopeTables
                            If table.ModelTable.HasReferenceGeometry Then
                                Dim addRows As RowViewCollection = GetIncludedDefaultRows(table)
                                For Each row As RowView In addRows
                                    If row.HasReferenceGeometry Then
                                        rows.Add(row.ModelRow)
                                    End If
                                Next
                            End If


                        Next
                    Case ScopeEnum.Selected
                        For Each row As RowView In If(v, New RowViewCollection())
                            Dim table As TableView = row.Table
                            If row.HasReferenceGeometry AndAlso row.HasReferenceGeometry Then
                                rows.Add(row.ModelRow)
                            End If
                        Next
                    Case Else
                        For Each table As TableView In o.InScopeTables
                            If table.ModelTable.HasReferenceGeometry Then
                                Dim addRows As RowViewCollection = New RowViewCollection(table.InScopeRows)
                                For Each row As RowView In addRows
                                    If row.HasReferenceGeometry Then
                                        rows.Add(row.ModelRow)
                                    End If
                                Next
                            End If
                        Next
                End Select

            End If


            'add each row with reference geometry in the row collection used to calc the aabb
            Dim bbox As AxisAlignedBoundingBox = ActorHelper.GetModelAABB(rows)

            'add some padding
            Return New AxisAlignedBoundingBox(bbox.XMin - 1, bbox.YMin - 1, bbox.ZMin - 1, bbox.XMax + 1, bbox.YMax + 1, bbox.ZMax + 1)

        End Function

        ''' <summary>
        ''' This function extracts the in-scope rows of the table classified by the default classification,
        ''' or by the space classification when there are no default classified rows.
        ''' Rows that have a placement but no reference geometry are left out.
        ''' </summary>
        ''' <param name="o"></param>
        ''' <returns></returns>
        Private Function GetIncludedDefaultRows(ByVal o As TableView) As RowViewCollection
            ' This collection is replaced by the classified rows on the next line.
            Dim defaultRows As RowViewCollection = New RowViewCollection()
            Dim rows As RowViewCollection = New RowViewCollection()
            ' The space classification is consulted only when the table has no in-scope rows with
            ' the default classification.
            defaultRows = o.RowClassifications.ClassifiedInScopeRows(classificationDefault)
            If defaultRows.Count > 0 Then
                For Each row As RowView In defaultRows
                    ' Rows for which CanBeIncludedToRows is True are left out. Those are rows with
                    ' a non-empty object placement but no reference geometry.
                    If Not CanBeIncludedToRows(row.ModelRow) Then
                        rows.Add(row)
                    End If
                Next
            Else
                defaultRows = o.RowClassifications.ClassifiedInScopeRows(classificationSpace)
                For Each row As RowView In defaultRows
                    If Not CanBeIncludedToRows(row.ModelRow) Then
                        rows.Add(row)
                    End If
                Next
            End If

            Return rows
        End Function

        Private Function CanBeIncludedToRows(ByVal o As [Row]) As [Boolean]
            Dim refList As ReferenceValueList = Nothing
            ' A row without an ObjectPlacement reference list, or with an empty one, gives False,
            ' so it is kept by GetIncludedDefaultRows.
            If o.Helper.TryGetReferenceValueList(IFC.ObjectPlacement, refList) Then
                If refList.Count > 0 Then


                    If LocalNodeHasReferenceGeometry(o) Then
                        Return False
                    Else
                        Return True
                    End If

                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        Private Function LocalNodeHasReferenceGeometry(ByVal o As [Row]) As [Boolean]
            Return o.HasReferenceGeometry
        End Function

        Protected Friend top As OctreeNode


        ''' <summary>
        ''' Adds an item to the node.
        ''' </summary>
        ''' <param name="AABB"></param>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Function AddNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As DataModelView.RowView) As Boolean
            ' The root node decides where the box is stored and what the returned Boolean reports.
            Return top.AddNode(AABB, obj)
        End Function

        ''' <summary>
        ''' Removes an item to the node.
        ''' </summary>
        ''' <param name="AABB"></param>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Public Function RemoveNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As DataModelView.RowView)
            ' The box passed in should match the one used when the row was added, because removal
            ' goes through the same box lookup.
            Return top.RemoveNode(AABB, obj)
        End Function
        ''' <summary>
        ''' Gets all children branches of the octree.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetChildren() As List(Of OctreeNode)
            ' Only nodes without branches are collected, so the list holds leaf nodes and not the
            ' inner nodes.
            Dim ret As New List(Of OctreeNode)
            GetChildren(Me.top, ret)
            Return ret
        End Function

        Private Sub GetChildren(ByVal node As OctreeNode, ByRef branch As List(Of OctreeNode))
            ' A node with no branch array is a leaf and ends the recursion.
            If node.branch Is Nothing Then
                branch.Add(node)
                Exit Sub
            End If
            ' The leaves are gathered depth first, in branch index order.
            For a As Integer = 0 To node.branch.Length - 1
                GetChildren(node.branch(a), branch)
            Next
            Return
        End Sub

        ''' <summary>
        ''' Searches the octree for objects at coordinates given by the search box.
        ''' </summary>
        ''' <param name="AABB">Search box.</param>
        ''' <returns></returns>
        Public Function GetRows(ByVal AABB As AxisAlignedBoundingBox) As RowViewCollection
            Return top.GetRows(AABB)
        End Function

        ''' <summary>
        ''' Searches the octree for objects at coordinates given by the search box.
        ''' </summary>
        ''' <param name="AABB">Search box.</param>
        ''' <returns></returns>
        Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox) As ArrayList
            Return top.GetNode(AABB)
        End Function

        ''' <summary>
        ''' Searches the octree for objects at coordinates given by the search box.
        ''' </summary>
        ''' <param name="AABB">Search box.</param>
        ''' <param name="nodes">Collection of nodes.</param>
        ''' <returns></returns>
        Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox, ByVal nodes As ArrayList) As ArrayList
            If Not nodes Is Nothing Then
                ' When XMin is greater than XMax, or within 0.000001 of it, a second box with XMin
                ' set to 0 is searched first. Its results are then passed on as the collection for
                ' the search with the original box.
                If AABB.XMin > AABB.XMax OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 0.000001 Then
                    Dim AABB2 As AxisAlignedBoundingBox = New AxisAlignedBoundingBox(0, AABB.YMin, AABB.ZMin, AABB.XMax, AABB.YMax, AABB.ZMax)
                    Return top.GetNode(AABB, top.GetNode(AABB2, nodes))
                Else
                    Return top.GetNode(AABB, nodes)
                End If
            Else
                ' When no collection is given, a new synchronized ArrayList with initial capacity
                ' 10 receives the results.
                nodes = ArrayList.Synchronized(New ArrayList(10))
                If AABB.XMin > AABB.XMax OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 0.000001 Then
                    Dim AABB2 As AxisAlignedBoundingBox = New AxisAlignedBoundingBox(0, AABB.YMin, AABB.ZMin, AABB.XMax, AABB.YMax, AABB.ZMax)
                    Return top.GetNode(AABB, top.GetNode(AABB2, nodes))
                Else
                    Return top.GetNode(AABB, nodes)
                End If
            End If
        End Function

        ''' <summary>
        ''' Clears all nodes.
        ''' </summary>
        Sub Clear()
            ' Clearing goes through the root node. The root and its bounds stay in place, so new
            ' entries can still be added afterwards.
            top.Clear()
        End Sub

    End Class

End Namespace
