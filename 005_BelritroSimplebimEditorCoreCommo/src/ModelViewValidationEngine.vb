Imports System.Collections.ObjectModel
Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.CommonProperties
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.IfcEntities
Imports Belritro.Simplebim.Editor.Core.CoreUi.View

Partial Public Class ModelViewValidationEngine
#Region "Static Members"

    ''' <summary>
    ''' Stores instances for individual DataCube's.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _modelViews As Dictionary(Of Guid, ModelViewValidationEngine)

    ''' <summary>
    ''' Gets the foreground color for all passed states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ForeColorPassed As Color
        Get
            Return Color.DarkGreen
        End Get
    End Property

    ''' <summary>
    ''' Gets the foreground color for all warning states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ForeColorWarning As Color
        Get
            Return Color.Black
        End Get
    End Property

    ''' <summary>
    ''' Gets the foreground color for all failed states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ForeColorFailed As Color
        Get
            Return Color.DarkRed
        End Get
    End Property

    ''' <summary>
    ''' Gets the image used for all passed states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Obsolete()>
    Public Shared ReadOnly Property ImagePassed16 As Image
        Get
            Return Bitmap16.ValidationPassed
        End Get
    End Property

    ''' <summary>
    ''' Gets the image used for all failed states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Obsolete()>
    Public Shared ReadOnly Property ImageFailed16 As Image
        Get
            Return Bitmap16.ValidationFailed
        End Get
    End Property

    ''' <summary>
    ''' Gets the image used for all warning states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Obsolete()>
    Public Shared ReadOnly Property ImageWarning16 As Image
        Get
            Return Bitmap16.ValidationWarning
        End Get
    End Property

    ''' <summary>
    ''' Gets the image used for all not validated states.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Obsolete()>
    Public Shared ReadOnly Property ImageNotValidated As Image
        Get
            Return Bitmap16.ValidationNotValidated
        End Get
    End Property

    ''' <summary>
    ''' Stores disable flag. Initially set on <c>False</c>.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _isOff As Boolean

    ''' <summary>
    ''' This property is used to temporary turn off 
    ''' validation (use, when some operations should not by validated).
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared Property IsOn As Boolean
        Get
            ' The flag is stored inverted so that the default False of _isOff means validation
            ' is on. It is Shared, so it switches all engines at once.
            Return Not _isOff
        End Get
        Set(ByVal value As Boolean)
            _isOff = Not value
        End Set
    End Property

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Gets or sets the ModelView currently validated.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _modelView As DataModelView.ModelView

    ''' <summary>
    ''' Gets or sets the enginge used to determine
    ''' the ModelView inclusion status.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _ieEngine As IncludeExcludeEngine

    ''' <summary>
    ''' Gets or sets the classification that could (must not 
    ''' necessarily) contain the required properties. 
    ''' </summary>
    ''' <remarks></remarks>
    Private _requiredClassification As ClassificationBase

    ''' <summary>
    ''' Gets or sets the classification that must be always
    ''' empty (except table <c>a_ModelView_Informace_ModelView</c>)
    ''' </summary>
    ''' <remarks></remarks>
    Private _mustBeEmptyClassification As ClassificationBase

    ''' <summary>
    ''' Stores the value defining how the requirement for 
    ''' includded v_Aggregate tables.
    ''' </summary>
    ''' <remarks></remarks>
    Private _includedNotRequiredProperties As ValidationStatus

    ''' <summary>
    ''' Stores application runtime configuration.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _applicationRuntimeConfiguration As ModuleConfiguration
    ''' <summary>
    ''' Called by CreateEngine once per view: takes the view's include/exclude engine, the required and
    ''' must-be-empty classifications and the application runtime configuration.
    ''' </summary>
    Private Sub New(modelView As DataModelView.ModelView)
        _modelView = modelView
        _ieEngine = IncludeExcludeEngine.CreateEngine(modelView)
        _requiredClassification = Libraries.DC.Classifications.GetClassification(Libraries.DC.Classifications.KEY_REQUIRED, modelView.Cube)
        _mustBeEmptyClassification = Libraries.DC.Classifications.GetClassification(Libraries.DC.Classifications.KEY_MUST_BE_EMPTY, modelView.Cube)
        _applicationRuntimeConfiguration = Broker.ApplicationRuntimeConfigurations
        ResolveApplicationRuntimeConfiguration()
        RecreateCollections()
    End Sub

    ''' <summary>
    ''' Resolves application runtime configuration.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ResolveApplicationRuntimeConfiguration()
        '-------------------------------------------------ApplicationRuntimeConfiguration
        Dim str_Value As String = String.Empty
        Dim i_Result As Integer = 0
        '-----------------------------------------ValidationSettingsOfV_AggregateTables
        _includedNotRequiredProperties = ValidationStatus.Warning
        If Broker.ApplicationRuntimeConfigurations.TryGetValue(ConfigKeys.I_ValidationSettingsOfV_AggregateTables, str_Value) Then
            ' The lowered configuration value is compared with each lowered enum member name.
            Select Case str_Value.ToLower()
                Case AggregationTableValidationppcsEnum.hide.ToString().ToLower()
                    _includedNotRequiredProperties = ValidationStatus.NotValidated
                Case AggregationTableValidationppcsEnum.showButDontValidate.ToString().ToLower()
                    _includedNotRequiredProperties = ValidationStatus.Warning
                Case AggregationTableValidationppcsEnum.showAndValidate.ToString().ToLower()
                    _includedNotRequiredProperties = ValidationStatus.Failed
                Case AggregationTableValidationppcsEnum.showAsPassed.ToString().ToLower()
                    _includedNotRequiredProperties = ValidationStatus.Passed
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stores the instance of TableViewValidationResult for each TableView.
    ''' </summary>
    ''' <remarks></remarks>
    Private _tableResults As Dictionary(Of Int32, TableViewValidationResult)

    ''' <summary>
    ''' Stores the instance of GroupValidationResult for each TableView.
    ''' </summary>
    ''' <remarks></remarks>
    Private _groupResults As Dictionary(Of Int32, GroupValidationResult)

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets the current ModelView.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ModelView As DataModelView.ModelView
        Get
            Return _modelView
        End Get
    End Property

    ''' <summary>
    ''' Gets value indicating, whether the <see cref="P:RequiredClassification"/> has defined 
    ''' some required property rules.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property HasRequiredClassification As Boolean
        Get
            ' This only tests that a classification is set, not that any table or column uses
            ' it.
            Return RequiredClassification IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the classification with properties that define some
    ''' information about current table.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property RequiredClassification As ClassificationBase
        Get
            Return _requiredClassification
        End Get
    End Property

    ''' <summary>
    ''' Gets the classification which cannot contain any information 
    ''' about table.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property MustBeEmptyClassification As ClassificationBase
        Get
            Return _mustBeEmptyClassification
        End Get
    End Property

    ''' <summary>
    ''' Gets value indicating, whether there are some
    ''' validation rules, that could be checked on the
    ''' context of the model view.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property HasValidationRules As Boolean
        Get
            ' When validation is switched off globally, every engine reports no rules, so all
            ' getters return uncached, non-validating results.
            If Not IsOn Then Return False
            '-----------------------------------------------
            Dim _findEmpty As Boolean = False
            Dim _hasEmpty As Boolean = False
            '-----------------------------------------------
            'PAG-DEV-123
            If HasRequiredClassification Then
                If ModelView.TableClassifications.HasClassifiedTables(RequiredClassification, False) Then
                    _findEmpty = True
                ElseIf ModelView.HasClassifiedColumns(RequiredClassification.Key) Then
                    _findEmpty = True
                End If
            End If

            If Not _findEmpty Then
                ' This is reached only when no classified table or column was found. The
                ' values table is then read anew on each evaluation of this property, because
                ' nothing here is cached.
                If (New ValuesTableWrapper(ModelView.Model)).Table.Rows.Count > 0 Then
                    _hasEmpty = True
                End If
            End If


            ' This is equivalent to _findEmpty OrElse _hasEmpty.
            Return If(_findEmpty, True, _hasEmpty)

        End Get
    End Property

#End Region

#Region "Table View Validation"

    ''' <summary>
    ''' Gets the validation results for table views.
    ''' </summary>
    ''' <remarks></remarks>
    Private Property TableResults As Dictionary(Of Int32, TableViewValidationResult)
        Get
            Return _tableResults
        End Get
        Set(value As Dictionary(Of Int32, TableViewValidationResult))
            _tableResults = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the validation results for groups.
    ''' </summary>
    ''' <remarks></remarks>
    Private Property GroupResults As Dictionary(Of Int32, GroupValidationResult)
        Get
            Return _groupResults
        End Get
        Set(value As Dictionary(Of Int32, GroupValidationResult))
            _groupResults = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the validation result for one table view.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableViewValidationResult(ByVal item As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.TableView) As TableViewValidationResult
        Dim _result As TableViewValidationResult = Nothing
        '-----------------------------------------------
        If Not HasValidationRules Then
            ' With no rules, a fresh non-validating result is returned on every call and never
            ' cached, so a later reset finds nothing to remove.
            _result = New TableViewValidationResult(Me, item, False)
        Else
            ' Results are cached per table key. TableResults is Nothing after
            ' ReleaseCollections, so this path needs RecreateCollections to have run since.
            If Not TableResults.TryGetValue(item.Key.Value, _result) Then
                _result = New TableViewValidationResult(Me, item, True)
                TableResults.Add(item.Key.Value, _result)
            End If
        End If
        '-----------------------------------------------
        Return _result
    End Function

    ''' <summary>
    ''' Resets the validation results for one table view.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns><c>True</c>, if result successfully resetted.</returns>
    ''' <remarks></remarks>
    Private Function ResetTableViewValidation(ByVal item As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.TableView) As Boolean
        Dim _result As TableViewValidationResult = Nothing
        '-----------------------------------------------
        If TableResults.TryGetValue(item.Key.Value, _result) Then
            ' The entry is removed before disposal, so the next GetTableViewValidationResult
            ' builds a new result instead of returning a disposed one.
            TableResults.Remove(item.Key.Value)
            _result.SetDisposed()
            '-----------------------------------------------
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Properties Validation"

    ''' <summary>
    ''' Gets the validation result for one property column.
    ''' </summary>
    ''' <param name="item">Identifies the property column.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableViewColumnValidationResult(ByVal item As ColumnView) As TableViewColumnValidationResult
        ' Asking for a column result creates and caches the whole table result as a side
        ' effect when rules exist.
        Return GetTableViewValidationResult(item.Table).GetColumnViewValidationResult(item)
    End Function

#End Region

#Region "Groups Validation"

    ''' <summary>
    ''' Gets the validation result for one group.
    ''' </summary>
    ''' <param name="item">Identifies the group.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGroupValidationResult(ByVal item As RowViewGroup) As GroupValidationResult
        Dim _result As GroupValidationResult = Nothing
        '-----------------------------------------------
        If Not HasValidationRules Then
            _result = New GroupValidationResult(Me, item, False)
        Else
            ' Results are cached per group key with the same lifetime rules as table results.
            ' A disposed entry is replaced only after a reset removes it.
            If Not GroupResults.TryGetValue(item.Key.Value, _result) Then
                _result = New GroupValidationResult(Me, item, True)
                GroupResults.Add(item.Key.Value, _result)
            End If
        End If
        '-----------------------------------------------
        Return _result
    End Function

    ''' <summary>
    ''' Gets the validation result for one group column value.
    ''' </summary>
    ''' <param name="groupDef">Identifies one group.</param>
    ''' <param name="groupCol">Identifies one column.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGroupColumnValidationResult(ByVal groupDef As RowViewGroup, ByVal groupCol As RowViewGroupColumn) As GroupColumnValidationResult
        ' This creates and caches the group result if needed, then delegates the per-column
        ' lookup to it.
        Dim _groupValidation As GroupValidationResult = GetGroupValidationResult(groupDef)
        '-----------------------------------------------
        'PAG-DEV-428
        Return _groupValidation.GetGroupColumnValidationResult(groupCol)
    End Function

    ''' <summary>
    ''' Resets the validation results for one group.
    ''' </summary>
    ''' <param name="item">Identifies the group to be resetted.</param>
    ''' <returns><c>True</c>, if result successfully resetted.</returns>
    ''' <remarks></remarks>
    Private Function ResetGroupValidation(ByVal item As RowViewGroup) As Boolean
        Dim _result As GroupValidationResult = Nothing
        '-----------------------------------------------
        'PAG-DEV-114
        If Not GroupResults.TryGetValue(item.Key.Value, _result) Then
            Return False
        Else
            Return ResetGroupValidation(_result)
        End If
    End Function

    ''' <summary>
    ''' Resets the validation results for one table view.
    ''' </summary>
    ''' <param name="item">Identifies the group result.</param>
    ''' <returns><c>True</c>, if result successfully resetted.</returns>
    ''' <remarks></remarks>
    Private Function ResetGroupValidation(ByVal item As GroupValidationResult) As Boolean
        ' This always returns True, even when the key was not cached, so callers always raise
        ' the change event. Group must not be Nothing, because its key is read here.
        GroupResults.Remove(item.Group.Key.Value)
        item.SetDisposed()
        '-----------------------------------------------
        Return True
    End Function

#End Region

#Region "Events"

    Public Event TableViewValidationResultChanged(ByVal sender As ModelViewValidationEngine, ByVal e As TableViewValidationResultChangedEventArgs)
    Public Event GroupViewValidationResultChanged(ByVal sender As ModelViewValidationEngine, ByVal e As GroupValidationResultChangedEventArgs)
    Public Event ValidationResultsLoaded(ByVal sender As ModelViewValidationEngine, ByVal e As ValidationResultsLoadedEventArgs)

    ''' <summary>
    ''' Occurs when the model changes (including the table available 
    ''' changed as a consecution of changed include/exclude table status).
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event ModelViewChanged(ByVal sender As ModelViewValidationEngine, ByVal e As ModelViewChangeEventArgs)

    ''' <summary>
    ''' Occurs when the Model view reloads.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Event ModelViewReloaded(ByVal sender As ModelViewValidationEngine, ByVal e As ModelViewReloadEventArgs)

    ''' <summary>
    ''' Occurs when the ModelView is disposed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _modelView_Disposed(ByVal sender As DataModelView.ModelView, ByVal e As EventArgs) Handles _modelView.Disposed
        ' ReleaseEngine must run before SetDisposed. SetDisposed sets _modelView to Nothing,
        ' and ReleaseEngine reads InstanceGuid from its argument, so the reverse order would
        ' pass Nothing and throw. ReleaseEngine already disposes this engine, so the following
        ' SetDisposed call returns at its guard.
        ModelViewValidationEngine.ReleaseEngine(_modelView)
        SetDisposed()
    End Sub

#End Region

#Region "Create Remove Engines"

    ''' <summary>
    ''' Creates a new instance of ValidationEngine for specified ModelView.
    ''' </summary>
    ''' <param name="modelView">A model view to be validated.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateEngine(ByVal modelView As DataModelView.ModelView) As ModelViewValidationEngine
        ' The registry is created lazily. ReleaseEngine and PurgeEngines use _modelViews
        ' without this check, so they need CreateEngine to have run at least once.
        If _modelViews Is Nothing Then
            _modelViews = New Dictionary(Of Guid, ModelViewValidationEngine)
        End If
        '-----------------------------------------------
        If Not _modelViews.ContainsKey(modelView.InstanceGuid) Then
            _modelViews.Add(modelView.InstanceGuid, New ModelViewValidationEngine(modelView))
        End If
        '-----------------------------------------------
        Return _modelViews.Item(modelView.InstanceGuid)
    End Function

    ''' <summary>
    ''' Releases the engine from the memory and from internal collection.
    ''' </summary>
    ''' <param name="modelView">A target model view.</param>
    ''' <returns>Returns a value indicating, whether engine expexting the ModelView was found
    ''' and can be released from memory.</returns>
    ''' <remarks></remarks>
    Public Shared Function ReleaseEngine(ByVal modelView As DataModelView.ModelView) As Boolean
        Dim _engine As ModelViewValidationEngine = Nothing
        '-----------------------------------------------
        If _modelViews.TryGetValue(modelView.InstanceGuid, _engine) Then
            ' The engine is disposed before it is removed. The return value reports whether
            ' the key was still registered.
            _engine.SetDisposed()
            '-----------------------------------------------
            Return _modelViews.Remove(modelView.InstanceGuid)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Remove all disposed engines from collection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub PurgeEngines()
        ' Keys are gathered first, because removing from the dictionary inside the For Each
        ' would throw.
        Dim _dead As New List(Of Guid)
        '-----------------------------------------------
        For Each item In _modelViews
            ' Purged engines are only removed here and are not disposed by this method.
            If item.Value._modelView.IsDisposed Then
                _dead.Add(item.Key)
            End If
        Next
        '-----------------------------------------------
        For Each guid In _dead
            _modelViews.Remove(guid)
        Next
    End Sub

#End Region

#Region "Common"

    ''' <summary>
    ''' Initializes <see cref="P:TableResults"/> and <see cref="P:GroupResults"/> collections.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RecreateCollections()
        ' Old results are disposed before the dictionaries are replaced, so outstanding
        ' references to them see the disposed state.
        ReleaseCollections()
        TableResults = New Dictionary(Of Integer, TableViewValidationResult)
        GroupResults = New Dictionary(Of Integer, GroupValidationResult)
    End Sub

    ''' <summary>
    ''' Disposes current validation result instances
    ''' and removes references to their containing 
    ''' collections.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReleaseCollections()
        ' The Nothing checks let this run after an earlier release, for example a rebuild
        ' following disposal.
        If TableResults IsNot Nothing Then
            For Each item In TableResults
                item.Value.SetDisposed()
            Next
            TableResults = Nothing
        End If
        '-----------------------------------------------
        If GroupResults IsNot Nothing Then
            For Each item In GroupResults
                item.Value.SetDisposed()
            Next
            GroupResults = Nothing
        End If
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Gets the engine used to determine the ModelView inclusion status.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property IncludeExclude As IncludeExcludeEngine
        Get
            Return _ieEngine
        End Get
    End Property

    ''' <summary>
    ''' Handles updating the collections in case of 
    ''' complete model refresh.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _ieEngine_IncludeExcludeLoaded(sender As IncludeExcludeEngine, e As IncludeExcludeLoadedInternalEventArgs) Handles _ieEngine.IncludeExcludeLoadedInternal
        '-----------------------------------------------
        'include into validation is not needed to 
        'raise an event
        'PAG-DEV-1
        'Changes at ModelViewManager.ReloadModelView
        'Due to an event ModelViewReloaded which is being captured by ValidationDispatcher so RecreateCollections() there is no need to invoke at here
        If Not HasValidationRules Then Exit Sub
        '-----------------------------------------------
        RecreateCollections()
        ' The reload guid is passed through so listeners can match this event to the reload
        ' that caused it.
        RaiseEvent ValidationResultsLoaded(Me, New ValidationResultsLoadedEventArgs(e.ModelViewReloadGuid))
    End Sub

    ''' <summary>
    ''' Handles updating the collections in case of 
    ''' row view groups inclusion change.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _ieEngine_RowViewIncludeStatusChangedInternal(ByVal sender As IncludeExcludeEngine, ByVal e As RowViewIncludeStatusChangedEventArgs) Handles _ieEngine.RowViewIncludeStatusChangedInternal
        '-----------------------------------------------
        'include into validation is not needed to 
        'skip updating collection
        'PAG-DEV-15
        If Not HasValidationRules Then Exit Sub
        '-----------------------------------------------
        'reset table views validation
        For Each tableView In e.AffectedTables
            ' The event is raised only when a cached result existed and was removed. Tables
            ' that were never queried raise nothing.
            If ResetTableViewValidation(tableView) Then
                RaiseEvent TableViewValidationResultChanged(Me, New TableViewValidationResultChangedEventArgs(tableView))
            End If
        Next
        '-----------------------------------------------
        Dim _affectedRowgGroups As New List(Of GroupValidationResult)
        '-----------------------------------------------
        For Each itmResult In GroupResults
            Dim _tmpRows As RowViewReadOnlyCollection = itmResult.Value.Group.FilteredInRows
            Dim _hasVisibleRows As Boolean = False
            '-----------------------------------------------
            For Each row In e.RowViews
                ' A group counts as affected if at least one row whose inclusion changed is
                ' among its filtered-in rows. The search stops at the first match.
                If _tmpRows.Contains(row) Then
                    _hasVisibleRows = True
                    Exit For
                End If
            Next
            '-----------------------------------------------
            If _hasVisibleRows Then
                _affectedRowgGroups.Add(itmResult.Value)
            End If
        Next
        '-----------------------------------------------
        Dim _tmpGroupDef As RowViewGroup
        '-----------------------------------------------
        For Each item In _affectedRowgGroups
            ' The group is captured before the reset, because the reset disposes the result.
            ' The event carries the group, not the result.
            _tmpGroupDef = item.Group
            If ResetGroupValidation(item) Then
                RaiseEvent GroupViewValidationResultChanged(Me, New GroupValidationResultChangedEventArgs(_tmpGroupDef))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles updating the collections in case of 
    ''' property column inclusion change.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _ieEngine_ColumnViewIncludeStatusChangedInternal(ByVal sender As IncludeExcludeEngine, ByVal e As ColumnViewIncludeStatusChangedEventArgs) Handles _ieEngine.ColumnViewIncludeStatusChangedInternal
        '-----------------------------------------------
        If Not HasValidationRules Then Exit Sub
        '-----------------------------------------------
        For Each tableView In e.AffectedTables
            If ResetTableViewValidation(tableView) Then
                RaiseEvent TableViewValidationResultChanged(Me, New TableViewValidationResultChangedEventArgs(tableView))
            End If
        Next
    End Sub

    Private Sub _ieEngine_ModelViewChanged(sender As IncludeExcludeEngine, e As ModelViewChangeEventArgs) Handles _ieEngine.ModelViewChanged
        ' When validation is off, all cache invalidation is skipped, but ModelViewChanged is
        ' still forwarded to listeners.
        Dim _affectedTable As TableView = Nothing
        Dim _affectedRow As RowView = Nothing
        Dim _affectedRowGroup As RowViewGroup = Nothing
        '-----------------------------------------------
        If Not IsOn Then GoTo RaiseEvents
        '-----------------------------------------------
        Dim _affectedTables As New HashSet(Of TableView)
        Dim _affectedRows As New HashSet(Of RowView)
        '------------------------------------------------------------------------
        Dim _affectedRowGroups As New HashSet(Of RowViewGroup)
        Dim _affectedGroupKeys As New HashSet(Of Integer)
        '-----------------------------------------------
        For Each event_ In e.ModelViewChangeEvents

            If TypeOf (event_) Is DataModelView.CellValueChangeEventArgs Then
                'PAG-DEV-512
                With CType(event_, DataModelView.CellValueChangeEventArgs)

                    'Caution!
                    'from now following condition checks both table, that contains required 
                    'or forbidden properties, so MaterialChanged should be altready resetted
                    'PAG-DEV-367
                    'PAG-DEV-512
                    'due to performance issue - above objection is now not valid
                    If Not ModelView.FilteredInTables.TryGetTable(.TableKey, _affectedTable) Then Continue For
                    '------------------------------------------------------------------------
                    'due to performance issue - MaterialChanged must be always resetted
                    If Not _affectedTables.Contains(_affectedTable) Then
                        _affectedTables.Add(_affectedTable)
                    End If
                    ' Only rows still filtered in are recorded. They are used later to find
                    ' which cached groups contain a changed row.
                    If _affectedTable.FilteredInRows.TryGetRow(.RowKey, _affectedRow) Then
                        If Not _affectedRows.Contains(_affectedRow) Then
                            _affectedRows.Add(_affectedRow)
                        End If
                    End If

                End With

            ElseIf TypeOf (event_) Is ColumnViewConvertedEventArgs Then

                ' A converted column can change which columns are required, so the whole table
                ' result is invalidated.
                _affectedTables.Add(CType(event_, ColumnViewConvertedEventArgs).Column.Table)

            ElseIf TypeOf (event_) Is RowViewGroupRowsChangedEventArgs Then

                _affectedRowGroup = CType(event_, RowViewGroupRowsChangedEventArgs).Group
                '-----------------------------------------------
                If _affectedRowGroup.IsDisposed Then
                    Continue For
                Else
                    'PAG-DEV-367
                    'when deleting group, both RowViewGroupRowsChanged and 
                    'RowViewGroupRemoved event has been fired. It's possible
                    'that the group is already disposed in some times. In this case
                    'continues loop
                End If
                '-----------------------------------------------
                If Not _affectedRowGroups.Contains(_affectedRowGroup) Then
                    _affectedRowGroups.Add(_affectedRowGroup)
                End If

            ElseIf TypeOf (event_) Is RowViewGroupRemovedEventArgs Then

                '-------------------------------------------------------------------
                'PAG-DEV-330
                'it's not needed to call re-validation for removed rows groups
                _affectedGroupKeys.Add(CType(event_, RowViewGroupRemovedEventArgs).Key.Value)

            End If

        Next
        '------------------------------------------------------------------------
        'PAG-DEV-367
        For Each igr In GroupResults
            With igr.Value

                ' A result can already be disposed here when a group deletion raised both
                ' RowsChanged and Removed events.
                If igr.Value.IsDisposed Then
                    Continue For
                Else
                    'PAG-DEV-367
                    'when deleting group, both RowViewGroupRowsChanged and 
                    'RowViewGroupRemoved event has been fired. It's possible
                    'that the GroupValidationResult is already disposed in some 
                    'times.
                    '------------------------------------------------------------
                End If

                _affectedRowGroup = igr.Value.Group
                'the same issue (as above) may happen at at RowViewGroup object - just validate
                'this object state before calling re-validate
                If _affectedRowGroup.IsDisposed OrElse _affectedRowGroup.ModelGroup.IsDisposed Then

                    If Not _affectedGroupKeys.Contains(igr.Key) Then
                        _affectedGroupKeys.Add(igr.Key)
                    End If

                Else

                    ' A cached group that was not named directly is reset only if one of the
                    ' changed, still filtered-in rows belongs to it.
                    If Not _affectedRowGroups.Contains(_affectedRowGroup) Then

                        With _affectedRowGroup.FilteredInRows
                            For Each row In _affectedRows
                                If .Contains(row) Then
                                    'row view affects group validation result
                                    _affectedRowGroups.Add(_affectedRowGroup)
                                    Exit For
                                End If
                            Next
                        End With

                    End If

                End If

            End With
        Next
        '------------------------------------------------------------------------
        For Each itmTable In _affectedTables
            If ResetTableViewValidation(itmTable) Then
                RaiseEvent TableViewValidationResultChanged(Me, New TableViewValidationResultChangedEventArgs(itmTable))
            End If
        Next
        '------------------------------------------------------------------------
        For Each igd In _affectedRowGroups
            ' This overload looks the group up by key, so a group that only came from a
            ' RowViewGroupRowsChanged event and was never queried has no cached result. It
            ' returns False and raises no event.
            If ResetGroupValidation(igd) Then
                RaiseEvent GroupViewValidationResultChanged(Me, New GroupValidationResultChangedEventArgs(igd))
            End If
        Next
        '------------------------------------------------------------------------
        For Each gk In _affectedGroupKeys
            ' Keys of removed or disposed groups are dropped from the cache without raising
            ' GroupViewValidationResultChanged. A key already removed by the loop above makes
            ' Remove return False, which is harmless.
            GroupResults.Remove(gk)
        Next
        '------------------------------------------------------------------------
RaiseEvents:
        ' This is raised after all resets, so listeners that query results in response already
        ' get freshly created ones.
        RaiseEvent ModelViewChanged(Me, New ModelViewChangeEventArgs(e.ModelViewChangeEvents))
    End Sub

    Private Sub _ieEngine_ModelViewReloaded(sender As IncludeExcludeEngine, e As ModelViewReloadEventArgs) Handles _ieEngine.ModelViewReloaded
        '-----------------------------------------------
        'PAG-DEV-1
        'Changes at ModelViewManager.ReloadModelView
        'Due to an event ModelViewReloaded which is being captured by ValidationDispatcher so RecreateCollections() there is no need to invoke at here
        '-----------------------------------------------
        If IsOn Then
            ' Validation on means the caches are rebuilt and ValidationResultsLoaded is
            ' raised. Validation off means only ModelViewReloaded is forwarded. The two events
            ' never fire for the same reload. Unlike the IncludeExcludeLoaded handler, this
            ' rebuild is not gated by HasValidationRules.
            RecreateCollections()
            RaiseEvent ValidationResultsLoaded(Me, New ValidationResultsLoadedEventArgs(e.EventGuid))
        Else
            RaiseEvent ModelViewReloaded(Me, e)
        End If
    End Sub

#End Region

#Region "Table View Definition Methods"

    ''' <summary>
    ''' Gets value indicating, how the validation process should be
    ''' performed on the included and not required properties.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property IncludedNotRequiredProperties As ValidationStatus
        Get
            Return _includedNotRequiredProperties
        End Get
    End Property

    ''' <summary>
    ''' Gets the value indicating, whether the table represents object,
    ''' where the required properties can be found.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsTableViewRequired(ByVal item As TableView) As Boolean
        ' Without a required classification no table is required.
        If RequiredClassification Is Nothing Then
            Return False
        Else
            Return _modelView.TableClassifications.HasClassification(RequiredClassification, item)
        End If
    End Function

    ''' <summary>
    ''' Gets the value indicating, whether the table represents object,
    ''' that must be empty.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TableViewMustBeEmpty(ByVal item As TableView) As Boolean
        ' Without a must-be-empty classification no table is forbidden.
        If MustBeEmptyClassification Is Nothing Then
            Return False
        Else
            Return _modelView.TableClassifications.HasClassification(MustBeEmptyClassification, item)
        End If
    End Function

    ''' <summary>
    ''' Determines, whether the includes column states contains
    ''' required properties.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TableViewHasRequiredColumns(ByVal item As TableView) As Boolean
        ' Only filtered-in columns count. The loop stops at the first required one.
        For Each col As ColumnView In item.FilteredInColumns
            If IsColumnViewRequired(col) Then
                Return True
            End If
        Next
        '-----------------------------------------------
        Return False
    End Function

    ''' <summary>
    ''' Gets the value indicating, whether the column represents object,
    ''' where the required properties can be found.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsColumnViewRequired(ByVal item As ColumnView) As Boolean
        ' A column is required either by classification or, as a plain String column without
        ' aggregation, by having a string value validation.
        If RequiredClassification IsNot Nothing AndAlso item.Table.ColumnClassifications.HasClassification(RequiredClassification, item) Then
            Return True
        ElseIf item.ColumnType = ColumnType.[String] AndAlso item.AggregationType = AggregationType.Single AndAlso StringValuesValidator.GetHasValidation(item.Table.Key, item.Key, Me.ModelView) Then
            'PAG-DEV-193
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Determines, whether the includes group states contains
    ''' required properties is required.
    ''' </summary>
    ''' <param name="group"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsGroupRequired(ByVal group As RowViewGroup) As Boolean
        'PAG-DEV-111
        Return ValuesRowWrapper.FindExistingRow(group, ConfigKeys.S_RequiredRowType, ValuesType.AllowedOrNotAllowed, ValidationTarget.TableOrDefault) IsNot Nothing
    End Function

    ''' <summary>
    ''' Determines, whether the groups must be empty.
    ''' </summary>
    ''' <param name="group"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GroupMustBeEmpty(ByVal group As RowViewGroup) As Boolean
        'PAG-DEV-111
        Return ValuesRowWrapper.FindExistingRow(group, ConfigKeys.S_ForbiddenRowType, ValuesType.AllowedOrNotAllowed, ValidationTarget.TableOrDefault) IsNot Nothing
    End Function

    ''' <summary>
    ''' Determines, whether the includes group column states contains
    ''' required properties is required.
    ''' </summary>
    ''' <param name="group"></param>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsGroupColumnRequired(ByVal group As RowViewGroup, ByVal item As IdentityBase) As Boolean
        'PAG-DEV-159
        Return ValuesRowWrapper.FindExistingRow(group, item.SourceKey, ValuesType.AllowedOrNotAllowed, ValidationTarget.TableOrDefault) IsNot Nothing
    End Function

    ''' <summary>
    ''' Determines whether the row is first row in IDS_TABULKA
    ''' </summary>
    ''' <param name="group"></param>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsGroupPropertyRequired(ByVal group As RowViewGroup, ByVal item As IdentityBase) As Boolean
        'PAG-DEV-159
        Return ValuesRowWrapper.FindExistingRow(group, item.SourceKey, ValuesType.AllowedOrNotAllowed, ValidationTarget.Group) IsNot Nothing
    End Function

    ''' <summary>
    ''' Determines whether the row is first row IDS_TABULKA and returns the wrapper
    ''' </summary>
    ''' <param name="group"></param>
    ''' <param name="item"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function TryGetGroupPropertyWrapper(ByVal group As RowViewGroup, ByVal item As IdentityBase, ByRef wrapper As ValuesRowWrapper) As Boolean
        ' The ByRef wrapper is left untouched when no row is found, so callers must check the
        ' return value.
        Dim _row As Row = ValuesRowWrapper.FindExistingRow(group, item.SourceKey, ValuesType.AllowedOrNotAllowed, ValidationTarget.Group)
        If _row Is Nothing Then
            Return False
        Else
            wrapper = New ValuesRowWrapper(_row)
            Return True
        End If
    End Function

#End Region

#Region "Application Runtime Configuration"

    ''' <summary>
    ''' Every configuration change re-resolves the aggregate table setting. Already cached
    ''' results are not reset here.
    ''' </summary>
    Private Sub _applicationRuntimeConfiguration_ItemAdded(sender As ModuleConfiguration, e As ModuleConfigurationItemEventArgs) Handles _applicationRuntimeConfiguration.ItemAdded
        ResolveApplicationRuntimeConfiguration()
    End Sub

    Private Sub _applicationRuntimeConfiguration_ItemRemoved(sender As ModuleConfiguration, e As ModuleConfigurationItemEventArgs) Handles _applicationRuntimeConfiguration.ItemRemoved
        ResolveApplicationRuntimeConfiguration()
    End Sub

    Private Sub _applicationRuntimeConfiguration_ItemsCleared(sender As ModuleConfiguration, e As EventArgs) Handles _applicationRuntimeConfiguration.ItemsCleared
        ResolveApplicationRuntimeConfiguration()
    End Sub

    Private Sub _applicationRuntimeConfiguration_ItemValueChanged(sender As ModuleConfiguration, e As ModuleConfigurationItemEventArgs) Handles _applicationRuntimeConfiguration.ItemValueChanged
        ResolveApplicationRuntimeConfiguration()
    End Sub

#End Region

#Region "IDisposable Support"

    Private _disposed As Boolean                'Flag: has Dispose already been called? 

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposed
        End Get
    End Property

    Private Sub SetDisposed()
        ' This guard makes disposal idempotent. It matters because the Disposed handler
        ' reaches SetDisposed twice, once through ReleaseEngine and once directly.
        If _disposed Then Return
        '-----------------------------------------------
        _disposed = True
        _requiredClassification = Nothing
        _mustBeEmptyClassification = Nothing
        ' Assigning Nothing to these WithEvents fields detaches the Handles-bound handlers, so
        ' after disposal no configuration, ModelView or include/exclude events reach this
        ' engine.
        _applicationRuntimeConfiguration = Nothing
        _modelView = Nothing
        _ieEngine = Nothing
        '-----------------------------------------------
        'PAG-DEV-34
        ReleaseCollections()
    End Sub

#End Region

End Class
