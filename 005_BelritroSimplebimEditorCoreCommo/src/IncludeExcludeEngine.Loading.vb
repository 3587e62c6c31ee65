' Rebuilds the engine's include/exclude state for its model view. Load first clears the previous
' per-table status objects and container collections. It then scans each in-scope table, giving
' every table a status object and collecting container tables and root container rows. It hands
' those to ResolveContainersAndModels and finally raises IncludeExcludeLoadedInternal. Shared
' properties cache the classification identities per cube, while instance properties expose the
' model view, the classification flags computed during loading, and container-row membership from
' _containerRows.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Partial Public Class IncludeExcludeEngine


    ''' <summary>
    ''' The order of steps matters: release, rebuild, scan every table, resolve, then notify. The
    ''' guid is only passed through to the event arguments so handlers can tell which reload
    ''' finished.
    ''' </summary>
    Private Sub Load(modelViewReloadGuid As Guid)

        ' Old TableViewIncludeStatus objects must be marked disposed before the dictionary that
        ' holds them is replaced, otherwise they would be left behind undisposed.
        Call ReleaseCollections()

        _tableIncludeExcludeStatusDictionary = New Dictionary(Of Integer, TableViewIncludeStatus)
        _containerTables = New List(Of TableView)
        _containerRootRows = New List(Of RowView)
        _containerRows = New HashSet(Of Integer)

        ' Both flags are taken once per load, so they describe the model view as it was when Load
        ' ran.
        _modelViewHasRowsWithIncludedClassification = ModelView.HasClassifiedRows(_includedClassificationKey)
        _modelViewHasRowsWithExcludedClassification = ModelView.HasClassifiedRows(_excludedClassificationKey)

        For Each table In ModelView.InScopeTables

            Dim classificationStatus As New TableViewIncludeStatus(Me, table)
            ' Dictionary.Add throws on a duplicate key, so two in-scope tables sharing a Key.Value
            ' would abort the load.
            _tableIncludeExcludeStatusDictionary.Add(table.Key.Value, classificationStatus)

            Dim containsColumn As ColumnView = Nothing
            ' Tables without the contains column still get a status object but never add container
            ' tables or root rows.
            If table.InScopeColumns.TryGetColumn(_containsIdentity, containsColumn) Then

                ' 1. Add potential container tables
                For Each row In table.InScopeRows

                    ' A row counts as a container only if at least one of its contains references
                    ' resolves to an in-scope row. For references [A out of scope, B in scope], A
                    ' is skipped, B matches, and the loop stops there.
                    Dim isContainer As Boolean = False

                    Dim cell = row.Cells(containsColumn.Key)
                    If cell.HasNonEmptyValue Then
                        For Each r As ReferenceValue In CType(cell.Value, ReferenceValueList)
                            Dim rowView As RowView = Nothing
                            If (_modelView.TryGetInScopeRow(r, rowView)) Then
                                ' Many rows of one table can qualify, and this check keeps each
                                ' table in the list at most once.
                                If Not _containerTables.Contains(table) Then
                                    _containerTables.Add(table)
                                End If
                                isContainer = True
                                Exit For
                            End If
                        Next
                    End If

                    ' 2. Add potential root container rows
                    If isContainer Then

                        ' A container row is a root in three cases: the table has no contained-by
                        ' column, the cell is empty, or it holds an empty reference list. A row
                        ' whose parent reference points outside the scope is not treated as a
                        ' root, because the reference is never resolved here.
                        Dim parentColumn As ColumnView = Nothing
                        If Not table.InScopeColumns.TryGetColumn(_containedByIdentity, parentColumn) Then
                            _containerRootRows.Add(row)
                            Continue For
                        End If

                        Dim parentCell = row.Cells(parentColumn.Key)
                        If Not parentCell.HasNonEmptyValue Then
                            _containerRootRows.Add(row)
                            Continue For
                        End If

                        ' A cell can hold a value and still be an empty list, so the
                        ' HasNonEmptyValue check alone does not prove that a parent exists.
                        Dim parentReference = CType(parentCell.Value, ReferenceValueList)
                        If parentReference.IsEmpty Then
                            _containerRootRows.Add(row)
                            Continue For
                        End If

                    End If

                Next

            End If

        Next

        ' This runs only after every table has been scanned, so it sees the complete lists of
        ' container tables and root rows.
        Call ResolveContainersAndModels(False)

        ' The event is raised last, so handlers see fully resolved container state.
        RaiseEvent IncludeExcludeLoadedInternal(Me, New IncludeExcludeLoadedInternalEventArgs(modelViewReloadGuid))

    End Sub

    ''' <summary>
    ''' This also handles the first load, when every field is still Nothing. Only the status objects
    ''' need SetDisposed; the container collections are simply dropped.
    ''' </summary>
    Private Sub ReleaseCollections()

        If _tableIncludeExcludeStatusDictionary IsNot Nothing Then
            For Each objectIncludeStatusKeyValuePair In _tableIncludeExcludeStatusDictionary
                objectIncludeStatusKeyValuePair.Value.SetDisposed()
            Next
            _tableIncludeExcludeStatusDictionary = Nothing
        End If

        If _containerTables IsNot Nothing Then
            _containerTables = Nothing
        End If

        If _containerRootRows IsNot Nothing Then
            _containerRootRows = Nothing
        End If

        If _containerRows IsNot Nothing Then
            _containerRows = Nothing
        End If

    End Sub

    Public Shared ReadOnly Property IncludedClassification(cube As Cube) As SemanticClassification
        Get
            ' The cache is shared by every instance and is looked up again when the cube argument
            ' does not hold the cached classification (another cube). The four properties below
            ' follow the same rule.
            If _includedClassificationShared Is Nothing OrElse cube.Classifications.Item(_includedClassificationShared.Key) IsNot _includedClassificationShared Then
                _includedClassificationShared = Classifications.GetClassificationIdentity(CubeIdentityNames.Included, cube)
            End If
            Return _includedClassificationShared
        End Get
    End Property

    Public Shared ReadOnly Property ExcludedClassification(cube As Cube) As SemanticClassification
        Get
            If _excludedClassificationShared Is Nothing OrElse cube.Classifications.Item(_excludedClassificationShared.Key) IsNot _excludedClassificationShared Then
                _excludedClassificationShared = Classifications.GetClassificationIdentity(CubeIdentityNames.Excluded, cube)
            End If
            Return _excludedClassificationShared
        End Get
    End Property

    Public Shared ReadOnly Property NotDecidedYetClassification(cube As Cube) As SemanticClassification
        Get
            If _notDecidedYetClassificationShared Is Nothing OrElse cube.Classifications.Item(_notDecidedYetClassificationShared.Key) IsNot _notDecidedYetClassificationShared Then
                _notDecidedYetClassificationShared = Classifications.GetClassificationIdentity(CubeIdentityNames.NotDecidedYet, cube)
            End If
            Return _notDecidedYetClassificationShared
        End Get
    End Property

    Public Shared ReadOnly Property IncludedContainerClassification(cube As Cube) As SemanticClassification
        Get
            If _includedContainerClassificationShared Is Nothing OrElse cube.Classifications.Item(_includedContainerClassificationShared.Key) IsNot _includedContainerClassificationShared Then
                _includedContainerClassificationShared = Classifications.GetClassificationIdentity(CubeIdentityNames.IncludedContainer, cube)
            End If
            Return _includedContainerClassificationShared
        End Get
    End Property

    Public Shared ReadOnly Property ExcludedContainerClassification(cube As Cube) As SemanticClassification
        Get
            If _excludedContainerClassificationShared Is Nothing OrElse cube.Classifications.Item(_excludedContainerClassificationShared.Key) IsNot _excludedContainerClassificationShared Then
                _excludedContainerClassificationShared = Classifications.GetClassificationIdentity(CubeIdentityNames.ExcludedContainer, cube)
            End If
            Return _excludedContainerClassificationShared
        End Get
    End Property

    ''' <summary>
    ''' The value is stored inverted, so the Boolean default of False in _isOff means the engine is
    ''' on until it is switched off. Because it is shared, switching it affects every instance.
    ''' </summary>
    Public Shared Property IsOn As Boolean
        Get
            Return Not _isOff
        End Get
        Set(ByVal value As Boolean)
            _isOff = Not value
        End Set
    End Property

    ''' <summary>
    ''' Cube and Model are read through ModelView on every call rather than cached.
    ''' </summary>
    Public ReadOnly Property Cube As Cube
        Get
            Return ModelView.Cube
        End Get
    End Property

    Public ReadOnly Property Model As Model
        Get
            Return ModelView.Model
        End Get
    End Property

    Public ReadOnly Property ModelView As DataModelView.ModelView
        Get
            Return _modelView
        End Get
    End Property

    Public ReadOnly Property ModelViewHasRowsWithIncludedClassification As Boolean
        Get
            Return _modelViewHasRowsWithIncludedClassification
        End Get
    End Property

    Public ReadOnly Property ModelViewHasRowsWithExcludedClassification As Boolean
        Get
            Return _modelViewHasRowsWithExcludedClassification
        End Get
    End Property

    ''' <summary>
    ''' Both default indexer overloads test membership by the integer RowKey value, and this
    ''' overload simply forwards item.Key.
    ''' </summary>
    Default Public ReadOnly Property IsContainerRow(item As RowView) As Boolean
        Get
            Return IsContainerRow(item.Key)
        End Get
    End Property

    Default Public ReadOnly Property IsContainerRow(key As RowKey) As Boolean
        Get
            ' The answer reflects _containerRows as it stood after the last Load, since Load
            ' replaces the set.
            Return _containerRows.Contains(key.Value)
        End Get
    End Property

End Class
