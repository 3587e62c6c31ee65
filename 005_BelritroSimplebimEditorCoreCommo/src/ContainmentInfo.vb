' Records which site, building and building storey rows a model originally had, and on request
' sorts the rows now in scope into those originals and new ones. The three table properties look
' up their tables in the model view by name and cache them, fetching them again once a cached
' table is disposed. The original-row properties resolve the stored keys through those tables.
' ResolveMergeInfo must run before NewSites, NewBuildings or NewBuildingStoreys are read, since
' those collections stay Nothing until it fills them.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports System.Runtime.CompilerServices

Public Class ContainmentInfo
    
    Private _modelView As DataModelView.ModelView
    Private _mergingIsPossible As Boolean
    Private _originalSiteKey As RowKey
    Private _originalBuildingKey As RowKey
    Private _originalBuildingStoreysKeys As HashSet(Of RowKey)
    Private _siteTable As TableView
    Private _buildingTable As TableView
    Private _buildingStoreyTable As TableView
    Private _newSites As RowViewCollection
    Private _newBuildings As RowViewCollection
    Private _newBuildingStoreys As RowViewCollection

    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Sub ResolveMergeInfo()
        ' Each call creates fresh collections, so running it again rebuilds the lists instead of
        ' appending to earlier results.
        _newSites = New RowViewCollection
        _newBuildings = New RowViewCollection
        _newBuildingStoreys = New RowViewCollection
        
        ' Sites.
        For Each row In SiteTable.InScopeRows
            ' Sites and buildings are tested by object identity against the row the stored key
            ' resolves to. That one row is left out, and every other in-scope row counts as new.
            If row IsNot OriginalSite Then _newSites.Add(row)
        Next
        
        ' Buildings.
        For Each row In BuildingTable.InScopeRows
            If row IsNot OriginalBuilding Then _newBuildings.Add(row)
        Next
        
        ' Building storeys.
        For Each row In BuildingStoreyTable.InScopeRows
            ' Storeys are matched by key against the stored set instead, since there can be
            ' several original storeys; any row whose key is in the set counts as original.
            If Not OriginalBuildingStoreysKeys.Contains(row.Key) Then _newBuildingStoreys.Add(row)
        Next
    End Sub

    Public ReadOnly Property MergingIsPossible As Boolean
        Get
            Return _mergingIsPossible
        End Get
    End Property

    Public ReadOnly Property OriginalSiteKey As RowKey
        Get
            Return _originalSiteKey
        End Get
    End Property

    Public ReadOnly Property OriginalSite As RowView
        Get
            Return SiteTable.InScopeRows(OriginalSiteKey)
        End Get
    End Property

    Public ReadOnly Property OriginalBuildingKey As RowKey
        Get
            Return _originalBuildingKey
        End Get
    End Property

    Public ReadOnly Property OriginalBuilding As RowView
        Get
            Return BuildingTable.InScopeRows(OriginalBuildingKey)
        End Get
    End Property

    Public ReadOnly Property OriginalBuildingStoreysKeys As HashSet(Of RowKey)
        Get
            Return _originalBuildingStoreysKeys
        End Get
    End Property
    
    Public ReadOnly Property SiteTable As TableView
        Get
            ' A cached table that has been disposed is looked up again by name instead of being
            ' returned.
            If _siteTable Is Nothing OrElse _siteTable.IsDisposed Then _siteTable = _modelView.InScopeTables("site")
            
            Return _siteTable
        End Get
    End Property

    Public ReadOnly Property BuildingTable As TableView
        Get
            If _buildingTable Is Nothing OrElse _buildingTable.IsDisposed Then _buildingTable = _modelView.InScopeTables("building")
            
            Return _buildingTable
        End Get
    End Property

    Public ReadOnly Property BuildingStoreyTable As TableView
        Get
            If _buildingStoreyTable Is Nothing OrElse _buildingStoreyTable.IsDisposed Then _buildingStoreyTable = _modelView.InScopeTables("buildingStorey")
            
            Return _buildingStoreyTable
        End Get
    End Property

    Public ReadOnly Property OriginalBuildingStoreys As RowViewCollection
        Get
            ' Built anew on every read by resolving each stored key through the storey table; its
            ' order follows the set's enumeration.
            Dim result = New RowViewCollection
            
            For Each buildingStoreyKey In OriginalBuildingStoreysKeys
                result.Add(BuildingStoreyTable.InScopeRows(buildingStoreyKey))
            Next
            
            Return result
        End Get
    End Property

    Public ReadOnly Property NewSites As RowViewCollection
        Get
            Return _newSites
        End Get
    End Property

    Public ReadOnly Property NewBuildings As RowViewCollection
        Get
            Return _newBuildings
        End Get
    End Property

    Public ReadOnly Property NewBuildingStoreys As RowViewCollection
        Get
            Return _newBuildingStoreys
        End Get
    End Property

End Class
