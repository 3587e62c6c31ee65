Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layout
Imports Belritro.Simplebim.Developer.Core.DataCube.Query
Imports Belritro.Simplebim.Developer.Core.Math.Geometry
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Infragistics.Win.UltraWinCalcManager

Namespace DataModelView

    ''' <summary>
    ''' Object containing funny and independent topology and geometry which 
    ''' represents the model. 
    ''' <para>
    ''' Cube contains the model data and reference geometry. 
    ''' Both should ensure the independency of original model on real world
    ''' coordinates. For example if the origin of model is not at the origin
    ''' of real world and project was rotated..
    ''' </para>
    ''' </summary>
    <DebuggerDisplay("Model view of model : {Model.Name}")>
    Public MustInherit Partial Class ModelView
        Implements IDisposable
        Implements IWithAppearance3D
        Implements IWithAppearance2D
        Implements IComparable(Of ModelView)

#Region "global variables"

        ''' <summary>
        ''' Represents <see cref="ModelView">ModelView</see> id
        ''' </summary>
        Private myTypeGuid As Guid

        ''' <summary>
        ''' Represents <see cref="ModelView">ModelView</see> Instance Guid
        ''' </summary>
        Private myInstanceGuid As Guid

        ''' <summary>
        ''' Represents <see cref="ModelView">ModelView</see> Constructor for DataModel definition.
        ''' </summary>
        Private WithEvents _model As Model

        ''' <summary>
        ''' Represents <see cref="ModelView">ModelView</see> Constructor for DataModel definition Key.
        ''' </summary>
        Private myModelKey As Integer

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="TableView">TableViews</see> 
        ''' which are visible in view (and represented on screen in rows hierarchy view
        ''' </summary>
        Private myInScopeTableActualPosition As ModelViewInscopeTableCollection

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="TableView">TableViews</see> 
        ''' which are filtered in (visible by filter)
        ''' </summary>
        Private myFilteredInTables As ModelViewFilteredInTableCollection

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="TableClassification">Table classifications</see> 
        ''' inscope > visible in view but deleted in. So this collection contains Guids. 
        ''' This is for situation where parent classification is inscope, but not the child ones.
        ''' But if user reload model, child classifications can be visible again, so we need store their 
        ''' </summary>
        Private myTableClassificationsInScope As TableViewClassificationCollection

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="TableView">TableViews</see> 
        ''' actual positionn in model - this is used for positioning of all table views in collection
        ''' Dictionary holds information about "isTableInScope" and Index (position) in custom collection
        ''' </summary>
        Private myTableViewsPosition As Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="Group">Groups</see> 
        ''' actual position in model - this is used for positioning of all groups in collection
        ''' Dictionary holds information about "isGroupInScope" and Index in custom collection
        ''' </summary>
        Private mygroupsPosition As Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="Group">Groups</see> 
        ''' which are visible in view (and represented on screen in rows hierarchy view
        ''' </summary>
        Private myinscopeGroups As ModelViewInScopeGroupCollection

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> collection of <see cref="Group">Groups</see> 
        ''' which are filtered in (visible by filter)
        ''' </summary>
        Private myFilteredInGroups As ModelViewFilteredInGroupCollection

        ''' <summary>
        ''' <see cref="Appearance3D"/>
        ''' </summary>
        Private _appearance3D As Appearance3D

        ''' <summary>
        ''' <see cref="Appearance2D"/>
        ''' </summary>
        Private _appearance2D As Appearance2D

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> metadata collection
        ''' </summary>
        Private myMetadata As MetadataCollection

        ''' <summary>
        ''' Represents <see cref="ModelView">Model view</see> settings
        ''' </summary>
        Private mySettings As ModelViewSettings

        ''' <summary>
        ''' Represents view change state
        ''' </summary>
        Private myHasColumnOrderChanged As Boolean

        ''' <summary>
        ''' Represents view change state
        ''' </summary>
        Private myHasRowOrderChanged As Boolean

        ''' <summary>
        ''' Represents view change state
        ''' </summary>
        Private myHasCustomRowOrderChanged As Boolean

        ''' <summary>
        ''' Holds information about current change in #ModelView.
        ''' Important part is #geometryChanged and #changedPropertyNames.
        ''' </summary>
        Private myModelViewChange As ModelViewChangeEventArgs

        ''' <summary>
        ''' Represents <see cref="ModelView">ModelView</see> custom rule color definition.
        ''' </summary>
        Private _customRuleColorDefinition As Integer

        ''' <summary>
        ''' Represents disposed state
        ''' </summary>
        Private disposedValue As Boolean

#End Region

#Region "events"

#Region "model connection change events"

        ''' <summary>
        ''' Occurs before connection to new model
        ''' </summary>
        Public Event BeforeConnectToDifferentModel As BeforeConnectToDifferentModelEventHandler

        ''' <summary>
        ''' Occurs when connected to  new model
        ''' </summary>
        Public Event ConnectedToDifferentModel As ConnectedToDifferentModelEventHandler

#End Region

#Region "model reload change events"

        ''' <summary>
        ''' Occurs before model is loaded into ModelView (reload event)
        ''' </summary>
        Public Event BeforeModelReload As BeforeModelReloadEventHandler

        ''' <summary>
        ''' Occurs after model has been loaded into ModelView (reload event)
        ''' </summary>
        Public Event ModelReloaded As ModelReloadedEventHandler

#End Region

#Region "settings change events"

        ''' <summary>
        ''' Occurs before settings is changed
        ''' </summary>
        Public Event BeforeConfigurationChange As BeforeConfigurationChangeEventHandler

        ''' <summary>
        ''' Occurs after settings has changed
        ''' </summary>
        Public Event ConfigurationChanged As ConfigurationChangedEventHandler

#End Region

#Region "model view layout change events"

        ''' <summary>
        ''' Indicating than any change is done in model view 
        ''' This event is raised for all TabularView changes !!
        ''' </summary>
        Public Event ModelViewChanged As ModelViewChangedEventHandler

#End Region

#Region "reference geometry change events"

        ''' <summary>
        ''' Occur when reference geometry of model view items is changed 
        ''' </summary>
        Public Event ReferenceGeometryChanged As ReferenceGeometryChangedEventHandler

#End Region

#Region "table view change events"

        ''' <summary>
        ''' Occurs when a new table view is added into layout
        ''' </summary>
        Public Event TableViewAdded As TableViewAddedEventHandler

        ''' <summary>
        ''' Occurs when a table view is removed from layout
        ''' </summary>
        Public Event TableViewRemoved As TableViewRemovedEventHandler

#End Region

#Region "classification change events"

        ''' <summary>
        ''' Occurs when a new table classification value is added or removed to ModelView
        ''' </summary>
        Public Event TableClassificationAdded As TableClassificationAddedEventHandler

        ''' <summary>
        ''' Occurs when a  table classification value is removed from ModelView
        ''' </summary>
        Public Event TableClassificationRemoved As TableClassificationRemovedEventHandler

        ''' <summary>
        ''' Occurs when default column of table's classification is changed
        ''' </summary>
        Public Event TableDefaultColumnChanged As TableDefaultColumnChangedEventHandler

        ''' <summary>
        ''' Occurs when a new column classification is added
        ''' </summary>
        Public Event RowClassificationAdded As RowClassificationAddedEventHandler

        ''' <summary>
        ''' Occurs when a column classification is removed
        ''' </summary>
        ''' <param name="sender">rowView that owns classification</param>
        Public Event RowClassificationRemoved As RowClassificationRemovedEventHandler

        ''' <summary>
        ''' Occurs when a new row classification is added
        ''' </summary>
        Public Event ColumnClassificationAdded As ColumnClassificationAddedEventHandler

        ''' <summary>
        ''' Occurs when a row classification is removed
        ''' </summary>
        ''' <param name="sender">ColumnView that owns row classification</param>
        Public Event ColumnClassificationRemoved As ColumnClassificationRemovedEventHandler


#End Region

#Region "column change events"

        ''' <summary>
        ''' Occurs when a column, is beeing added (added to view).
        ''' </summary>
        Public Event ColumnViewAdded As ColumnViewAddedEventHandler

        ''' <summary>
        ''' Occurs when a column is beeing removed (removed from view).
        ''' </summary>
        Public Event ColumnViewRemoved As ColumnViewRemovedEventHandler

        ''' <summary>
        ''' Occurs when a column is gonna be converted to <see cref="RowGroup">group</see>.
        ''' </summary>
        Public Event ColumnViewConverted As ColumnViewConvertedEventHandler

#End Region

#Region "row group change events"

        Public Event RowViewRemoved As RowViewRemovedEventHandler

        Public Event RowViewAdded As RowViewAddedEventHandler

        Public Event RowViewAppearance3DOverrideChanged As RowViewAppearance3DOverrideChangedEventHandler

        Public Event RowViewAppearance2DOverrideChanged As RowViewAppearance2DOverrideChangedEventHandler

        Public Event RowViewGroupNameChanged As RowViewGroupNameChangedEventHandler

        Public Event RowViewGroupClassificationChanged As RowViewGroupClassificationChangedEventHandler

        Public Event RowViewGroupPropertyValueChanged As RowViewGroupPropertyValueChangedEventHandler

        Public Event RowViewGroupRuleChanged As RowViewGroupRuleChangedEventHandler

        ''' <summary>
        ''' Occurs when a new group is added.
        ''' </summary>
        Public Event RowViewGroupAdded As RowViewGroupAddedEventHandler

        ''' <summary>
        ''' Occurs when a group is being removed.
        ''' </summary>
        Public Event RowViewGroupRemoved As RowViewGroupRemovedEventHandler

        ''' <summary>
        ''' Occurs when parent group is removed with all subgroups
        ''' </summary>
        Public Event RowViewGroupsCleared As RowViewGroupsClearedEventHandler

        ''' <summary>
        ''' Occurs when group is filtered in or filtered out
        ''' </summary>
        Public Event RowViewGroupFilteredInStatusChanged As RowViewGroupFilteredInStatusChangedEventHandler

        ''' <summary>
        ''' Occurs when group is cleared 
        ''' </summary>
        Public Event RowViewGroupFilteredInCleared As RowViewGroupFilteredInClearedEventHandler

        Public Event RowViewGroupRowsChanged As RowViewGroupRowsChangedEventHandler

        Public Event RowViewGroupCollectRowsFromChildGroupsChanged As RowViewGroupCollectRowsFromChildGroupsChangedEventHandler

#End Region

#Region "cell events"

        Public Event CellValueChanged As CellValueChangedEventHandler
#End Region

#Region "dispose events"

        ''' <summary>
        ''' Occurs when model view is disposed
        ''' </summary>
        Public Event Disposed As DisposedEventHandler

#End Region

#End Region

#Region "constructors"

        ''' <summary>
        ''' Protected because the class is MustInherit. Nothing is set up here: metadata, settings
        ''' and the instance id are filled in lazily on first read.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

#Region "properties"


        Public MustOverride ReadOnly Property DefaultDragSolver As DragSolver
        ''' <summary>
        ''' Gets or sets #ModelView identificator
        ''' </summary>
        ''' <remarks>
        ''' This is 2nd level id
        ''' </remarks>
        Public ReadOnly Property TypeGuid As Guid
            Get
                ' Reads Guid.Empty until SetTypeGuid has been given a non-empty value. Unlike
                ' Model, this getter does not call CheckDisposed.
                Return myTypeGuid
            End Get
        End Property

        ''' <summary>
        ''' The type id can be set only once: a call is ignored when an id is already stored.
        ''' Passing Guid.Empty leaves it unset, so a later call can still set it.
        ''' </summary>
        Friend Sub SetTypeGuid(ByVal typeGuid As Guid)
            If Me.myTypeGuid.Equals(Guid.Empty) Then
                Me.myTypeGuid = typeGuid
            End If
        End Sub


        ''' <summary>
        ''' Overwrites any stored id without a check. Passing Guid.Empty clears it, and the next
        ''' read of InstanceGuid then creates a new random id.
        ''' </summary>
        Friend Sub SetInstanceGuid(ByVal instanceGuid As Guid)
            Me.myInstanceGuid = instanceGuid
        End Sub

        Public ReadOnly Property InstanceGuid As Guid
            Get
                ' The instance id is created lazily on first read, so the getter changes state.
                ' Once created, the same value is returned until SetInstanceGuid replaces it.
                If Me.myInstanceGuid.Equals(Guid.Empty) Then
                    myInstanceGuid = Guid.NewGuid()
                End If

                Return myInstanceGuid
            End Get
        End Property


        ''' <summary>
        ''' Gets <see cref="Model">data model</see> related to #ModelView
        ''' </summary>
        Public ReadOnly Property Model As Model
            Get
                CheckDisposed()
                Return Me._model
            End Get
        End Property

        ''' <summary>
        ''' Gets #ModelView model key
        ''' </summary>
        ''' <remarks>
        ''' Used for model referencing/identification
        ''' </remarks>
        Public ReadOnly Property ModelKey As ModelKey
            Get
                ' A new ModelKey is built from the stored integer on each call. It is not read
                ' from the connected model, so it can still be read when no model is connected.
                Return New ModelKey(myModelKey)
            End Get
        End Property

        ''' <summary>
        ''' <see cref="Cube"/>
        ''' </summary>
        Public ReadOnly Property Cube As Cube
            Get
                CheckDisposed()
                ' Returns Nothing when no model is connected instead of failing, so callers must
                ' test the result.
                Return If(Me._model Is Nothing OrElse Me._model.Cube Is Nothing, Nothing, Me._model.Cube)
            End Get
        End Property

        ''' <summary>
        ''' Represents <see cref="Metadata">ModelView</see> metadata value.
        ''' </summary>
        Public ReadOnly Property Metadata As MetadataCollection
            Get
                CheckDisposed()
                ' Created on first read, so the getter does not return Nothing.
                ' SetMetadata(Nothing) only resets it to a fresh empty collection on the next
                ' read.
                If Me.myMetadata Is Nothing Then
                    Me.myMetadata = New MetadataCollection()
                End If

                Return Me.myMetadata
            End Get
        End Property

        ''' <summary>
        ''' Replaces the collection as it is given, without a disposed check and without raising any
        ''' event.
        ''' </summary>
        Friend Sub SetMetadata(ByVal metadata As MetadataCollection)
            Me.myMetadata = metadata
        End Sub


        ''' <summary>
        ''' Represents <see cref="ModelView">ModelView</see> configuration settings.
        ''' </summary>
        Public ReadOnly Property Settings As ModelViewSettings
            Get
                CheckDisposed()
                ' Same lazy creation as Metadata: after SetSettings(Nothing), the next read yields
                ' a new default ModelViewSettings.
                If Me.mySettings Is Nothing Then
                    Me.mySettings = New ModelViewSettings()
                End If

                Return Me.mySettings
            End Get
        End Property

        ''' <summary>
        ''' Raises neither BeforeConfigurationChange nor ConfigurationChanged. Listeners are not
        ''' told when settings are replaced through this method.
        ''' </summary>
        Friend Sub SetSettings(ByVal settings As ModelViewSettings)
            Me.mySettings = settings
        End Sub

#End Region


#Region "methods"

#Region "model connection"

        ''' <summary>
        ''' Connect #ModelView to given <see cref="Model">Model</see>
        ''' </summary>
        Public Sub ConnectToModel(ByVal model As Model)
            ' Stays False unless a model was already connected and its key differs from the new
            ' one.
            Dim connectionChanged As Boolean

            CheckDisposed()

            ' A null model is rejected before any state changes or events, so the current
            ' connection is left as it was.
            If model Is Nothing Then
                Throw New ArgumentException("Model view has not model connected. Model connect is not allowed. Please use constructor.", "[ModelView.ConnectToModel]")
            End If

            If Me._model IsNot Nothing Then
                ' Models are compared by ModelKey, not by instance. A different Model object with
                ' the same key counts as the same connection, and no connection events are raised.
                connectionChanged = Not Me._model.Key.Value = model.Key.Value
            Else
                ' When no model was connected before, this counts as no change. No connection
                ' events are raised and the view is not added to the model's ModelViews here.
                connectionChanged = False
            End If

            If connectionChanged Then
                ' Raised before anything is detached, while _model still refers to the previous
                ' model. Handlers can read the old connection here.
                RaiseEvent BeforeConnectToDifferentModel(Me, New EventArgs)
                If Me._model IsNot Nothing Then
                    ' Removed from the previous model's ModelViews before being added to the new
                    ' one. This keeps the view from being listed by both models through this
                    ' method.
                    Me._model.ModelViews.Remove(Me)
                End If
                model.ModelViews.Add(Me)
            End If

            ' Runs on every call, whether or not the model key changed. Calling with the already
            ' connected model still re-imports its data.
            Me.LoadModel(model)

            ' Raised only after LoadModel has finished, so listeners see the imported state.
            ' If the import throws, this event is not raised, although
            ' BeforeConnectToDifferentModel already was and the ModelViews lists were already
            ' changed.
            If connectionChanged Then RaiseEvent ConnectedToDifferentModel(Me, New EventArgs)
        End Sub

#End Region


#End Region


    End Class

End Namespace
