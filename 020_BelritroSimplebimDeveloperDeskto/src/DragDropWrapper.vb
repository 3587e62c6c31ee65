' Wraps one dragged payload together with the model view it belongs to, so a drop target can ask
' for whatever shape of data it accepts. Each constructor fills one payload field, or for actor
' keys a value plus a 2D/3D flag, and gives the instance a new Guid. Every constructor except the
' settings one also stores a model view. The Is* properties report which field a constructor
' filled. The getters and Has* properties derive related data from it: tables from rows or cells,
' rows from tables, groups or queries, groups from categories, and actor keys from rows. Most of
' these lookups go through mModelView, so they are meaningful only for wrappers built with a model
' view.
#Region " Imports "

Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.Settings
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification

#End Region


''' <summary>Holds a single data object for a drag operation.</summary>
Public Class DragDropWrapper

#Region " Constructors "

    ''' <summary>
    ''' The model view is read from the table itself, so a table payload needs no separate view
    ''' argument.
    ''' </summary>
    Public Sub New(item As DataModelView.TableView)
        Me.mTableView = item
        Me.mModelView = item.ModelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' The column reaches its model view through its owning table.
    ''' </summary>
    Public Sub New(item As DataModelView.ColumnView)
        Me.mColumnView = item
        Me.mModelView = item.Table.ModelView
        Me.mGuid = Guid.NewGuid
    End Sub

    Public Sub New(item As DataModelView.RowView)
        Me.mRowView = item
        Me.mModelView = item.Table.ModelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' A model cell carries no view, so the caller supplies the view that Table, Column and Row use
    ''' to find the cell's filtered-in table, column and row.
    ''' </summary>
    Public Sub New(item As DataModel.Cell, modelView As DataModelView.ModelView)
        Me.mCell = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    Public Sub New(item As DataModelView.RowViewCollection, modelView As DataModelView.ModelView)
        Me.mRowViewCollection = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' A bucket is stored in its own field, so IsRowBucket is true and IsRowCollection is false.
    ''' RowCollection still returns the bucket as a row collection.
    ''' </summary>
    Public Sub New(item As DataModelView.RowViewBucket, modelView As DataModelView.ModelView)
        Me.mRowViewBucket = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' Only the key's integer value is kept, with mActor3D = True to mark the kind. Actor3DKey and
    ''' the key collections rebuild a key object from that value on each read.
    ''' </summary>
    Public Sub New(item As Identification.Actor3DKey, modelView As DataModelView.ModelView)
        Me.mActorInt3D = item.Value
        Me.mModelView = modelView
        Me.mActor3D = True
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' Shares mActorInt3D with the 3D constructor. mActor3D = False is what routes the value to
    ''' Actor2DKey and Actor2DKeyCollection.
    ''' </summary>
    Public Sub New(item As Identification.Actor2DKey, modelView As DataModelView.ModelView)
        Me.mActorInt3D = item.Value
        Me.mModelView = modelView
        Me.mActor3D = False
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' mActor3D stays Nothing here, so IsActor3DKey and IsActor2DKey are false. Whether the
    ''' collection holds 3D or 2D keys is decided later by asking it against the model.
    ''' </summary>
    Public Sub New(item As Identification.ActorKeyValueCollection, modelView As DataModelView.ModelView)
        Me.mActorKeys = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' The keys are copied into a value collection, and mActor3D is set while mActorInt3D stays
    ''' Nothing. IsActor3DKey is therefore true but IsActorKey is false, which is why
    ''' Actor3DKeyCollection tests both before treating the payload as a single key.
    ''' </summary>
    Public Sub New(item As IEnumerable(Of Identification.Actor3DKey), modelView As DataModelView.ModelView)
        Me.mActorKeys = New Identification.ActorKeyValueCollection(item)
        Me.mActor3D = True
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    Public Sub New(item As IEnumerable(Of Identification.Actor2DKey), modelView As DataModelView.ModelView)
        Me.mActorKeys = New Identification.ActorKeyValueCollection(item)
        Me.mActor3D = False
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    Public Sub New(item As Identification.IdentityBase, modelView As DataModelView.ModelView)
        Me.mIdentity = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' A query given here is a payload in its own right: IsModelRowQuery is true and RowCollection
    ''' runs it.
    ''' </summary>
    Public Sub New(item As Query.ModelRowQuery, modelView As DataModelView.ModelView)
        Me.mModelRowQuery = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>Creates new instance of drag-drop wrapper for group.</summary>
    Public Sub New(item As DataModelView.RowViewGroup)
        Me.mGroup = item
        Me.mModelView = item.ModelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>Creates new instance of drag-drop wrapper for group collection.</summary>
    Public Sub New(item As DataModelView.RowViewGroupCollection, modelView As DataModelView.ModelView)
        Me.mGroupCollection = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>Creates new instance of drag-drop wrapper for group category.</summary>
    Public Sub New(item As DataModel.RowGroupCategory, modelView As DataModelView.ModelView)
        Me.mGroupCategory = item
        Me.mModelView = modelView
        Me.mGuid = Guid.NewGuid
    End Sub

    ''' <summary>
    ''' No model view is stored, so every getter that goes through mModelView is meaningful only
    ''' when the wrapper is built with a view. mSettingsDefined is what lets IsSettings tell this
    ''' constructor apart from a later Settings assignment.
    ''' </summary>
    Public Sub New(item As StandaloneSettings)
        Me.mSettingsDefined = True
        Me.mSettings = item
        Me.mGuid = Guid.NewGuid
    End Sub

#End Region


#Region " Methods "

    ''' <summary>
    ''' Attaches a query to a wrapper that already holds another payload. The added flag keeps
    ''' IsModelRowQuery false, so RowCollection and the other derived values still come from the
    ''' original payload, while ModelRowQuery and HasModelRowQuery expose the query. Calling this on
    ''' a wrapper built from a query also turns off its query-payload status.
    ''' </summary>
    Public Sub AddModelRowQuery(item As Query.ModelRowQuery)
        Me.mModelRowQuery = item
        Me.mModelRowQueryAdded = True
    End Sub

#End Region


#Region " Properties - Get "

#Region " Identity "

    ''' <summary>Gets object identity or table identity if given object has no identity.</summary>
    Public ReadOnly Property Identity As Identification.IdentityBase
        Get
            ' The order picks the most specific identity. For a column payload, the column's own
            ' identity wins over its table's. For a row of table T, the last branch resolves Table
            ' to T and returns T.DefaultIdentity.
            If Me.IsIdentity Then
                Return Me.mIdentity
            ElseIf Me.IsTable Then
                Return Me.mTableView.DefaultIdentity
            ElseIf Me.IsColumn Then
                Return Me.mColumnView.DefaultIdentity
            ElseIf Me.HasTable AndAlso Me.Table IsNot Nothing Then
                Return Me.Table.DefaultIdentity
            End If
            Return Nothing
        End Get
    End Property
#End Region

#Region " Table "

    ''' <summary>Gets table.</summary>
    Public ReadOnly Property Table() As DataModelView.TableView
        Get
            If Me.IsTable Then
                Return Me.mTableView
            ElseIf Me.IsRow Then
                Return Me.mRowView.Table
            ElseIf Me.IsColumn Then
                Return Me.mColumnView.Table
            ElseIf Me.IsCell Then
                ' A cell is mapped to the view's filtered-in table by the key of the cell's model
                ' table.
                Return Me.mModelView.FilteredInTables.Item(Me.mCell.Table.Key)
            ElseIf Me.HasRowCollection Then
                Return Me.GetInputTable()
            End If
            Return Nothing
        End Get
    End Property

#End Region

#Region " Group "

    ''' <summary>Gets group.</summary>
    Public ReadOnly Property Group() As DataModelView.RowViewGroup
        Get
            If Me.IsGroup Then
                Return Me.mGroup
            ElseIf Me.HasGroupCollection Then
                ' A collection resolves to a single group only when it has exactly one member.
                ' With two or more groups there is no single answer, so Nothing is returned.
                If Me.GroupCollection.Count = 1 Then
                    Return Me.GroupCollection.First
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>Gets group collection.</summary>
    Public ReadOnly Property GroupCollection() As DataModelView.RowViewGroupCollection
        Get
            Dim actualGroup As DataModelView.RowViewGroup = Nothing
            If Me.IsGroupCollection Then
                Return Me.mGroupCollection
            ElseIf Me.IsGroupCategory Then
                ' A new collection is built on each read. It holds only those category groups that
                ' the model view currently has among its filtered-in groups, so groups that are
                ' filtered out are left out.
                Dim myGroupCollection As New DataModelView.RowViewGroupCollection
                For Each categorizationGroup As DataModel.RowGroupBase In Me.mGroupCategory.GetGroups(True)
                    If Me.mModelView.FilteredInGroups.TryGetGroup(categorizationGroup, actualGroup) Then
                        myGroupCollection.Add(actualGroup)
                    End If
                Next
                Return myGroupCollection
            ElseIf Me.IsGroup Then
                ' Wraps the single group so that callers can treat group, collection and category
                ' payloads alike.
                Dim myGroupCollection As New DataModelView.RowViewGroupCollection
                myGroupCollection.Add(Me.Group)
                Return myGroupCollection
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>Gets group category.</summary>
    Public ReadOnly Property GroupCategory() As DataModel.RowGroupCategory
        Get
            Dim actualGroupCategory As DataModel.RowGroupCategory = Nothing
            ' The category is found through the classification, not the stored field. A group or a
            ' group collection whose members share one classification therefore also resolves to
            ' that classification's category in the model.
            Dim myGroupClassification As ClassificationBase = Me.GroupClassification

            If Not myGroupClassification Is Nothing Then
                If Me.mModelView.Model.GroupCategories.TryGetCategory(myGroupClassification, actualGroupCategory) Then
                    Return actualGroupCategory
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the one classification shared by the payload's groups, or Nothing. For a collection,
    ''' every member must have a classification, and all of them must be the same object, compared
    ''' by reference.
    ''' </summary>
    Public ReadOnly Property GroupClassification() As ClassificationBase
        Get
            If Me.IsGroupCategory Then
                Return Me.mGroupCategory.Classification
            ElseIf Me.HasGroup Then
                If Me.Group.HasClassification Then
                    Return Me.Group.Classification
                Else
                    Return Nothing
                End If
            ElseIf Me.HasGroupCollection Then
                Dim commonClassification As ClassificationBase = Nothing
                ' Example: groups classified A, A, B give A for the first two and then Nothing at
                ' B. An unclassified member ends the search at once. An empty collection leaves
                ' commonClassification as Nothing.
                For Each per As DataModelView.RowViewGroup In Me.GroupCollection
                    If Not per.HasClassification Then
                        Return Nothing
                    ElseIf commonClassification Is Nothing Then
                        commonClassification = per.Classification
                    ElseIf per.Classification IsNot commonClassification Then
                        Return Nothing
                    End If
                Next
                Return commonClassification
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>Tries to get the most specific common classification of the group collection.</summary>
    ''' <param name="rootClassification">The root classification. Common classification may be equal to the root classification.</param>
    ''' <param name="commonClassification">The common classification.</param>
    ''' <returns>True if a common classification is found. When group collection is empty, false value is returned.</returns>
    Public Function TryGetMostSpecificCommonGroupClassification(rootClassification As ClassificationBase, ByRef commonClassification As ClassificationBase) As Boolean
        ' Returns False for a missing or empty collection and leaves commonClassification
        ' untouched in that case. Otherwise the search is handed to the model-level groups behind
        ' the view groups.
        Dim myGroupCollection As DataModelView.RowViewGroupCollection = Me.GroupCollection
        If myGroupCollection Is Nothing Then
            Return False
        End If
        If myGroupCollection.Count = 0 Then
            Return False
        End If

        Return myGroupCollection.ModelGroups.TryGetMostSpecificCommonClassification(rootClassification, commonClassification)

    End Function

#End Region

#Region " Column "

    ''' <summary>Gets column.</summary>
    Public ReadOnly Property Column() As DataModelView.ColumnView
        Get
            If Me.IsColumn Then
                Return Me.mColumnView
            ElseIf Me.IsCell Then
                ' A cell resolves to a column only when its table is filtered into the view. The
                ' column is then looked up by the cell's column key among that table's filtered-in
                ' columns.
                Dim myTableView As DataModelView.TableView = Me.mModelView.FilteredInTables.Item(Me.mCell.Table.Key)
                If myTableView IsNot Nothing Then
                    Return myTableView.FilteredInColumns(Me.mCell.Column.Key)
                End If
            End If
            Return Nothing
        End Get
    End Property

#End Region

#Region " Row "

    ''' <summary>Gets row.</summary>
    Public ReadOnly Property Row() As DataModelView.RowView
        Get
            ' The checks run in order: a direct row, then the cell's row in the view, then a row
            ' collection of exactly one. For a query payload the query is run just to count the
            ' result.
            If Me.IsRow Then
                Return Me.mRowView
            End If
            If Me.IsCell Then
                Dim myTableView As DataModelView.TableView = Me.mModelView.FilteredInTables.Item(Me.mCell.Table.Key)
                If myTableView IsNot Nothing Then
                    ' The cell's model row is used as the key into the view table's filtered-in
                    ' rows.
                    Return myTableView.FilteredInRows.Item(Me.mCell.Row)
                End If
            End If
            If Me.HasRowCollection Then
                Dim myRowCollection As DataModelView.RowViewCollection = Me.RowCollection
                If myRowCollection.Count = 1 Then
                    Return myRowCollection.First
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>Gets row collection.</summary>
    Public ReadOnly Property RowCollection() As DataModelView.RowViewCollection
        Get
            ' Each payload kind is turned into rows. Tables and groups give only their filtered-in
            ' rows. A query is run again on every read. Group collections and categories merge the
            ' rows of each group in order.
            If Me.IsRowCollection Then
                Return Me.mRowViewCollection
            ElseIf Me.IsRowBucket Then
                Return Me.mRowViewBucket
            ElseIf Me.IsRow Then
                Return New DataModelView.RowViewCollection(Me.mRowView)
            ElseIf Me.IsTable Then
                Return New DataModelView.RowViewCollection(Me.mTableView.FilteredInRows)
            ElseIf Me.IsModelRowQuery Then
                Return Me.mModelView.RunQuery(Me.ModelRowQuery)
            ElseIf Me.IsGroup Then
                Return New DataModelView.RowViewCollection(Me.mGroup.FilteredInRows)
            ElseIf Me.IsGroupCollection Or Me.IsGroupCategory Then
                Dim myRowCollection As New DataModelView.RowViewCollection
                For Each per As DataModelView.RowViewGroup In Me.GroupCollection
                    myRowCollection.Add(per.FilteredInRows)
                Next
                Return myRowCollection
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property RowBucket() As DataModelView.RowViewBucket
        Get
            If Me.IsRowBucket Then
                Return Me.mRowViewBucket
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region " Cell "

    Public ReadOnly Property Cell() As DataModel.Cell
        Get
            Return Me.mCell
        End Get
    End Property

#End Region

#Region " ActorKey "

    ''' <summary>Gets 3D actor key.</summary>
    Public ReadOnly Property Actor3DKey() As Identification.Actor3DKey
        Get
            ' mActorInt3D is assigned only by the single-key constructors, which also set
            ' mActor3D, so reading mActor3D.Value here cannot meet a missing flag.
            If Not Me.mActorInt3D Is Nothing Then
                If Me.mActor3D.Value Then
                    Return New Identification.Actor3DKey(Me.mActorInt3D.Value)
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>Gets 2D actor key.</summary>
    Public ReadOnly Property Actor2DKey() As Identification.Actor2DKey
        Get
            If Not Me.mActorInt3D Is Nothing Then
                If Not Me.mActor3D.Value Then
                    Return New Identification.Actor2DKey(Me.mActorInt3D.Value)
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>Gets actor key collection.</summary>
    Public ReadOnly Property ActorKeyCollection() As Identification.ActorKeyValueCollection
        Get
            ' The sources are tried in order: a single key, an explicit collection, then the
            ' actors referenced by the payload's rows. Anything else gives an empty collection, so
            ' callers get a collection rather than Nothing.
            If Me.IsActorKey Then
                Dim myActorKeyCollection As New Identification.ActorKeyValueCollection
                myActorKeyCollection.Add(Me.mActorInt3D.Value)
                Return myActorKeyCollection
            ElseIf Me.IsActorKeyCollection Then
                Return Me.mActorKeys
            ElseIf Me.HasRowCollection Then
                Return Me.mModelView.GetActorsReferencedByRows(Me.RowCollection)
            Else
                Return New Identification.ActorKeyValueCollection
            End If
        End Get
    End Property

    Public ReadOnly Property Actor3DKeyCollection() As Query.Actor3DKeyCollection
        Get
            If Me.IsActor3DKey AndAlso Me.IsActorKey Then
                Dim myActorKeyCollection As New Query.Actor3DKeyCollection
                myActorKeyCollection.Add(New Identification.Actor3DKey(Me.mActorInt3D.Value))
                Return myActorKeyCollection
            ElseIf Me.IsActor3DKeyCollection Then
                ' A mixed collection is narrowed to its 3D keys with the help of the model, which
                ' is why a model view is needed.
                Return Me.mActorKeys.GetActor3DKeys(Me.mModelView.Model)
            ElseIf Me.HasRowCollection Then
                Return Me.mModelView.GetActors3DReferencedByRows(Me.RowCollection)
            Else
                Return New Query.Actor3DKeyCollection
            End If
        End Get
    End Property

    Public ReadOnly Property Actor2DKeyCollection() As Query.Actor2DKeyCollection
        Get
            If Me.IsActor2DKey AndAlso Me.IsActorKey Then
                Dim myActorKeyCollection As New Query.Actor2DKeyCollection
                myActorKeyCollection.Add(New Identification.Actor2DKey(Me.mActorInt3D.Value))
                Return myActorKeyCollection
            ElseIf Me.IsActor2DKeyCollection Then
                ' Same narrowing as the 3D case, keeping only the 2D keys of the stored
                ' collection.
                Return Me.mActorKeys.GetActor2DKeys(Me.mModelView.Model)
            ElseIf Me.HasRowCollection Then
                Return Me.mModelView.GetActors2DReferencedByRows(Me.RowCollection)
            Else
                Return New Query.Actor2DKeyCollection
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns a query given to the constructor or attached later by AddModelRowQuery. Use
    ''' IsModelRowQuery to tell which.
    ''' </summary>
    Public ReadOnly Property ModelRowQuery() As Query.ModelRowQuery
        Get
            Return Me.mModelRowQuery
        End Get
    End Property

    ''' <summary>Gets the input table.</summary>
    Private Function GetInputTable() As DataModelView.TableView
        ' Returns the table shared by every row. Example: rows from tables keyed 5 and 5 give
        ' table 5. Keys 5, 5 and 7 give Nothing as soon as 7 is reached. An empty collection also
        ' gives Nothing.
        Dim inputTable As DataModelView.TableView = Nothing
        If Me.RowCollection.Count <> 0 Then
            For Each per As DataModelView.RowView In Me.RowCollection
                If inputTable Is Nothing Then
                    inputTable = per.Table
                ElseIf inputTable.Key <> per.Table.Key Then
                    Return Nothing
                End If
            Next
            Return inputTable
        End If
        Return Nothing
    End Function

#Region " Guid "

    ''' <summary>
    ''' A new Guid is made in every constructor, so two wrappers around the same payload can still
    ''' be told apart.
    ''' </summary>
    Public ReadOnly Property Guid() As Guid
        Get
            Return Me.mGuid
        End Get
    End Property

#End Region

#Region " Name "

    ''' <summary>
    ''' Gets or sets the name.
    ''' </summary>
    Public Property Name() As String
        Get
            Return Me.mName
        End Get
        Set(value As String)
            Me.mName = value
        End Set
    End Property

#End Region


    ''' <summary>Gets the metadata collection.</summary>
    Public ReadOnly Property Metadata As Identification.MetadataCollection
        Get
            ' Created on first read, so Metadata never returns Nothing and wrappers that never use
            ' metadata allocate none.
            If Me.mMetadataCollection Is Nothing Then
                Me.mMetadataCollection = New Identification.MetadataCollection
            End If
            Return Me.mMetadataCollection
        End Get
    End Property

#Region " Settings "

    ''' <summary>Gets settings.</summary>
    Public Property Settings() As StandaloneSettings
        Get
            Return Me.mSettings
        End Get
        Set(ByVal value As StandaloneSettings)
            ' Assigning settings here does not make IsSettings true, because mSettingsDefined is
            ' set only by the settings constructor. HasSettings does reflect it.
            Me.mSettings = value
        End Set
    End Property

#End Region

#End Region


#Region " Properties - IsItem "

    ''' <summary>Gets whether wrapper holds a table.</summary>
    Public ReadOnly Property IsTable() As Boolean
        Get
            Return Me.mTableView IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a column.</summary>
    Public ReadOnly Property IsColumn() As Boolean
        Get
            Return Me.mColumnView IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a row.</summary>
    Public ReadOnly Property IsRow() As Boolean
        Get
            Return Me.mRowView IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a row collection.</summary>
    Public ReadOnly Property IsRowCollection() As Boolean
        Get
            Return Me.mRowViewCollection IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a row bucket.</summary>
    Public ReadOnly Property IsRowBucket() As Boolean
        Get
            Return Me.mRowViewBucket IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a cell.</summary>
    Public ReadOnly Property IsCell() As Boolean
        Get
            Return Me.mCell IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds an actor key.</summary>
    Public ReadOnly Property IsActorKey() As Boolean
        Get
            Return Not Me.mActorInt3D Is Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a 3D actor key.</summary>
    Public ReadOnly Property IsActor3DKey() As Boolean
        Get
            ' Is also true after the 3D key-collection constructor, since that constructor sets
            ' mActor3D without a single key value.
            Return (Not Me.mActor3D Is Nothing) AndAlso Me.mActor3D.Value
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a 2D actor key.</summary>
    Public ReadOnly Property IsActor2DKey() As Boolean
        Get
            Return (Not Me.mActor3D Is Nothing) AndAlso Not Me.mActor3D.Value
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a actor key collection.</summary>
    Public ReadOnly Property IsActorKeyCollection() As Boolean
        Get
            Return Me.mActorKeys IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a actor 3D key collection.</summary>
    Public ReadOnly Property IsActor3DKeyCollection() As Boolean
        Get
            If Me.IsActorKeyCollection Then
                ' The stored keys are checked against the model, so the answer depends on the
                ' model view given at construction.
                Return Me.mActorKeys.HasActor3DKeys(Me.mModelView.Model)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a actor 2D key collection.</summary>
    Public ReadOnly Property IsActor2DKeyCollection() As Boolean
        Get
            If Me.IsActorKeyCollection Then
                Return Me.mActorKeys.HasActor2DKeys(Me.mModelView.Model)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a identity.</summary>
    Public ReadOnly Property IsIdentity() As Boolean
        Get
            Return Me.mIdentity IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a model row query.</summary>
    Public ReadOnly Property IsModelRowQuery() As Boolean
        Get
            ' A query attached through AddModelRowQuery is excluded, so it never replaces the
            ' original payload as the source of rows.
            Return (Me.mModelRowQuery IsNot Nothing) AndAlso Not Me.mModelRowQueryAdded
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a group.</summary>
    Public ReadOnly Property IsGroup() As Boolean
        Get
            Return Me.mGroup IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a group collection.</summary>
    Public ReadOnly Property IsGroupCollection() As Boolean
        Get
            Return Me.mGroupCollection IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a group category.</summary>
    Public ReadOnly Property IsGroupCategory() As Boolean
        Get
            Return Me.mGroupCategory IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether a drag operation in an application could control settings.</summary>
    Public ReadOnly Property IsSettings() As Boolean
        Get
            ' Requires both the settings-constructor flag and a value. Setting Settings to Nothing
            ' later makes this false again.
            Return (Me.mSettingsDefined AndAlso Not Me.mSettings Is Nothing)
        End Get
    End Property

#End Region


#Region " Properties - HasItem "

    Public ReadOnly Property HasTable() As Boolean
        Get
            ' For row-based payloads other than a single row, such as a table or a group, the
            ' shared-table test in GetInputTable decides.
            If Me.IsTable Or Me.IsColumn Or Me.IsRow Or Me.IsCell Then
                Return True
            ElseIf Me.HasRowCollection Then
                Return Not Me.GetInputTable() Is Nothing
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasGroup() As Boolean
        Get
            ' True for a group payload, and for a collection or a category that resolves to
            ' exactly one filtered-in group.
            Return Me.HasGroupCollection AndAlso Me.GroupCollection.Count = 1
        End Get
    End Property

    Public ReadOnly Property HasGroupCollection() As Boolean
        Get
            Return Me.IsGroup OrElse Me.IsGroupCollection OrElse Me.IsGroupCategory
        End Get
    End Property

    Public ReadOnly Property HasGroupCategory() As Boolean
        Get
            ' Resolves the whole classification-to-category lookup, so this costs as much as
            ' reading GroupCategory.
            Return Not Me.GroupCategory Is Nothing
        End Get
    End Property

    Public ReadOnly Property HasGroupClassification() As Boolean
        Get
            Return Not Me.GroupClassification Is Nothing
        End Get
    End Property

    Public ReadOnly Property HasColumn() As Boolean
        Get
            ' A cell counts even when its column cannot be found in the view, so Column should
            ' still be checked for Nothing.
            Return Me.IsColumn Or Me.IsCell
        End Get
    End Property

    Public ReadOnly Property HasRow() As Boolean
        Get
            If Me.IsRow Or Me.IsCell Then
                Return True
            ElseIf Me.HasRowCollection Then
                ' Builds the full row collection, which runs the query for a query payload, just
                ' to test for a count of one.
                Return Me.RowCollection.Count = 1
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasRowCollection() As Boolean
        Get
            ' A group category is in this list, since RowCollection resolves one. So Table,
            ' Row, HasRow, Identity and the row-based actor lookups see a category payload's
            ' rows.
            Return Me.IsRow OrElse _
                Me.IsRowCollection OrElse _
                Me.IsRowBucket OrElse _
                Me.IsTable OrElse _
                Me.IsModelRowQuery OrElse _
                Me.IsGroup OrElse _
                Me.IsGroupCollection OrElse _
                Me.IsGroupCategory
        End Get
    End Property

    Public ReadOnly Property HasRowBucket() As Boolean
        Get
            ' A row bucket payload is the only case. A plain row collection gives False here, even
            ' though RowCollection can return a bucket.
            Return Me.IsRowBucket
        End Get
    End Property

    Public ReadOnly Property HasCell() As Boolean
        Get
            Return Me.IsCell
        End Get
    End Property

    ''' <summary>Gets whether wrapper has an actor key.</summary>
    Public ReadOnly Property HasActorKey() As Boolean
        Get
            Return Me.IsActorKey
        End Get
    End Property

    ''' <summary>Gets whether wrapper has a 3D actor key.</summary>
    Public ReadOnly Property HasActor3DKey() As Boolean
        Get
            Return Me.IsActor3DKey
        End Get
    End Property

    ''' <summary>Gets whether wrapper has a 2D actor key.</summary>
    Public ReadOnly Property HasActor2DKey() As Boolean
        Get
            Return Me.IsActor2DKey
        End Get
    End Property

    Public ReadOnly Property HasActorKeyCollection() As Boolean
        Get
            If Me.IsActorKey Then
                Return True
            ElseIf Me.IsActorKeyCollection Then
                Return True
            ElseIf Me.HasRowCollection Then
                ' Runs the full row-to-actor lookup to test for at least one actor. When it finds
                ' none, this is False while ActorKeyCollection still returns an empty collection.
                Return Me.mModelView.GetActorsReferencedByRows(Me.RowCollection).Count > 0
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasActor3DKeyCollection() As Boolean
        Get
            ' After the 3D key-collection constructor this first branch is already true, through
            ' IsActor3DKey.
            If Me.IsActor3DKey Then
                Return True
            ElseIf Me.IsActor3DKeyCollection Then
                Return True
            ElseIf Me.HasRowCollection Then
                Return Me.mModelView.GetActors3DReferencedByRows(Me.RowCollection).Count > 0
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasActor2DKeyCollection() As Boolean
        Get
            If Me.IsActor2DKey Then
                Return True
            ElseIf Me.IsActor2DKeyCollection Then
                Return True
            ElseIf Me.HasRowCollection Then
                Return Me.mModelView.GetActors2DReferencedByRows(Me.RowCollection).Count > 0
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasName As Boolean
        Get
            ' An empty name counts the same as no name.
            Return Not String.IsNullOrEmpty(Me.mName)
        End Get
    End Property

    ''' <summary>Gets whether wrapper has an identity.</summary>
    Public ReadOnly Property HasIdentity() As Boolean
        Get
            ' Mirrors the branches of Identity: an explicit identity, a column, or anything that
            ' resolves to a single table.
            If Me.IsIdentity Then
                Return True
            Else
                If Me.IsColumn Then
                    Return True
                ElseIf Me.IsTable OrElse Me.HasTable Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a model row query.</summary>
    Public ReadOnly Property HasModelRowQuery() As Boolean
        Get
            ' Unlike IsModelRowQuery, this counts a query attached by AddModelRowQuery as well.
            Return Me.mModelRowQuery IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a model view.</summary>
    Public ReadOnly Property HasModelView() As Boolean
        Get
            ' False only for a wrapper built from settings, since every other constructor stores a
            ' view.
            Return Me.mModelView IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets whether wrapper holds a settings.</summary>
    Public ReadOnly Property HasSettings() As Boolean
        Get
            Return Me.mSettings IsNot Nothing
        End Get
    End Property

#End Region


#Region " Ctor - Data Holder "

    ''' <summary>
    ''' Each payload field is filled by at most one constructor and stays Nothing otherwise. That is
    ''' what the Is* properties test.
    ''' </summary>
    Private ReadOnly mTableView As DataModelView.TableView
    Private ReadOnly mColumnView As DataModelView.ColumnView
    Private ReadOnly mRowView As DataModelView.RowView
    Private ReadOnly mRowViewCollection As DataModelView.RowViewCollection
    Private ReadOnly mRowViewBucket As DataModelView.RowViewBucket
    Private ReadOnly mCell As DataModel.Cell
    Private ReadOnly mModelView As DataModelView.ModelView

    Private ReadOnly mIdentity As Identification.IdentityBase

    ''' <summary>
    ''' Not read-only, so that AddModelRowQuery can attach a query after construction.
    ''' </summary>
    Private mModelRowQuery As Query.ModelRowQuery
    Private mModelRowQueryAdded As Boolean

    Private ReadOnly mGroup As DataModelView.RowViewGroup
    Private ReadOnly mGroupCollection As DataModelView.RowViewGroupCollection
    Private ReadOnly mGroupCategory As DataModel.RowGroupCategory

    ''' <summary>
    ''' Writable through the Settings property, while mSettingsDefined records whether the settings
    ''' constructor was used.
    ''' </summary>
    Private mSettings As StandaloneSettings
    Private ReadOnly mSettingsDefined As Boolean

    Private ReadOnly mGuid As Guid

    Private mName As String

    Private mMetadataCollection As Identification.MetadataCollection

    ''' <summary>
    ''' Holds the integer value of either a 3D or a 2D key. mActor3D says which kind, and the key
    ''' collection constructors set mActor3D without setting this value.
    ''' </summary>
    Private mActorInt3D As Integer?
    Private mActor3D As Boolean?
    Private ReadOnly mActorKeys As Identification.ActorKeyValueCollection

#End Region


End Class
