Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query

Namespace OctreeSearch
    ''' <summary>
    ''' Spatial index over element bounding boxes. The root box is sized from the filtered elements
    ''' first, then each element's actor boxes are inserted, tagged with the element's RowView.
    ''' </summary>
    <Serializable>
    Public Class Octree

#Region "Variables"

        Protected Friend top As OctreeNode

        Dim mainSpaceClassification As SemanticClassification
        Dim secondarySpaceClassification As SemanticClassification
        Dim levelInheritanceKey As ClassificationKey

        Dim TableView_IfcRelContainedInSpatialStructure As DataModelView.TableView
        Dim TableView_IfcRelAggregates As DataModelView.TableView
        Dim TableView_IfcRelSpaceBoundary As DataModelView.TableView
        Dim TableView_IfcRelTemplate As DataModelView.TableView
        Dim TableView_IfcCalculatedAction As DataModelView.TableView

#End Region

#Region "Constructors"
        'Constructors

        ''' <summary>
        ''' Databse search option
        ''' </summary>
        Public Enum ScopeEnum
            ''' <summary>
            ''' only rows inside the defined model view scope
            ''' </summary>
            ''' <remarks></remarks>
            Included = 0
            Selected = 1
            All = 2
        End Enum

        '/// <summary>
        '/// QuadTree-Constructor
        '/// </summary>
        Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As DataModelView.ModelView, ByVal selectionList As List(Of TableView))

            ' Must run before GetModulDef and GenerateTree, which rely on the classifications and
            ' relationship tables cached here.
            SetUp(modelview)
            '//3-DM erzeugen
            Dim bbx As AxisAlignedBoundingBox = GetModulDef(modelview, scope, selectionList, Nothing)
            ' The root must exist before GenerateTree, because every insertion goes through top.
            ' Its bounds come from unpadded boxes.
            Me.top = New OctreeNode(bbx, maxItems, -1)

            '//aktive Instanzen der Elemente aus der Datenbank ermitteln und in den Octree einordnen
            GenerateTree(modelview, scope, selectionList)

        End Sub

        ''' <summary>
        ''' Constructor with offset
        ''' </summary>
        ''' <param name="maxItems"></param>
        ''' <param name="scope"></param>
        ''' <param name="modelview"></param>
        ''' <param name="selectionList"></param>
        ''' <param name="offset"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As DataModelView.ModelView, ByVal selectionList As List(Of TableView), ByVal offset As Double)

            SetUp(modelview)
            '//3-DM erzeugen
            Dim bbx As AxisAlignedBoundingBox = GetModulDef(modelview, scope, selectionList, Nothing)
            ' The root box is computed without the offset; the offset is applied per box during
            ' insertion.
            Me.top = New OctreeNode(bbx, maxItems, -1)

            '//aktive Instanzen der Elemente aus der Datenbank ermitteln und in den Octree einordnen
            GenerateTree(modelview, scope, selectionList, offset)

        End Sub

        ''' <summary>
        ''' Constructor with offset and rowselection
        ''' </summary>
        ''' <param name="maxItems"></param>
        ''' <param name="scope"></param>
        ''' <param name="modelview"></param>
        ''' <param name="selectionList"></param>
        ''' <param name="offset"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal maxItems As Integer, ByVal scope As ScopeEnum, ByVal modelview As DataModelView.ModelView, ByVal selectionList As List(Of TableView), ByVal offset As Double, ByVal selectedObjects As RowViewCollection)
            SetUp(modelview)
            '//3-DM erzeugen
            Dim bbx As AxisAlignedBoundingBox = GetModulDef(modelview, scope, selectionList, selectedObjects)
            ' The selected rows bound the root box here and are also the rows inserted when the
            ' scope is Selected.
            Me.top = New OctreeNode(bbx, maxItems, -1)

            '//aktive Instanzen der Elemente aus der Datenbank ermitteln und in den Octree einordnen
            GenerateTree(modelview, scope, selectionList, offset, selectedObjects)

        End Sub

        ''' <summary>
        ''' Caches the space classifications, the level inheritance key and five relationship
        ''' tables. IsReleaseTable reads the Key of each table, so all five have to resolve in the
        ''' view's in-scope tables.
        ''' </summary>
        Private Sub SetUp(ByVal o As DataModelView.ModelView)
            Me.mainSpaceClassification = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(45104, o.Model)
            Me.secondarySpaceClassification = Belritro.simplebim.Developer.Core.Libraries.DC.Classifications.GetClassificationIdentity(45128, o.Model)

            Me.levelInheritanceKey = DirectCast(o.Cube.Classifications, CubeClassificationCollection)(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey(45154)).Key
            Me.TableView_IfcRelContainedInSpatialStructure = o.InScopeTables(45178)
            Me.TableView_IfcRelAggregates = o.InScopeTables(45216)
            Me.TableView_IfcRelSpaceBoundary = o.InScopeTables(45248)
            Me.TableView_IfcRelTemplate = o.InScopeTables(45288)
            Me.TableView_IfcCalculatedAction = o.InScopeTables(45340)
        End Sub

#End Region

#Region "Octree Tree Generator"

        'generiert einen Tree ohne Offset
        Private Sub GenerateTree(ByVal o As DataModelView.ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView))
            GenerateTree(o, x, selectionList, 0)
        End Sub

        'generiert einen Tree mit einem Offset
        Private Sub GenerateTree(ByVal o As DataModelView.ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView), ByVal y As Double)
            'aufrufen der eigentlichen Funktion
            GenerateTree(o, x, selectionList, y, Nothing)
        End Sub

        'generiert oder erweitert einen Tree
        Private Sub GenerateTree(ByVal o As DataModelView.ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView), ByVal y As Double, ByVal z As RowViewCollection)
            'Definition von lokalen Laufvariablen, Datencontainern und Hilfsvariablen
            Dim rowGeoRef As System.Collections.Generic.List(Of Actor3D) = Nothing
            ' A Nothing or empty selection list means no table filter.
            Dim useSelectionList As Boolean = False
            If (Not selectionList Is Nothing AndAlso selectionList.Count > 0) Then
                useSelectionList = True
            End If

            ' Selected scope walks only the given rows; without them it adds nothing. Geometry is
            ' checked per row here, while the other scopes check it per table.
            If x = ScopeEnum.Selected Then
                For Each Row As RowView In If(z, New RowViewCollection())
                    Dim TableView As DataModelView.TableView = Row.Table
                    'Nur die Tabellen aufnehmen, die in der Selektionsliste enthalten sind
                    If (useSelectionList AndAlso Not selectionList.Contains(TableView)) Then
                        Continue For
                    End If

                    If Row.HasReferenceGeometry Then
                        If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                            If GetRowGeoRef(Row.ModelRow, o.Model, rowGeoRef) Then
                                For Each item As Actor3D In rowGeoRef
                                    Dim aabb As AxisAlignedBoundingBox = item.AABBTransformed
                                    ' Pads by y on every side, e.g. y = 0.5 turns X 2..4 into
                                    ' 1.5..4.5. A negative y shrinks the box.
                                    aabb = New AxisAlignedBoundingBox(aabb.XMin - y, aabb.YMin - y, aabb.ZMin - y, aabb.XMax + y, aabb.YMax + y, aabb.ZMax + y)

                                    ' A row with several actors is inserted once per actor, each
                                    ' time with that actor's own box.
                                    If AddNode(aabb, Row) Then
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next

            Else
                ' Included and All scopes walk every in-scope table, narrowed by the selection
                ' list when one is given.
                For Each TableView As DataModelView.TableView In o.InScopeTables
                    'Nur die Tabellen aufnehmen, die in der Selektionsliste enthalten sind
                    If (useSelectionList AndAlso Not selectionList.Contains(TableView)) Then
                        Continue For
                    End If

                    If TableView.ModelTable.HasReferenceGeometry Then
                        If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                            Dim RowView As RowViewCollection = Nothing

                            Select Case x
                                Case ScopeEnum.Included
                                    ' Only rows classified under the space classifications,
                                    ' without release rows; see getInScopeTable.
                                    RowView = getInScopeTable(TableView) 'nur die Rows, die über eine Abhängigkeit in der Scope sind
                                Case ScopeEnum.Selected
                                    If z Is Nothing Then
                                        Exit Sub
                                    Else
                                        RowView = z 'die x% gefilterten Rows
                                    End If
                                Case Else
                                    ' Every in-scope row of the table, with no classification or
                                    ' release-row filter.
                                    RowView = New RowViewCollection(TableView.InScopeRows)
                            End Select

                            For Each Row As RowView In RowView
                                If GetRowGeoRef(Row.ModelRow, o.Model, rowGeoRef) Then
                                    For Each item As Actor3D In rowGeoRef
                                        Dim aabb As AxisAlignedBoundingBox = item.AABBTransformed
                                        ' Same padding as in the Selected branch, so both scopes
                                        ' yield equally sized boxes for the same offset.
                                        aabb = New AxisAlignedBoundingBox(aabb.XMin - y, aabb.YMin - y, aabb.ZMin - y, aabb.XMax + y, aabb.YMax + y, aabb.ZMax + y)
                                        If AddNode(aabb, Row) Then
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns the box enclosing the actors of the rows that GenerateTree will insert, using
        ''' the same table, geometry, classification and release filters. Actor keys are
        ''' deduplicated so that a shared actor is looked up once.
        ''' </summary>
        Private Function GetModulDef(ByVal o As DataModelView.ModelView, ByVal x As ScopeEnum, ByVal selectionList As List(Of TableView), ByVal y As RowViewCollection) As AxisAlignedBoundingBox
            Dim xmax, ymax, zmax As Double
            Dim xmin, ymin, zmin As Double

            'ermittelt die ActorKeys aller Geo Objekte, die benötigt werden um den Octree zu initialisieren
            Dim ActorKeyCollection As New ActorKeyCollection

            '//2.1: Liste entsprechend der Selektion füllen
            If (Not selectionList Is Nothing AndAlso selectionList.Count > 0) Then
                ' With a selection list, only the listed tables are scanned, rather than all
                ' in-scope tables.
                If x = ScopeEnum.Included Then
                    For Each TableView As DataModelView.TableView In selectionList
                        'Nur die Tabellen aufnehmen, die eine Geometrie haben
                        If (TableView.ModelTable.HasReferenceGeometry) Then
                            'Nur die Tabellen aufnehmen, die klassifiziert und kein Release sind
                            If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                                'alle InScope-Rows in das RowView gleich mit einsammeln
                                Dim RowView As RowViewCollection = Me.getInScopeTable(TableView)

                                For Each Row As RowView In RowView
                                    'Nur die Rows aufnehmen, die eine RowGeoRef haben
                                    Dim RowGeoRef As List(Of Actor3D) = Nothing
                                    If GetRowGeoRef(Row.ModelRow, o.Model, RowGeoRef) Then
                                        For Each item As Actor3D In RowGeoRef
                                            If Not ActorKeyCollection.Contains(item.Key) Then
                                                ActorKeyCollection.Add(item.Key)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                ElseIf x = ScopeEnum.Selected Then
                    ' Rows whose table is not in the selection list are skipped, matching the
                    ' filter in GenerateTree.
                    For Each row As RowView In If(y, New RowViewCollection())
                        Dim TableView As DataModelView.TableView = row.Table
                        '//Nur die Tabellen aufnehmen, die in der Selektionsliste enthalten sind
                        If (selectionList.Contains(TableView)) Then
                            '//Nur die Tabellen aufnehmen, die eine Geometrie haben
                            If (row.HasReferenceGeometry) Then
                                '//Nur die Tabellen aufnehmen, die klassifiziert sind und die kein Release sind.
                                If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                                    '//GeoRef der Instanz holen
                                    Dim RowGeoRef As List(Of Actor3D) = Nothing
                                    If GetRowGeoRef(row.ModelRow, o.Model, RowGeoRef) Then
                                        For Each item As Actor3D In RowGeoRef
                                            '//Nur eintragen, wenn Lageinfromation vorhanden ist
                                            If Not ActorKeyCollection.Contains(item.Key) Then
                                                ActorKeyCollection.Add(item.Key)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next
                Else
                    For Each TableView As DataModelView.TableView In selectionList
                        'Nur die Tabellen aufnehmen, die eine Geometrie haben
                        If (TableView.ModelTable.HasReferenceGeometry) Then
                            'Nur die Tabellen aufnehmen, die klassifiziert und kein Release sind
                            If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                                'alle InScope-Rows in das RowView gleich mit einsammeln
                                Dim RowView As New RowViewCollection(TableView.InScopeRows)

                                For Each Row As RowView In RowView
                                    'Nur die Rows aufnehmen, die eine RowGeoRef haben
                                    Dim RowGeoRef As List(Of Actor3D) = Nothing
                                    If GetRowGeoRef(Row.ModelRow, o.Model, RowGeoRef) Then
                                        For Each item As Actor3D In RowGeoRef
                                            If Not ActorKeyCollection.Contains(item.Key) Then
                                                ActorKeyCollection.Add(item.Key)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Else
                '//2.2 Es wurden keine Tabellen selektiert

                If x = ScopeEnum.Included Then
                    ActorKeyCollection = New ActorKeyCollection
                    For Each TableView As DataModelView.TableView In o.InScopeTables
                        'Nur die Tabellen aufnehmen, die eine Geometrie haben
                        If (TableView.ModelTable.HasReferenceGeometry) Then
                            'Nur die Tabellen aufnehmen, die klassifiziert und kein Release sind
                            If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                                'alle InScope-Rows in das RowView gleich mit einsammeln
                                Dim RowView As RowViewCollection = Me.getInScopeTable(TableView)

                                For Each Row As RowView In RowView
                                    'Nur die Rows aufnehmen, die eine RowGeoRef haben
                                    Dim RowGeoRef As List(Of Actor3D) = Nothing
                                    If GetRowGeoRef(Row.ModelRow, o.Model, RowGeoRef) Then
                                        For Each item As Actor3D In RowGeoRef
                                            If Not ActorKeyCollection.Contains(item.Key) Then
                                                ActorKeyCollection.Add(item.Key)
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next
                ElseIf x = ScopeEnum.Selected Then
                    ' Without a selection list, every given row with geometry and a qualifying
                    ' table contributes.
                    For Each Row As RowView In If(y, New RowViewCollection())
                        Dim TableView As DataModelView.TableView = Row.Table
                        'Nur die Tabellen aufnehmen, die eine Geometrie haben
                        If (Row.HasReferenceGeometry) Then
                            'Nur die Tabellen aufnehmen, die klassifiziert und kein Release sind
                            If (GetClassificationState(TableView.ModelTable) AndAlso Not IsReleaseTable(TableView.ModelTable)) Then
                                Dim RowGeoRef2 As List(Of Actor3D) = Nothing
                                If GetRowGeoRef(Row.ModelRow, o.Model, RowGeoRef2) Then
                                    For Each item As Actor3D In RowGeoRef2
                                        If Not ActorKeyCollection.Contains(item.Key) Then
                                            ActorKeyCollection.Add(item.Key)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next

                    'ansonsten gibt es Punkte, die außerhalb des Rechtecks liegen und nicht
                    'berücksichtigt werden.
                Else
                    ' All scope without a selection list takes every in-scope actor directly,
                    ' skipping the classification and release-table filters, so the root box may
                    ' enclose more than is later inserted.
                    ActorKeyCollection = o.InScopeActors
                End If

            End If

            '//2.2 Min. und Max. der aktuellen Selektion bestimmen
            Dim IsMinMaxSet As Boolean = True
            For Each actorKey As ActorKey In ActorKeyCollection

                Dim pa As Actor3D = Nothing
                ' Keys without an actor in the model geometry are skipped by the Nothing check
                ' below.
                pa = o.Model.ReferenceGeometry.Actors.Item(actorKey)

                If Not pa Is Nothing Then
                    Dim bbox As New AxisAlignedBoundingBox

                    bbox = pa.AABBTransformed
                    If IsMinMaxSet Then
                        '//damit NICHT alle 0 gesetzt wird
                        IsMinMaxSet = False
                        xmax = bbox.XMax
                        ymax = bbox.YMax
                        zmax = bbox.ZMax
                        xmin = bbox.XMin
                        ymin = bbox.YMin
                        zmin = bbox.ZMin
                    Else
                        '//min max vergleichen
                        If xmax < bbox.XMax Then xmax = bbox.XMax
                        If ymax < bbox.YMax Then ymax = bbox.YMax
                        If zmax < bbox.ZMax Then zmax = bbox.ZMax
                        If xmin > bbox.XMin Then xmin = bbox.XMin
                        If ymin > bbox.YMin Then ymin = bbox.YMin
                        If zmin > bbox.ZMin Then zmin = bbox.ZMin
                    End If
                End If
            Next

            ' Adds a margin of 1 on every side, e.g. an X extent of 0..10 becomes -1..11. The
            ' padding offset from GenerateTree is not included here.
            Dim aabb As New AxisAlignedBoundingBox(xmin - 1, ymin - 1, zmin - 1, xmax + 1, ymax + 1, zmax + 1)

            Return aabb

        End Function

#End Region

#Region "Helper"
        'Gibt alle Rows in Abhängigkeit vom Model zurück
        Private Function getInScopeTable(ByVal x As DataModelView.TableView) As RowViewCollection
            ' Gives the main space classification precedence. The secondary classification is read
            ' only when the main one classifies no in-scope row at all, even if every one of those
            ' rows is later dropped as a release row and an empty collection is returned.
            Dim rowviews As New RowViewCollection
            Dim nr As New RowViewCollection

            rowviews = x.RowClassifications.ClassifiedInScopeRows(CType(Me.mainSpaceClassification, ClassificationBase))
            If rowviews.Count > 0 Then
                For Each row As RowView In rowviews
                    If IsReleaseRow(row.ModelRow) Then
                        Continue For
                    End If
                    nr.Add(row)
                Next
                Return nr
            End If
            ' Reached only when the main classification yielded zero rows before release
            ' filtering.
            rowviews = x.RowClassifications.ClassifiedInScopeRows(CType(Me.secondarySpaceClassification, ClassificationBase))

            For Each rv As RowView In rowviews
                If Not IsReleaseRow(rv.ModelRow) Then
                    nr.Add(rv)
                End If
            Next

            Return nr
        End Function

        ''' <summary>
        ''' A row counts as a release row only when its reference list under this identifier is
        ''' non-empty and IsStartOcc is False. A missing or empty list means it is not a release
        ''' row.
        ''' </summary>
        Private Function IsReleaseRow(ByVal x As DataModel.Row) As Boolean
            Dim release As DataModel.CellValues.ReferenceValueList = Nothing
            If x.Helper.TryGetReferenceValueList(45372, release) Then
                If release.Count > 0 Then
                    If Not IsStartOcc(x) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' True only when the referenced row links to at least one row whose string value equals
        ''' "RELEASE", ignoring case. Any missing reference or value gives False.
        ''' </summary>
        Private Function IsStartOcc(ByVal o As DataModel.Row) As Boolean
            '1. Wenn der Table der DoorOccurence keine Löschung hat und selbst auch keine Löschung hat
            'dann handelt es sich um einen Release um einen Restart bestehender Objekte
            Dim r As DataModel.Row = Nothing
            If o.Helper.TryGetReferencedRow(45398, r) Then
                '//erstes Release-Kriterium
                Dim rowreferences As Query.RowCollection = Nothing
                If r.Helper.TryGetReferencedRows(45466, rowreferences) Then
                    For Each d As DataModel.Row In rowreferences
                        Dim work As String = String.Empty
                        If d.Helper.TryGetString(45564, work) Then
                            If work.ToUpper = "RELEASE" Then
                                Return True
                            End If
                        End If
                    Next
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Sets rowGeoRef and returns True only when at least one actor key resolves to an actor.
        ''' On False, rowGeoRef is left untouched, and GenerateTree reuses one list across rows, so
        ''' callers must test the return value rather than the list contents.
        ''' </summary>
        Private Function GetRowGeoRef(ByVal rowGeoRefObj As DataModel.Row, ByVal mod3D As DataModel.Model, ByRef rowGeoRef As List(Of Actor3D)) As Boolean
            Dim geoRef As New List(Of Actor3D)

            Dim actorKeys As IEnumerable(Of ActorKey) = Nothing
            If rowGeoRefObj.HasReferenceGeometry Then
                actorKeys = rowGeoRefObj.ReferenceGeometry.ActorKeys
                For Each actorKey As ActorKey In actorKeys

                    Dim actor As Actor3D = Nothing
                    If mod3D.ReferenceGeometry.Actors.TryGetActor(actorKey.Value, actor) Then
                        geoRef.Add(actor)
                    End If
                Next
            End If

            If geoRef.Count > 0 Then
                rowGeoRef = geoRef
                Return True
            End If
            Return False
        End Function

#End Region

#Region "Setup Tree"

#End Region

#Region "Classification Method"

        ''' <summary>
        ''' A table qualifies when it carries the level inheritance classification or has the listed
        ''' identity.
        ''' </summary>
        Private Function GetClassificationState(ByVal o As DataModel.Table) As Boolean
            If o.Classifications.Contains(Me.levelInheritanceKey) OrElse DirectCast(o.Identities, ItemIdentityCollection).Contains(45678) Then
                Return True
            End If
            Return False
        End Function

#End Region

#Region "Octree Operations"

        ''' <summary>
        ''' The five relationship tables cached in SetUp are excluded from the index even when they
        ''' have geometry. Matching is by table key.
        ''' </summary>
        Friend Function IsReleaseTable(ByVal o As DataModel.Table) As Boolean
            If o.Key = Me.TableView_IfcRelContainedInSpatialStructure.Key OrElse
               o.Key = Me.TableView_IfcRelAggregates.Key OrElse
               o.Key = Me.TableView_IfcRelSpaceBoundary.Key OrElse
               o.Key = Me.TableView_IfcCalculatedAction.Key OrElse
               o.Key = Me.TableView_IfcRelTemplate.Key Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Inserts the node into this Octree. (Also splits node if necessary.)
        ''' </summary>
        ''' <param name="AABB">Node to add</param>
        ''' <pre>Node.Top less than top.Top</pre>
        ''' <pre>Node.Left less than top.Right</pre>
        ''' <pre>Node.Top greater or equal to top.Bottom</pre>
        ''' <pre>Node.Right greater or equal to top.Left</pre>
        Public Function AddNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As RowView) As Boolean
            Return top.AddNode(AABB, obj)
        End Function

        ''' <summary>
        ''' Removes specified Node and returns true on success
        ''' </summary>
        ''' <param name="AABB">Node to remove</param>
        Public Function RemoveNode(ByVal AABB As AxisAlignedBoundingBox, ByVal obj As RowView) As Object
            Return top.RemoveNode(AABB, obj)
        End Function

        ''' <summary>
        ''' Returns a list of Branches in this Octree.
        ''' </summary>
        Public Function GetChildren() As List(Of OctreeNode)
            Dim l As New List(Of OctreeNode)
            GetChildren(Me.top, l)
            Return l
        End Function

        ''' <summary>
        ''' Collects leaves only: a node without a branch array is a leaf, and inner nodes are never
        ''' added.
        ''' </summary>
        Private Sub GetChildren(ByVal Root As OctreeNode, ByRef l As List(Of OctreeNode))
            If (Nothing Is Root.branch) Then
                l.Add(Root)
            Else
                For i As Integer = 0 To Root.branch.Length - 1
                    GetChildren(Root.branch(i), l)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Return all the objects that exist in the tree. If the tree is empty, 
        ''' then an empty List will be returned.
        ''' </summary>
        ''' <param name="AABB">Area to search</param>
        Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox) As ArrayList
            Return top.GetNode(AABB)
        End Function

        ''' <summary>
        ''' Return all the objects that exist in the tree.
        ''' </summary>
        ''' <param name="AABB">Area to search</param>
        Public Function GetNode(ByVal AABB As AxisAlignedBoundingBox, ByVal nodes As ArrayList) As ArrayList
            If nodes Is Nothing Then
                ' Without a caller list, a new synchronized list with an initial capacity of 10 is
                ' created.
                nodes = ArrayList.Synchronized(New ArrayList(10))
            End If

            ' When XMin is not below XMax (within 1e-6), a second box running from X = 0 to XMax
            ' is searched first. Its results go into the same list, which is then passed to the
            ' search of the original box.
            If AABB.XMin > AABB.XMax OrElse System.Math.Abs(AABB.XMin - AABB.XMax) < 0.000001 Then
                Dim aabb2 As AxisAlignedBoundingBox
                aabb2 = New AxisAlignedBoundingBox(0, AABB.YMin, AABB.ZMin, AABB.XMax, AABB.YMax, AABB.ZMax)

                Return top.GetNode(AABB, top.GetNode(aabb2, nodes))
            End If

            Return top.GetNode(AABB, nodes)
        End Function

        ''' <summary>
        ''' Removes all the nodes on the tree.
        ''' </summary>
        Public Sub Clear()
            top.Clear()
        End Sub

#End Region

    End Class
End Namespace
