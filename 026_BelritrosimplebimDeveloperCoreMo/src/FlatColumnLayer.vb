' Builds flat, one-column-per-value tables in the data cube from the MVD table and column
' definitions. Process does most of the work: for each MVD table it finds or creates a data-cube
' table, classifies it, and may copy reference-geometry actors onto its rows. It then creates each
' MVD column or merges it into a matching existing column. A final pass fills the referenced-table
' and referenced-name cells and propagates actors for the property-set and classification tables.
' Process must set the model, the two classifications and the merge flag before any helper runs,
' because the helpers read those fields instead of taking parameters.
Option Strict On
Option Explicit On
Option Infer Off

Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.Libraries.MVD
Imports Belritro.simplebim.Developer.Core.DataCube.Identification

Partial Public NotInheritable Class FlatColumnLayer
    Implements DataCube.Layers.ILayerModule
    Implements IWithModuleConfiguration

#Region "Properties"

    ''' <summary>
    ''' Returns the description of the layer.
    ''' </summary>
    ''' <value>The description.</value>
    Public ReadOnly Property Description As String Implements DataCube.Layers.ILayerModule.Description
        Get
            Return "Creates the basic columns for a flat (non-hierarchical) column/table definition e.g. for measure or property values."
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the layer is enabled automatically when importing.
    ''' </summary>
    ''' <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
    Public ReadOnly Property Enabled As Boolean Implements DataCube.Layers.ILayerModule.Enabled
        Get
            ' Constant true, so the layer runs on every import without being switched on.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the unique identifier of the layer.
    ''' </summary>
    ''' <value>The unique identifier.</value>
    Public ReadOnly Property Guid As Guid Implements DataCube.Layers.ILayerModule.Guid
        Get
            ' A fixed literal, so every instance and every call returns the same identifier for
            ' this layer.
            Return New Guid("{7426A531-FECD-4D10-89F8-1C65D75E2845}")
        End Get
    End Property

    ''' <summary>
    ''' Returns the image associated with the layer.
    ''' </summary>
    ''' <value>The image.</value>
    Public ReadOnly Property Image As Drawing.Bitmap Implements DataCube.Layers.ILayerModule.Image
        Get
            Return My.Resources.IFC_16
        End Get
    End Property

    ''' <summary>
    ''' Returns the name of the layer.
    ''' </summary>
    ''' <value>The name.</value>
    Public ReadOnly Property Name As String Implements DataCube.Layers.ILayerModule.Name

        Get
            Return "Flat Columns"
        End Get

    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Loaded from the model at the start of each Process call. It is added to every table handled
    ''' there that IsFlatSchemaTable does not recognise.
    ''' </summary>
    Private _flatClassification As DataCube.Identification.SemanticClassification
    ''' <summary>
    ''' Added by CreateApplicableViews to columns whose applicable views include the COBIE
    ''' identifier. CreateColumnSegment removes it again from merge columns with repeated tokens,
    ''' before the views are reapplied.
    ''' </summary>
    Private _identityClassification As DataCube.Identification.ClassificationBase
    ''' <summary>
    ''' Assigned by Process and read by PrepareMergeColumn to resolve units, so the merge helpers
    ''' give correct results only inside a Process call.
    ''' </summary>
    Private _model As DataCube.DataModel.Model
    ''' <summary>
    ''' Nothing until the Configuration property is first read. Process treats Nothing the same as
    ''' an enabled configuration.
    ''' </summary>
    Private _configuration As ModuleConfiguration

    ''' <summary>
    ''' Decided once at the start of each Process call. When true, CreateActors runs for each
    ''' eligible MVD table and again for the property-set and classification tables at the end of
    ''' CreateReferences.
    ''' </summary>
    Private _mergeColumns As Boolean

    ''' <summary>
    ''' Rows already walked by ReadReferencedRowActorKeys during one ReadRowActorKeys call.
    ''' </summary>
    Private ReadOnly _visitedRows As New HashSet(Of DataCube.DataModel.Row)

    ''' <summary>
    ''' Processes the specified model.
    ''' </summary>
    ''' <param name="model">The model.</param>
    Public Sub Process(model As DataCube.DataModel.Model) Implements DataCube.Layers.ILayerModule.Process

        ' Both locals are reset at the top of every table iteration, so these initial values only
        ' matter before the loop.
        Dim columnKey As String = String.Empty
        Dim tableIdentity As DataCube.Identification.IdentityBase = Nothing

        'Load the MVD table information
        Dim tableInfos As List(Of Libraries.MVD.TableInfo) = Libraries.MVD.Identities.GetIdentityAssignments()

        'Load the model classification
        _flatClassification = Libraries.DC.Classifications.GetClassificationIdentity(Classifications.FlatColumn, model)

        'Load the identity classification
        _identityClassification = Libraries.DC.Classifications.GetClassificationIdentity(Classifications.MvdIdentity, model)

        'Set the reference to the model
        _model = model

        ' Receives the configured value for the Enabled key. TryGetValue leaves it empty when the
        ' key is absent.
        Dim state As String = String.Empty

        ' Only an explicit disabled value turns merging off. A missing configuration, a missing
        ' key or any unrecognised value all leave merging on.
        If _configuration IsNot Nothing Then

            If _configuration.TryGetValue(ConfigurationConstants.Enabled, state) Then

                ' Both sides are lower-cased, so the configured value matches the constants in any
                ' letter case.
                If state.ToLower = Reporting.ReportingConstants.STATE_ENABLED.ToLower Then

                    _mergeColumns = True

                ElseIf state.ToLower = Reporting.ReportingConstants.STATE_DISABLED.ToLower Then

                    _mergeColumns = False

                Else

                    ' An unrecognised value falls back to merging, the same as no value at all.
                    _mergeColumns = True

                End If

            Else

                _mergeColumns = True

            End If

        Else

            _mergeColumns = True

        End If

        'Iterate through mvd table identities
        For Each tableInfo As Libraries.MVD.TableInfo In tableInfos

            'the table to add or edit
            Dim dcTable As DataCube.DataModel.Table = Nothing

            ' Cleared per iteration so a lookup from the previous table cannot leak into this one
            ' when GetIdentity or TryGetTypeKey does not assign.
            tableIdentity = Nothing

            ' TryGetTypeKey writes the key only when it returns true, so this reset keeps a stale
            ' key from the previous table out of the lookups below.
            columnKey = Nothing

            'mvd table identity
            If GetIdentity(tableInfo, model, tableIdentity) Then

                ' When the MVD table names an IFC entity, that entity's key decides which
                ' data-cube table to use. Several MVD tables can therefore share one entity table,
                ' each adding its own identity.
                If TryGetTypeKey(tableInfo, columnKey) Then

                    ' The existing entity table is reused. The MVD identity is added only if the
                    ' table does not already carry it, so rerunning the layer does not duplicate
                    ' identities.
                    If model.Tables.Contains(columnKey) Then

                        'get existing table
                        dcTable = model.Tables.Item(columnKey)

                        'check for same entity identity
                        If Not dcTable.Identities.Contains(tableInfo.IdentityKey) Then

                            'add to the existing entity type name
                            dcTable.Identities.Add(tableIdentity)

                        End If

                    Else

                        ' No table with the entity key exists yet, so a new table is created from
                        ' the MVD identity. The entity key itself is not added to it.
                        dcTable = model.Tables.Add(tableIdentity)

                    End If

                Else

                    ' Without an IFC entity the table is looked up and created by the resolved
                    ' identity alone.
                    If Not model.Tables.Contains(tableIdentity) Then

                        'create standard table
                        dcTable = model.Tables.Add(tableIdentity)

                    Else

                        'get existing table
                        dcTable = model.Tables.Item(tableIdentity)

                    End If

                End If

            ElseIf TryGetTypeKey(tableInfo, columnKey) Then

                ' The MVD identity could not be resolved, so an existing entity table is still
                ' used but none is created. When neither exists, dcTable stays Nothing and the
                ' table is skipped.
                If model.Tables.Contains(columnKey) Then

                    dcTable = model.Tables.Item(columnKey)

                End If

            End If

            'check if table is present, i.e. either created or asssigned
            If dcTable IsNot Nothing Then

                ' Tables that IsFlatSchemaTable recognises by identity are left without the flat
                ' classification.
                If Not IsFlatSchemaTable(dcTable) Then

                    'add to the table classification
                    dcTable.Classifications.Add(_flatClassification)

                End If

                ' Actors are copied only for tables without the IfcRoot entity identity, and only
                ' when merging is enabled.
                If Not dcTable.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("IfcRoot")) AndAlso _mergeColumns Then

                    'create model level actors based on referencing geometry
                    CreateActors(dcTable)

                End If

                'Iterate through columns
                For Each columnInfo As Libraries.MVD.ColumnInfo In tableInfo.Columns

                    'mvd column identity
                    CreateColumnSegment(columnInfo, dcTable, model)

                Next

            End If

        Next

        'resolve reference columns
        CreateReferences(model)

    End Sub

    ''' <summary>
    ''' Only the COBIE view has an effect, adding the identity classification. Any other view name
    ''' in the list is ignored.
    ''' </summary>
    Private Sub CreateApplicableViews(dcColumn As DataCube.DataModel.ColumnBase, tColumn As Libraries.MVD.ColumnInfo)

        Dim applicableView As String

        For Each applicableView In tColumn.ApplicableViews

            Select Case applicableView

                Case Libraries.DC.Identifiers.IdentifierConstants.COBIE

                    dcColumn.Classifications.Add(_identityClassification)

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Returns false without touching columnKey when the table has no IFC entity. Callers reset the
    ''' variable beforehand for that reason.
    ''' </summary>
    Private Function TryGetTypeKey(tableInfo As Libraries.MVD.TableInfo, ByRef columnKey As String) As Boolean

        If tableInfo.HasIfcEntity Then

            columnKey = Libraries.IFC2x3.Identities.GetEntityIdentityKey(tableInfo.IfcEntity)

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Create the column segment.
    ''' </summary>
    ''' <param name="segment">The segment.</param>
    ''' <param name="table0">The table.</param>
    ''' <param name="model">The model.</param>
    Private Sub CreateColumnSegment(segment As Libraries.MVD.ColumnInfo, table0 As DataCube.DataModel.Table, model As DataCube.DataModel.Model)

        ' isMerged records whether a binding identity was newly attached to an existing column.
        ' isUpdate records whether the primary identity already produced a new column.
        Dim isMerged As Boolean
        Dim isUpdate As Boolean

        Dim columnReferenceKey As String = String.Empty
        Dim typedColumn As DataCube.DataModel.ColumnBase = Nothing
        Dim flatColumn As DataCube.DataModel.ColumnBase = Nothing
        Dim identity As DataCube.Identification.IdentityBase = Nothing
        Dim bindingIdentity As DataCube.Identification.IdentityBase = Nothing
        Dim hasRepeatedTokens As Boolean = False

        ' The special-case keys are tried first. The generic typed keys run only when they fail,
        ' because of OrElse. Both functions write the existing column's key into
        ' columnReferenceKey, and a hit means an existing column is reused instead of a new one
        ' being created.
        If GetColumnReferenceKeys(table0, segment, columnReferenceKey, hasRepeatedTokens) OrElse TryGetColumnTypedReferenceKey(table0, segment, columnReferenceKey) Then

            isMerged = False

            ' PrepareMergeColumn may replace a Double column with a converted measure column. When
            ' it returns false the segment is dropped with no identities or classifications
            ' changed.
            If Not PrepareMergeColumn(table0, columnReferenceKey, segment, typedColumn) Then

                Exit Sub

            End If

            ' The MVD identity is attached to the existing column so the column can also be found
            ' by its MVD key.
            If GetIdentity(segment, model, identity) Then

                If Not typedColumn.Identities.Contains(identity) Then

                    typedColumn.Identities.Add(identity)

                End If

            End If

            ' Only a binding identity that is new to the column counts as a merge. A column
            ' already carrying it is left as is.
            If GetBindingIdentity(segment, model, bindingIdentity) AndAlso Not typedColumn.Identities.Contains(bindingIdentity) Then

                typedColumn.Identities.Add(bindingIdentity)

                isMerged = True

            End If

            If isMerged Then

                ' Once the binding identity is attached, the original flat reference key is
                ' removed. Example: a column known by flat key K gains MVD identity M and binding
                ' identity B, then drops K, leaving M and B.
                typedColumn.Identities.Remove(columnReferenceKey)

            End If

            ' hasRepeatedTokens is set only on the ActorMaterial path. The classification is
            ' removed here first and CreateApplicableViews re-adds it below when the column's
            ' views include COBIE, so this order decides the final classification.
            If hasRepeatedTokens AndAlso typedColumn.Classifications.Contains(_identityClassification) Then

                typedColumn.Classifications.Remove(_identityClassification)

            End If

            'populate classifications
            CreateApplicableViews(typedColumn, segment)

        ElseIf Not DetectNonMergedColumns(segment) Then

            ' No existing column could be merged, so a new column is created unless the identity
            ' key is one that DetectNonMergedColumns lists.
            isUpdate = False

            ' CreateColumn returns an already existing column with the same identity key, so this
            ' also covers columns created earlier in the run.
            If GetIdentity(segment, model, identity) Then

                'Create the column
                flatColumn = CreateColumn(segment, identity, table0, model)

                If flatColumn IsNot Nothing Then

                    isUpdate = True

                End If

            End If

            ' The binding identity either creates the column when the primary identity gave none,
            ' or becomes an extra identity on the column just created.
            If GetBindingIdentity(segment, model, bindingIdentity) Then

                If Not isUpdate Then

                    'Create the column
                    flatColumn = CreateColumn(segment, bindingIdentity, table0, model)

                ElseIf Not flatColumn.Identities.Contains(bindingIdentity) AndAlso flatColumn IsNot Nothing Then

                    flatColumn.Identities.Add(bindingIdentity)

                End If

            End If

            ' A warning is reported when no identity produced a column, for example a measure
            ' column whose unit could not be resolved.
            If flatColumn IsNot Nothing Then

                'populate classifications
                CreateApplicableViews(flatColumn, segment)

            Else

                ' Only a warning is reported; the segment is skipped and the remaining columns are
                ' still processed.
                Application.ReportWarning("Could not create column for column info: " & segment.IdentityKey)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns true for the identity keys listed in the Case. Those segments are created only when
    ''' an existing column can be merged.
    ''' </summary>
    Private Function DetectNonMergedColumns(segment As Libraries.MVD.ColumnInfo) As Boolean

        Select Case segment.IdentityKey

            Case "", "", "", ""

                Return True

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Matching is case-insensitive because the input is upper-cased before comparison. Example:
    ''' "areaunit" becomes "AREAUNIT" and returns the model's area unit. An empty or Nothing input,
    ''' or a name not listed, returns Nothing, which CreateColumn reports as an unassigned measure
    ''' unit.
    ''' </summary>
    Private Function GetMvdIdentityUnit(unitDefinition As String, model As DataCube.DataModel.Model) As Units.UnitDefinitionBase

        If String.IsNullOrEmpty(unitDefinition) Then

            Return Nothing

        End If

        Select Case unitDefinition.ToUpper

            Case "LENGTHUNIT", "".ToUpper
                Return model.Units.LengthUnit

            Case "AREAUNIT", "".ToUpper
                Return model.Units.AreaUnit

            Case "VOLUMEUNIT", "".ToUpper
                Return model.Units.VolumeUnit

            Case "MASSUNIT", "".ToUpper
                Return model.Units.MassUnit

            Case "THERMALTRANSMITTANCEUNIT".ToUpper
                Return model.Units.ThermalTransmittanceUnit

            Case "LINEARVELOCITYUNIT".ToUpper
                Return model.Units.LinearVelocityUnit

            Case "VOLUMETRICFLOWRATEUNIT".ToUpper
                Return model.Units.VolumetricFlowrateUnit

            Case "THERMODYNAMICTEMPERATUREUNIT".ToUpper
                Return model.Units.TemperatureUnit

            Case "".ToUpper
                Return model.Units.LengthUnit

            ' Plane and solid angles both resolve to the model's single angle unit.
            Case "PLANEANGLEUNIT".ToUpper
                Return model.Units.AngleUnit

            Case "SOLIDANGLEUNIT".ToUpper
                Return model.Units.AngleUnit

            Case "TIMEUNIT".ToUpper
                Return model.Units.TimeUnit

            Case "".ToUpper
                Return model.Units.CountUnit

            Case "POWERUNIT".ToUpper
                Return model.Units.PowerUnit

            Case "PRESSUREUNIT".ToUpper
                Return model.Units.PressureUnit

            Case Else
                Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Unlike the unit lookup, this comparison is case-sensitive on MetadataValue1.
    ''' PrepareMergeColumn uses the result only to check for a MeasureValue target.
    ''' </summary>
    Private Function GetMvdIdentityColumnType(mvdIdentity As Libraries.MVD.ColumnInfo) As DataCube.DataModel.Columns.ColumnType

        Select Case mvdIdentity.MetadataValue1

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.String

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.Integer

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.Logical

            Case "MEASUREVALUE"
                Return DataCube.DataModel.Columns.ColumnType.MeasureValue

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.Double

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.Boolean

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.String

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.DateTime

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.DateTime

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.Date

            Case ""
                Return DataCube.DataModel.Columns.ColumnType.DateTime

            Case Else
                Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Tries the get column identity.
    ''' </summary>
    ''' <param name="table">The table.</param>
    ''' <param name="identity">The identity key.</param>
    ''' <param name="mergeKey">The merge column / referenced table key.</param>
    ''' <param name="hasRepeatedTokens">The merge column has repeated tokens as dereference..</param>
    ''' <returns><c>true</c> if the merge key reference is found, <c>false</c> otherwise.</returns>
    Private Function GetColumnReferenceKeys(table As DataCube.DataModel.Table, identity As Libraries.MVD.ColumnInfo, ByRef mergeKey As String, ByRef hasRepeatedTokens As Boolean) As Boolean

        ' Only the ActorMaterial identity has special keys. Columns that already hold values are
        ' preferred: first the view-model key, then the non-view-model key, then the type
        ' attribute key. After that an existing but empty column is accepted, view-model key
        ' before non-view-model key. Every other identity key returns false at once.
        Dim tableViewModelIdentity As String
        Dim tableNonViewModelIdentity As String
        Dim tableTypeIdentity As String

        Select Case identity.IdentityKey

            Case "COBIE.ActorMaterial"

                tableViewModelIdentity = GetFlatColumnKey(identity, table.Name, False)

                tableNonViewModelIdentity = GetFlatColumnKey(identity, table.Name, True)

                tableTypeIdentity = Libraries.IFC2x3.Identities.GetAttributeIdentityKeyForType("")

                ' Set before any key is matched, so it stays true even when this returns false and
                ' the typed-key fallback in CreateColumnSegment then finds a column.
                hasRepeatedTokens = True

                If HasTableColumnValues(tableViewModelIdentity, table) Then

                    mergeKey = tableViewModelIdentity

                    Return True

                End If

                If HasTableColumnValues(tableNonViewModelIdentity, table) Then

                    mergeKey = tableNonViewModelIdentity

                    Return True

                End If

                If HasTableColumnValues(tableTypeIdentity, table) Then

                    mergeKey = tableTypeIdentity

                    Return True

                End If

                ' Reached only when no candidate column has values, so an empty column is used as
                ' the merge target rather than creating a new one.
                If table.Columns.Contains(tableViewModelIdentity) Then

                    mergeKey = tableViewModelIdentity

                    Return True

                End If

                If table.Columns.Contains(tableNonViewModelIdentity) Then

                    mergeKey = tableNonViewModelIdentity

                    Return True

                End If

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Tries the TypeKey is preset on the merge column name.
    ''' </summary>
    ''' <param name="table">The table.</param>
    ''' <param name="identity">The identity key.</param>
    ''' <param name="mergeKey">The merge column / referenced table key.</param>
    ''' <returns><c>true</c> if contains the TypeKey, <c>false</c> otherwise.</returns>
    Private Function TryGetColumnTypedReferenceKey(table As DataCube.DataModel.Table, identity As Libraries.MVD.ColumnInfo, ByRef mergeKey As String) As Boolean

        ' Both key forms are built from the column's metadata. The view-model form is checked
        ' first, so it wins when both columns exist. mergeKey is left unchanged when neither is
        ' present.
        Dim tableViewModelIdentity As String = GetFlatColumnKey(identity, table.Name, False)

        Dim tableNonViewModelIdentity As String = GetFlatColumnKey(identity, table.Name, True)

        If table.Columns.Contains(tableViewModelIdentity) Then

            mergeKey = tableViewModelIdentity

            Return True

        End If

        If table.Columns.Contains(tableNonViewModelIdentity) Then

            mergeKey = tableNonViewModelIdentity

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Chooses a key builder by MetadataSource and passes MetadataValue2 to MetadataValue4 as the
    ''' name parts. For sources with a pair of builders, nonViewModel picks one of the pair; other
    ''' sources ignore it. An unlisted source returns String.Empty.
    ''' </summary>
    Private Function GetFlatColumnKey(columnInfo As Libraries.MVD.ColumnInfo, tableName As String, nonViewModel As Boolean) As String

        Select Case columnInfo.MetadataSource

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatAttributeIdentityKey(columnInfo.MetadataValue2)

            Case ""

                If nonViewModel Then

                    Return Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentityKeyForType(columnInfo.MetadataValue3, columnInfo.MetadataValue4, columnInfo.MetadataValue2)

                End If

                Return Libraries.IFC2x3.Identities.GetFlatPropertySingleValueIdentityKey(columnInfo.MetadataValue3, columnInfo.MetadataValue4, columnInfo.MetadataValue2)

            Case ""

                If nonViewModel Then

                    Return Libraries.IFC2x3.Identities.GetFlatQuantityIdentityKey(columnInfo.MetadataValue3, columnInfo.MetadataValue4)

                End If

                Return Libraries.IFC2x3.Identities.GetFlatQuantityIdentityKeyForType(columnInfo.MetadataValue3, columnInfo.MetadataValue4)

            Case ""

                If nonViewModel Then

                    Return Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityKey(columnInfo.MetadataValue2, columnInfo.MetadataValue4)

                End If

                Return Libraries.IFC2x3.Identities.GetFlatClassificationReferenceIdentityKeyForType(columnInfo.MetadataValue2, columnInfo.MetadataValue4)

            Case ""

                If nonViewModel Then

                    Return Libraries.IFC2x3.Identities.GetFlatMaterialIdentityKey(columnInfo.MetadataValue2)

                End If

                Return Libraries.IFC2x3.Identities.GetFlatMaterialIdentityKeyForType(columnInfo.MetadataValue2)

            Case ""

                If nonViewModel Then

                    Return Libraries.IFC2x3.Identities.GetFlatProfileIdentityKey(columnInfo.MetadataValue2)

                End If

                Return Libraries.IFC2x3.Identities.GetFlatProfileIdentityKeyForType(columnInfo.MetadataValue2)

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatSpecialPropertySetIdentityKey("", columnInfo.MetadataValue3, columnInfo.MetadataValue4)

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatSpecialPropertySetIdentityKey("", columnInfo.MetadataValue3, columnInfo.MetadataValue4)

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatSpecialPropertySetIdentityKey("", columnInfo.MetadataValue3, columnInfo.MetadataValue4)

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatSpecialPropertySetIdentityKey("", columnInfo.MetadataValue3, columnInfo.MetadataValue4)

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatActorOrganizationIdentityKey(columnInfo.MetadataValue2, columnInfo.MetadataValue3)

            Case ""

                Return Libraries.IFC2x3.Identities.GetFlatActorPersonIdentityKey(columnInfo.MetadataValue2, columnInfo.MetadataValue3)

            Case ""

                Return columnInfo.IdentityKey

            Case ""

                ' Without MetadataValue2 the column's own identity key is used. Otherwise an
                ' attribute key is built from MetadataValue3 and MetadataValue2.
                If String.IsNullOrEmpty(columnInfo.MetadataValue2) Then

                    Return columnInfo.IdentityKey

                End If

                Return Libraries.IFC2x3.Identities.GetAttributeIdentityKey(columnInfo.MetadataValue3, columnInfo.MetadataValue2)

            Case Else

                Return String.Empty

        End Select

    End Function

    ''' <summary>
    ''' Create column with the right column type.
    ''' </summary>
    ''' <param name="columnInfo">The column information.</param>
    ''' <param name="identity">The identity.</param>
    ''' <param name="table">The table.</param>
    ''' <param name="model">The model.</param>
    ''' <returns>DataCube.DataModel.ColumnBase.</returns>
    Private Function CreateColumn(columnInfo As Libraries.MVD.ColumnInfo, identity As DataCube.Identification.IdentityBase, table As DataCube.DataModel.Table, model As DataCube.DataModel.Model) As DataCube.DataModel.ColumnBase

        ' A Nothing identity returns Nothing. Otherwise the column type comes from MetadataValue1,
        ' and an unlisted value falls through to a String column, so unknown metadata types still
        ' get a column.
        Dim measureColumn As DataCube.DataModel.Columns.MeasureValueColumn
        Dim typeUnit As Units.UnitDefinitionBase

        If identity Is Nothing Then

            Return Nothing

        End If

        'Use the existing column
        If table.Columns.Contains(identity.Key) Then

            ' The existing column is returned as is without checking its type, so repeated calls
            ' with the same identity are harmless.
            Return table.Columns(identity.Key)

        End If

        Select Case columnInfo.MetadataValue1

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Avg)

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.Integer, DataCube.AggregationType.Avg)

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.Logical, DataCube.AggregationType.Avg)

            Case "MEASUREVALUE"

                ' Measure columns require a unit. The unit's UnitType decides the concrete column
                ' type passed to Columns.Add.
                typeUnit = GetMvdIdentityUnit(columnInfo.MetadataValue2, model)

                If typeUnit Is Nothing Then

                    Application.ReportWarning("Measure unit is not assigned: " & columnInfo.IdentityKey)

                    Return Nothing

                End If

                ' The cast relies on Columns.Add returning a MeasureValueColumn when given a unit
                ' type. Any other column type would throw here.
                measureColumn = DirectCast(table.Columns.Add(identity, typeUnit.UnitType, DataCube.AggregationType.Avg), DataCube.DataModel.Columns.MeasureValueColumn)

                ' Is compares references. An override is set only when the column's unit is not
                ' the very object the model holds as the default for that unit type, so columns in
                ' default units keep following the model.
                If Not table.Model.Units.GetUnit(typeUnit.UnitType) Is typeUnit Then

                    measureColumn.SetUnitOverride(typeUnit)

                End If

                Return measureColumn

            Case "TIMESTAMPVALUE"

                typeUnit = GetMvdIdentityUnit(columnInfo.MetadataValue2, model)

                If typeUnit Is Nothing Then

                    ' A timestamp without a resolvable unit becomes a plain Double column instead
                    ' of failing.
                    Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.Double, DataCube.AggregationType.Avg)

                End If

                measureColumn = DirectCast(table.Columns.Add(identity, typeUnit.UnitType, DataCube.AggregationType.Avg), DataCube.DataModel.Columns.MeasureValueColumn)

                If Not table.Model.Units.GetUnit(typeUnit.UnitType) Is typeUnit Then

                    measureColumn.SetUnitOverride(typeUnit)

                End If

                Return measureColumn

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.Boolean, DataCube.AggregationType.Avg)

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Avg)

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.DateTime, DataCube.AggregationType.Avg)

            Case ""

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.DateTime, DataCube.AggregationType.Sum)

            ' These metadata types produce no column. CreateColumnSegment then reports a warning
            ' unless the binding identity creates one.
            Case "", ""

                Return Nothing

            Case Else

                Return table.Columns.Add(identity, DataCube.DataModel.Columns.ColumnType.String, DataCube.AggregationType.Avg)

        End Select

    End Function

    ''' <summary>
    ''' Determines whether the table column has values.
    ''' </summary>
    ''' <param name="columnName">Name of the column.</param>
    ''' <param name="table">The table.</param>
    ''' <returns><c>true</c> if the specified table schema column has values, <c>false</c> otherwise.</returns>
    Private Function HasTableColumnValues(columnName As String, table As DataCube.DataModel.Table) As Boolean

        'Check if table contains column
        If table.Columns.Contains(columnName) Then

            'Get table column
            Dim mergeColumn As DataCube.DataModel.ColumnBase = table.Columns(columnName)

            'Check if contains values
            Return mergeColumn.HasValues

        End If

        'Default false
        Return False

    End Function

    ''' <summary>
    ''' Returns the column to merge into, through typedColumn. Only a Double reference column whose
    ''' MVD target is MeasureValue is converted; every other combination returns the reference
    ''' column unchanged with true.
    ''' </summary>
    Private Function PrepareMergeColumn(dcTable As DataCube.DataModel.Table, referenceColumnKey As String, tColumn As Libraries.MVD.ColumnInfo, ByRef typedColumn As DataCube.DataModel.ColumnBase) As Boolean

        Dim isUpdate As Boolean

        Dim isConverted As Boolean

        Dim conversionInfo As DataCube.DataModel.PrepareConvertColumnResult

        Dim referenceColumn As DataCube.DataModel.ColumnBase

        Dim referenceValueColumn As DataCube.DataModel.Columns.DoubleColumn

        Dim targetColumnType As DataCube.DataModel.Columns.ColumnType

        Dim valueColumn As DataCube.DataModel.ColumnBase

        valueColumn = Nothing

        isConverted = False

        isUpdate = False

        ' Callers pass a key that GetColumnReferenceKeys or TryGetColumnTypedReferenceKey has
        ' confirmed exists, so the indexer is expected to find it.
        referenceColumn = dcTable.Columns(referenceColumnKey)

        'value column type of the data model
        targetColumnType = GetMvdIdentityColumnType(tColumn)

        If referenceColumn.ColumnType = DataCube.DataModel.Columns.ColumnType.Double AndAlso targetColumnType = DataCube.DataModel.Columns.ColumnType.MeasureValue Then

            ' This single condition is the only case that attempts a conversion below.
            isUpdate = True

        End If

        If isUpdate Then

            Dim referenceColumnType As DataCube.DataModel.Columns.ColumnType = referenceColumn.ColumnType

            If referenceColumnType <> targetColumnType Then

                If referenceColumn.ColumnType = DataCube.DataModel.Columns.ColumnType.Double AndAlso targetColumnType = DataCube.DataModel.Columns.ColumnType.MeasureValue Then

                    'convert double column to measure value column
                    referenceValueColumn = DirectCast(referenceColumn, DataCube.DataModel.Columns.DoubleColumn)

                    'try to get value unit from the assignment
                    Dim typeUnit As Units.UnitDefinitionBase = GetMvdIdentityUnit(tColumn.MetadataValue2, _model)

                    ' Without a unit the Double column is kept as the merge target and a warning
                    ' is reported.
                    If typeUnit Is Nothing Then

                        Application.ReportWarning("The MVD column has undefined unit: " & tColumn.IdentityKey)

                    Else

                        ' The conversion is prepared first and applied only when
                        ' IsSupportedConversion is true. Otherwise the original column is kept.
                        conversionInfo = referenceValueColumn.Table.Columns.PrepareConvertColumn(referenceValueColumn, typeUnit)

                        If conversionInfo.IsSupportedConversion Then

                            valueColumn = referenceValueColumn.Table.Columns.ConvertColumn(conversionInfo)

                            isConverted = True

                        End If

                    End If

                Else

                    Application.ReportWarning(String.Format("", dcTable.Name, referenceColumn.Name, referenceColumnType, targetColumnType))

                    Return False

                End If

            End If

        End If

        ' After a conversion the new measure column is the target, so the caller's identity
        ' changes land on it rather than on the replaced Double column.
        If isConverted Then

            typedColumn = valueColumn

        Else

            typedColumn = referenceColumn

        End If

        Return True

    End Function

    ''' <summary>
    ''' Picks the identity library from the table's IdentitySource. True only means the source was
    ''' recognised; the identity itself is whatever that library returns. An unrecognised source
    ''' reports an error and returns false.
    ''' </summary>
    Private Function GetIdentity(tableInfo As Libraries.MVD.TableInfo, model As DataCube.DataModel.Model, ByRef identity As DataCube.Identification.IdentityBase) As Boolean

        If tableInfo.IdentitySource = Libraries.MVD.IdentitySource.MVD Then

            identity = Libraries.MVD.Identities.GetIdentity(tableInfo.IdentityKey, model)

        ElseIf tableInfo.IdentitySource = Libraries.MVD.IdentitySource.DC Then

            identity = Libraries.DC.Identities.GetIdentity(tableInfo.IdentityKey, model)

        ElseIf tableInfo.IdentitySource = Libraries.MVD.IdentitySource.IFC2x3 Then

            identity = Libraries.MVD.Ifc2x3BindingIdentities.GetIdentity(tableInfo.IdentityKey, model)

        Else

            Application.ReportError("")

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' Same dispatch as the table overload, with the column's key added to the error message for an
    ''' unrecognised source.
    ''' </summary>
    Private Function GetIdentity(columnInfo As Libraries.MVD.ColumnInfo, model As DataCube.DataModel.Model, ByRef identity As DataCube.Identification.IdentityBase) As Boolean

        If columnInfo.IdentitySource = Libraries.MVD.IdentitySource.MVD Then

            identity = Libraries.MVD.Identities.GetIdentity(columnInfo.IdentityKey, model)

        ElseIf columnInfo.IdentitySource = Libraries.MVD.IdentitySource.DC Then

            identity = Libraries.DC.Identities.GetIdentity(columnInfo.IdentityKey, model)

        ElseIf columnInfo.IdentitySource = Libraries.MVD.IdentitySource.IFC2x3 Then

            identity = Libraries.MVD.Ifc2x3BindingIdentities.GetIdentity(columnInfo.IdentityKey, model)

        Else

            Application.ReportError("" & columnInfo.IdentityKey)

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' An unrecognised binding source raises no error and leaves identity as passed in. The callers
    ''' pass Nothing, so the function then returns false. An error is reported only when a binding
    ''' key was given but resolved to nothing.
    ''' </summary>
    Private Function GetBindingIdentity(columnInfo As Libraries.MVD.ColumnInfo, model As DataCube.DataModel.Model, ByRef identity As DataCube.Identification.IdentityBase) As Boolean

        If columnInfo.BindingIdentitySource = Libraries.MVD.IdentitySource.MVD Then

            identity = Libraries.MVD.Identities.GetIdentity(columnInfo.BindingIdentityKey, model)

        ElseIf columnInfo.BindingIdentitySource = Libraries.MVD.IdentitySource.DC Then

            identity = Libraries.DC.Identities.GetIdentity(columnInfo.BindingIdentityKey, model)

        ElseIf columnInfo.BindingIdentitySource = Libraries.MVD.IdentitySource.IFC2x3 Then

            identity = Libraries.MVD.Ifc2x3BindingIdentities.GetIdentity(columnInfo.BindingIdentityKey, model)

        End If

        If identity Is Nothing Then

            If Not String.IsNullOrEmpty(columnInfo.BindingIdentityKey) Then

                Application.ReportError("" & columnInfo.IdentityKey)

            End If

            Return False

        End If

        identity.Metadata.SetItem("")

        ' Records the metadata source on the identity, then copies each non-empty MetadataValue1
        ' to MetadataValue5 under the key GetMetadataKey derives from that source and index.
        identity.Metadata.SetItem("", columnInfo.MetadataSource)

        If Not String.IsNullOrEmpty(columnInfo.MetadataValue1) Then

            identity.Metadata.SetItem(GetMetadataKey(columnInfo.MetadataSource, 1), columnInfo.MetadataValue1)

        End If

        If Not String.IsNullOrEmpty(columnInfo.MetadataValue2) Then

            identity.Metadata.SetItem(GetMetadataKey(columnInfo.MetadataSource, 2), columnInfo.MetadataValue2)

        End If

        If Not String.IsNullOrEmpty(columnInfo.MetadataValue3) Then

            identity.Metadata.SetItem(GetMetadataKey(columnInfo.MetadataSource, 3), columnInfo.MetadataValue3)

        End If

        If Not String.IsNullOrEmpty(columnInfo.MetadataValue4) Then

            identity.Metadata.SetItem(GetMetadataKey(columnInfo.MetadataSource, 4), columnInfo.MetadataValue4)

        End If

        If Not String.IsNullOrEmpty(columnInfo.MetadataValue5) Then

            identity.Metadata.SetItem(GetMetadataKey(columnInfo.MetadataSource, 5), columnInfo.MetadataValue5)

        End If

        Return True

    End Function

    ''' <summary>
    ''' Maps a metadata source and a 1-based position to a metadata key. Sources define different
    ''' numbers of positions. Any unlisted source or position returns Nothing.
    ''' </summary>
    Private Function GetMetadataKey(metadataSource As String, index As Integer) As String

        Select Case metadataSource

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                    Case 5
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                End Select

            ' A Case with no statements does not fall through to the next Case in Visual Basic.
            ' These sources leave the Select and return Nothing.
            Case ""

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                End Select

            Case ""

                Select Case index
                    Case 1
                        Return ""
                    Case 2
                        Return ""
                    Case 3
                        Return ""
                    Case 4
                        Return ""
                End Select

            Case ""

            Case ""

        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Gives each row of the table the actors of the rows listed in its ReferencedBy cell,
    ''' including actors found further along those rows' reference chains. For example, a
    ''' property-set row referenced by two elements receives both elements' actor keys. Tables
    ''' without the ReferencedBy column are skipped.
    ''' </summary>
    Private Sub CreateActors(table As DataCube.DataModel.Table)

        Dim referencingColumn As DataCube.DataModel.Columns.ReferenceListColumn
        Dim referencingIdentity As DataCube.Identification.SemanticIdentity

        referencingIdentity = Libraries.DC.Identities.GetIdentity(Identifiers.ReferencedBy, table.Model)

        If Not table.Columns.Contains(referencingIdentity.Key) Then

            Exit Sub

        End If

        ' The cast assumes the ReferencedBy column is a ReferenceListColumn. A different column
        ' type would throw.
        referencingColumn = DirectCast(table.Columns(referencingIdentity.Key), DataCube.DataModel.Columns.ReferenceListColumn)

        For Each row As DataCube.DataModel.Row In table.Rows

            Dim referencingCell As DataCube.DataModel.Cell = row.Cells.Item(referencingColumn.Key)

            ' Only cells in Normal status are read. Rows with any other status gain no actors.
            If (referencingCell.Status = DataCube.DataModel.CellStatus.Normal) Then

                Dim x As DataCube.DataModel.CellValues.ReferenceValueList = DirectCast(referencingCell.Value, DataCube.DataModel.CellValues.ReferenceValueList)

                For Each value As DataCube.DataModel.CellValues.ReferenceValue In x

                    ' References that the model helper cannot resolve to a row are skipped.
                    Dim referencedRow As DataCube.DataModel.Row = table.Model.Helper.GetTableRow(value)

                    If referencedRow IsNot Nothing Then

                        ' A fresh collection per referenced row. AddActor receives each key of
                        ' that row's chain once from this collection.
                        Dim actorKeys As New DataCube.Query.ActorKeyCollection

                        ReadRowActorKeys(referencedRow, actorKeys)

                        If actorKeys.Count > 0 Then

                            For Each actorKey As DataCube.Identification.ActorKey In actorKeys

                                row.ReferenceGeometry.AddActor(actorKey)

                            Next

                        End If

                    End If

                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Copies the row's own actor keys without duplicates, then walks the rows it references. The
    ''' visited set is reset here, so cycle protection covers one walk only.
    ''' </summary>
    Private Sub ReadRowActorKeys(row As DataCube.DataModel.Row, ByRef actorKeys As DataCube.Query.ActorKeyCollection)

        Dim actorKey As DataCube.Identification.ActorKey

        For Each actorKey In row.ReferenceGeometry.ActorKeys

            If Not actorKeys.Contains(actorKey) Then

                actorKeys.Add(actorKey)

            End If

        Next

        ' Cleared before the row is added, so rows seen in the previous walk do not block this
        ' one. Marking the start row stops a cycle from returning to it.
        _visitedRows.Clear()

        _visitedRows.Add(row)

        ReadReferencedRowActorKeys(row, actorKeys)

    End Sub

    ''' <summary>
    ''' Depth-first walk over the rows reached through the reference column, collecting each row's
    ''' actor keys without duplicates. Recursion depth grows with the length of the reference chain.
    ''' </summary>
    Private Sub ReadReferencedRowActorKeys(row As DataCube.DataModel.Row, ByRef actorKeys As DataCube.Query.ActorKeyCollection)

        Dim referencingColumn As DataCube.DataModel.ColumnBase = Nothing
        Dim referencedRows As DataCube.Query.RowCollection
        Dim actorKey As DataCube.Identification.ActorKey

        referencingColumn = row.Table.Columns("")

        referencedRows = Nothing

        ' Rows without the reference column, or whose referenced rows cannot be read, end the walk
        ' at that point.
        If referencingColumn IsNot Nothing AndAlso row.Helper.TryGetReferencedRows(referencingColumn.Key, referencedRows) Then

            For Each referencedRow As DataCube.DataModel.Row In referencedRows

                ' HashSet.Add returns false for a row already seen, so each row is read once and
                ' cycles cannot recurse forever.
                If Not _visitedRows.Add(referencedRow) Then Continue For

                For Each actorKey In referencedRow.ReferenceGeometry.ActorKeys

                    If Not actorKeys.Contains(actorKey) Then

                        actorKeys.Add(actorKey)

                    End If

                Next

                ReadReferencedRowActorKeys(referencedRow, actorKeys)

            Next

        End If

    End Sub

#Region "Misc"

    ''' <summary>
    ''' For each table with a ReferencedBy column, writes two cells per row: the plain name of the
    ''' referenced table and a display name read from the referenced row. Both are filled only when
    ''' the row has exactly one reference. Afterwards, when merging is on, actors are propagated for
    ''' the property-set and classification tables.
    ''' </summary>
    Private Sub CreateReferences(model As DataCube.DataModel.Model)

        Dim referencingIdentity As DataCube.Identification.SemanticIdentity
        Dim referencedTableIdentity As DataCube.Identification.SemanticIdentity
        Dim referencedNameIdentity As DataCube.Identification.SemanticIdentity

        Dim referenceColumn As DataCube.DataModel.Columns.ReferencedByColumn
        Dim referencedTableColumn As DataCube.DataModel.ColumnBase
        Dim referencedNameColumn As DataCube.DataModel.ColumnBase
        Dim valueList As DataCube.DataModel.CellValues.ReferenceValueList
        Dim referencedRow As DataCube.DataModel.Row
        Dim referencedTableName As String
        Dim referencedName As String
        Dim sourceIdentityName As String
        Dim firstValue As String
        Dim secondValue As String
        Dim dcTable As DataCube.DataModel.Table

        referencingIdentity = Libraries.DC.Identities.GetIdentity("ReferencedBy", model)

        referencedTableIdentity = Libraries.DC.Identities.GetIdentity("", model)

        referencedNameIdentity = Libraries.DC.Identities.GetIdentity("", model)

        'Iterate through all tables
        For Each dcTable In model.Tables

            'Check if has referencing identity
            If dcTable.Columns.Contains(referencingIdentity.Key) Then

                referenceColumn = DirectCast(dcTable.Columns(referencingIdentity.Key), DataCube.DataModel.Columns.ReferencedByColumn)

                ' Assumes the referenced-table and referenced-name columns exist wherever the
                ' ReferencedBy column does.
                referencedTableColumn = dcTable.Columns(referencedTableIdentity.Key)

                referencedNameColumn = dcTable.Columns(referencedNameIdentity.Key)

                For Each referencingRow As DataCube.DataModel.Row In dcTable.Rows

                    ' Reset per row so one row's names never carry over to the next.
                    referencedTableName = ""

                    referencedName = ""

                    ' Rows whose ReferencedBy cell is not Normal, or whose list is empty, still
                    ' get cells, holding these reset values.
                    If referencingRow.Cells.Item(referenceColumn.Key).Status = DataCube.DataModel.CellStatus.Normal Then

                        valueList = DirectCast(referencingRow.Cells.Item(referenceColumn.Key).Value, DataCube.DataModel.CellValues.ReferenceValueList)

                        Select Case valueList.Count

                            Case 0

                            Case 1

                                ' A single reference is resolved through the model helper, which
                                ' returns Nothing when the target row cannot be found.
                                referencedRow = model.Helper.GetTableRow(valueList.First)

                                If referencedRow Is Nothing Then

                                    referencedTableName = ""

                                Else

                                    referencedTableName = Libraries.IFC2x3.Identities.GetPlainName(referencedRow.Table.Name, True)

                                    ' The display name is chosen by the name of the referenced
                                    ' table's source identity. A source not listed leaves the name
                                    ' at its reset value.
                                    sourceIdentityName = referencedRow.Table.Identities.SourceIdentity.Name

                                    Select Case sourceIdentityName

                                        Case ""

                                            referencedName = GetCellStringValue(referencedRow, "")

                                        Case ""

                                            referencedName = GetCellStringValue(referencedRow, "")

                                        Case ""

                                            referencedName = GetCellStringValue(referencedRow, "")

                                        Case ""

                                            referencedName = GetCellStringValue(referencedRow, "")

                                        ' Two columns make up this name. With both present they
                                        ' are combined by the format. With only the first, the
                                        ' first is used. With the first empty, the second is used
                                        ' as is. Example: first "A" and second empty gives "A".
                                        Case ""

                                            firstValue = GetCellStringValue(referencedRow, "")

                                            secondValue = GetCellStringValue(referencedRow, "")

                                            If Not String.IsNullOrEmpty(firstValue) Then

                                                If Not String.IsNullOrEmpty(secondValue) Then

                                                    secondValue = String.Format("", firstValue, secondValue)

                                                Else

                                                    secondValue = firstValue

                                                End If

                                            End If

                                            referencedName = secondValue

                                    End Select

                                End If

                            Case Else

                                referencedTableName = ""

                        End Select

                    End If

                    ' Cells are added for every referencing row, including rows without a resolved
                    ' reference.
                    referencingRow.Cells.Add(referencedTableColumn.Key, referencedTableName)

                    referencingRow.Cells.Add(referencedNameColumn.Key, referencedName)

                Next

            End If

        Next

        ' Runs after every table's columns and reference cells exist, so the walk sees the final
        ' tables.
        If _mergeColumns Then

            dcTable = model.Tables.Item("IfcPropertySet")

            If dcTable IsNot Nothing Then CreateActors(dcTable)

        End If

        If _mergeColumns Then

            dcTable = model.Tables.Item("IfcClassification")

            If dcTable IsNot Nothing Then CreateActors(dcTable)

        End If

    End Sub

    ''' <summary>
    ''' Reads a string cell by MVD identity. It returns "N/A" when the column is absent, is not a
    ''' String column, or the cell is not Normal. The absence check relies on the column indexer
    ''' returning Nothing for a missing key.
    ''' </summary>
    Private Function GetCellStringValue(row As DataCube.DataModel.Row, columnIdentity As String) As String

        Dim identityColumn As DataCube.DataModel.ColumnBase
        Dim identity As DataCube.Identification.SemanticIdentity

        identity = Libraries.MVD.Identities.GetIdentity(columnIdentity, row.Table.Model)

        identityColumn = row.Table.Columns(identity.Key)

        'Check if column exists
        If identityColumn Is Nothing Then Return "N/A"

        If identityColumn.ColumnType <> DataCube.DataModel.Columns.ColumnType.String Then Return "N/A"

        Dim cell As DataCube.DataModel.Cell = row.Cells.Item(identityColumn.Key)

        If cell.Status <> DataCube.DataModel.CellStatus.Normal Then Return "N/A"

        Return DirectCast(cell.Value, DataCube.DataModel.CellValues.StringValue).Value

    End Function

    ''' <summary>
    ''' True as soon as the table carries any listed identity, checked in order. Such tables are not
    ''' given the flat classification.
    ''' </summary>
    Private Function IsFlatSchemaTable(table As DataCube.DataModel.Table) As Boolean

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then Return True

        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then Return True

        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then Return True

        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then Return True

        If table.Identities.Contains(Libraries.IFC2x3.Identities.GetEntityIdentityKey("")) Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        If table.Identities.Contains("") Then Return True

        Return False

    End Function

#End Region

#End Region

#Region "IWithModuleConfiguration Implementation"

    ''' <summary>
    ''' Returns the module's configuration.
    ''' </summary>
    ''' <value>The module's configuration.</value>
    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get

            ' Created on first read so the host can fill the configuration before Process. Process
            ' reads the field directly, so without that read it sees Nothing and keeps merging
            ' enabled.
            If _configuration Is Nothing Then Me._configuration = New ModuleConfiguration

            Return Me._configuration

        End Get
    End Property

#End Region

End Class
