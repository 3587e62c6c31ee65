Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.Common.Classification

Partial Public Class IncludeExcludeEngine
#Region "Private Members"
    ''' <summary>
    ''' Holds one engine per model view, keyed by the view's InstanceGuid and shared by all
    ''' callers.
    ''' </summary>
    Private Shared _modelViews As Dictionary(Of Guid, IncludeExcludeEngine)
    Private Shared _includedClassificationShared As SemanticClassification
    Private Shared _excludedClassificationShared As SemanticClassification
    Private Shared _notDecidedYetClassificationShared As SemanticClassification
    Private Shared _includedContainerClassificationShared As SemanticClassification
    Private Shared _excludedContainerClassificationShared As SemanticClassification
    Private Shared _isOff As Boolean
    ''' <summary>
    ''' The view this engine serves. Its events are subscribed by the AddHandler calls in the
    ''' constructor, and PurgeEngines checks its IsDisposed flag.
    ''' </summary>
    Private WithEvents _modelView As DataModelView.ModelView
    ''' <summary>
    ''' The three keys are read once from the classifications looked up in this view's cube and kept
    ''' on the engine instance. The classification fields above are Shared, so every engine sees
    ''' them.
    ''' </summary>
    Private _includedClassificationKey As ClassificationKey
    Private _excludedClassificationKey As ClassificationKey
    Private _notDecidedYetClassificationKey As ClassificationKey
    Private _modelViewHasRowsWithIncludedClassification As Boolean
    Private _modelViewHasRowsWithExcludedClassification As Boolean
    ''' <summary>
    ''' The identities are resolved once in the constructor through GetDcIdentity, against this
    ''' engine's Model, from DC identity key constants.
    ''' </summary>
    Private _containsIdentity As IdentityBase
    Private _containedByIdentity As IdentityBase
    Private _projectIdentity As IdentityBase
    Private _siteIdentity As IdentityBase
    Private _buildingIdentity As IdentityBase
    Private _buildingStoreyIdentity As IdentityBase
    Private _spaceIdentity As IdentityBase
    Private _portIdentity As IdentityBase
    Private _tableIncludeExcludeStatusDictionary As Dictionary(Of Integer, TableViewIncludeStatus)
    Private _containerTables As List(Of TableView)
    Private _containerRootRows As List(Of RowView)
    Private _containerRows As HashSet(Of Integer)
    Private _modelJustReloaded As Boolean
    Private _resolvingContainers As Boolean
    Private _loaded As Boolean
    Private _disposed As Boolean
#End Region
#Region "Events"
    Friend Event IncludeExcludeLoadedInternal As IncludeExcludeLoadedInternalEventHandler
    Public Event RowViewIncludeStatusChanged As RowViewIncludeStatusChangedEventHandler
    Friend Event ColumnViewIncludeStatusChangedInternal As ColumnViewIncludeStatusChangedInternalEventHandler
    Public Event ColumnViewIncludeStatusChanged As ColumnViewIncludeStatusChangedEventHandler
    Public Event ModelViewChanged As ModelViewChangedEventHandler
    Public Event ModelViewReloaded As ModelViewReloadedEventHandler
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Called by CreateEngine once per view: looks up the include/exclude classifications and the
    ''' containment and spatial identities, wires the view's events and loads the statuses.
    ''' </summary>
    Private Sub New(modelView As DataModelView.ModelView)
        ' The view is stored before anything else, because the handlers attached below are added
        ' through this field.
        _modelView = modelView
        ' Each classification is looked up with the view's cube, and only its Key is kept per
        ' engine.
        _includedClassificationKey = IncludedClassification(modelView.Cube).Key
        _excludedClassificationKey = ExcludedClassification(modelView.Cube).Key
        _notDecidedYetClassificationKey = NotDecidedYetClassification(modelView.Cube).Key
        ' The containment pair (contains, contained by) and the spatial tables (project, site,
        ' building, storey, space) are looked up by their DC library keys.
        _containsIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_CONTAINS)
        _containedByIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_CONTAINEDBY)
        _projectIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_TABLE_PROJECT)
        _siteIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_TABLE_SITE)
        _buildingIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_TABLE_BUILDING)
        _buildingStoreyIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_TABLE_BUILDINGSTOREY)
        _spaceIdentity = GetDcIdentity(Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.KEY_TABLE_SPACE)
        ' Every handler is attached before the initial Load call at the end of the constructor.
        ' Reload does not add them again, so each engine subscribes once for its lifetime.
        AddHandler _modelView.CellValueChanged, AddressOf _modelView_CellValueChanged
        AddHandler _modelView.RowViewGroupNameChanged, AddressOf _modelView_RowViewGroupNameChanged
        AddHandler _modelView.RowViewGroupClassificationChanged, AddressOf _modelView_RowViewGroupClassificationChanged
        AddHandler _modelView.RowViewGroupFilteredInCleared, AddressOf _modelView_RowViewGroupFilteredInCleared
        AddHandler _modelView.RowClassificationRemoved, AddressOf _modelView_RowClassificationRemoved
        AddHandler _modelView.RowViewAppearance3DOverrideChanged, AddressOf _modelView_RowViewAppearance3DOverrideChanged
        AddHandler _modelView.RowViewAppearance2DOverrideChanged, AddressOf _modelView_RowViewAppearance2DOverrideChanged
        AddHandler _modelView.RowViewGroupRowsChanged, AddressOf _modelView_RowViewGroupRowsChanged
        AddHandler _modelView.RowViewGroupsCleared, AddressOf _modelView_RowViewGroupsCleared
        AddHandler _modelView.TableClassificationAdded, AddressOf _modelView_TableClassificationAdded
        AddHandler _modelView.TableClassificationRemoved, AddressOf _modelView_TableClassificationRemoved
        AddHandler _modelView.TableViewAdded, AddressOf _modelView_TableViewAdded
        AddHandler _modelView.TableViewRemoved, AddressOf _modelView_TableViewRemoved
        AddHandler _modelView.ColumnViewConverted, AddressOf _modelView_ColumnViewConverted
        AddHandler _modelView.RowViewGroupPropertyValueChanged, AddressOf _modelView_RowViewGroupPropertyValueChanged
        AddHandler _modelView.RowViewGroupRuleChanged, AddressOf _modelView_RowViewGroupRuleChanged
        AddHandler _modelView.ReferenceGeometryChanged, AddressOf _modelView_ReferenceGeometryChanged
        AddHandler _modelView.RowViewGroupCollectRowsFromChildGroupsChanged, AddressOf _modelView_RowViewGroupCollectRowsFromChildGroupsChanged
        AddHandler _modelView.TableDefaultColumnChanged, AddressOf _modelView_TableDefaultColumnChanged
        ' Reload makes this same call, so a fresh engine and a reloaded one go through an
        ' identical load.
        Load(Guid.Empty)
    End Sub
    ''' <summary>
    ''' Wraps the DC identity lookup so that each call passes this engine's Model along with the
    ''' key.
    ''' </summary>
    Private Function GetDcIdentity(key As String) As IdentityBase
        Return Global.Belritro.Simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity(key, Model)
    End Function
    ''' <summary>
    ''' Returns the argument itself when it is already a ColumnViewCollection, and otherwise wraps
    ''' it in a new one. For example, a List(Of ColumnView) holding two views comes back as a new
    ''' collection built from those two views, while an existing ColumnViewCollection comes back as
    ''' the same instance.
    ''' </summary>
    Private Shared Function EnsureColumnViewCollection(items As IEnumerable(Of ColumnView)) As ColumnViewCollection
        Dim collection = TryCast(items, ColumnViewCollection)
        Return If(collection, New ColumnViewCollection(items))
    End Function
#End Region
#Region "Public Shared Factory Methods"
    ''' <summary>
    ''' Returns the engine for this view, creating the dictionary and the engine on first use.
    ''' </summary>
    Public Shared Function CreateEngine(modelView As DataModelView.ModelView) As IncludeExcludeEngine
        ' The shared dictionary is created lazily here, and this is the only place in the class
        ' that creates it.
        If IsNothing(_modelViews) Then
            _modelViews = New Dictionary(Of Guid, IncludeExcludeEngine)
        End If
        ' The key is the view's InstanceGuid, not the view object. Two ModelView instances that
        ' report the same InstanceGuid therefore get the same engine.
        If Not _modelViews.ContainsKey(modelView.InstanceGuid) Then
            _modelViews.Add(modelView.InstanceGuid, New IncludeExcludeEngine(modelView))
        End If
        ' Repeated calls for the same view return the same engine, so the constructor runs
        ' once per InstanceGuid.
        Return _modelViews(modelView.InstanceGuid)
    End Function
    ''' <summary>
    ''' Removes the engine registered for this view and marks it disposed. Later, CreateEngine for
    ''' the same InstanceGuid builds a new engine, which runs the constructor and its initial Load
    ''' again.
    ''' </summary>
    Public Shared Function ReleaseEngine(modelView As DataModelView.ModelView) As Boolean
        Dim engine As IncludeExcludeEngine = Nothing
        ' Both ReleaseEngine and PurgeEngines expect CreateEngine to have run at least once,
        ' since only CreateEngine creates _modelViews. Returns False when no engine is
        ' registered for this view.
        If Not _modelViews.TryGetValue(modelView.InstanceGuid, engine) Then
            Return False
        End If
        ' The engine is marked disposed before it leaves the shared dictionary. The result is
        ' True only when the entry was actually removed.
        engine.SetDisposed()
        ' Dictionary.Remove returns True when the key was present, which TryGetValue just
        ' confirmed.
        Return _modelViews.Remove(modelView.InstanceGuid)
    End Function
    ''' <summary>
    ''' Drops every registered engine whose view reports IsDisposed. Unlike ReleaseEngine, it only
    ''' removes entries from the dictionary and does not call SetDisposed on the engines it drops.
    ''' </summary>
    Public Shared Sub PurgeEngines()
        ' Keys are collected first and removed in a second loop, because removing entries from
        ' a Dictionary while enumerating it throws InvalidOperationException.
        Dim discardList As New List(Of Guid)
        For Each includeExcludeEngineKeyValuePair In _modelViews
            ' The private _modelView field of another engine instance is readable here because the
            ' code runs inside the same class.
            If (includeExcludeEngineKeyValuePair.Value._modelView.IsDisposed) Then
                discardList.Add(includeExcludeEngineKeyValuePair.Key)
            End If
        Next
        For Each instanceGuid In discardList
            _modelViews.Remove(instanceGuid)
        Next
    End Sub
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Reruns the same Load call the constructor makes at the end, on the existing engine. The
    ''' event subscriptions, the cached classification keys and the identities set in the
    ''' constructor stay as they are.
    ''' </summary>
    Public Sub Reload()
        Load(Guid.Empty)
    End Sub
#End Region
End Class
