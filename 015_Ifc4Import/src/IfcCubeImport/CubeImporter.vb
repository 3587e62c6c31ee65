' Builds a data-cube model from an IFC model that an engine has loaded, one row per engine
' instance, with each cell filled from that instance's attributes. ProcessRows holds the work. It
' prepares the tables, geometry buffers, classifications and reference geometry, then walks every
' engine instance. Each instance's entity type picks a table, a row is resolved for it, and each
' mapped column is filled by a helper chosen from the column's aggregation and value type. The
' fields tie the helpers together: the engine model handle, the maps from entity handles to tables
' and from columns to attribute handles, and the exclusion sets that AddTableNames fills. Model
' events are suspended for the walk, and afterwards the references that were gathered go into the
' row that the caller passed in.
Imports System.Collections.ObjectModel
Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports DataCubeInterop
Imports IfcGeometryImport
Imports ColumnModel


Namespace IfcCubeImport
Partial Friend Class CubeImporter
    Implements IWithProgressReporting
    Dim _model As Model
    ''' <summary>
    ''' Sets the total that progress is reported against during the instance walk, and picks how
    ''' often that report fires.
    ''' </summary>
    Dim _cellIndex As Integer
    Dim _description As String
    ''' <summary>
    ''' Engine handle for the loaded model, passed to every entity lookup and instance iteration.
    ''' </summary>
    Dim _modelHandle As Long
    Dim _contextTypeA As Long
    Dim ContextTable As Table
    Dim _options As GeometryImportOptions
    Dim _actorIdentity As IdentityBase
    ''' <summary>
    ''' This set and the next two are filled together by AddTableNames, so one excluded table
    ''' appears by key, by name and by engine entity handle.
    ''' </summary>
    Dim _excludedTableKeys As HashSet(Of TableKey)
    Dim _excludedTableNames As HashSet(Of String)
    Dim _excludedEntityHandles As HashSet(Of Long)
    ''' <summary>
    ''' Keyed by table source key; when the reinforcement option is on, tables with no entry here
    ''' lose AllowReferencedBy.
    ''' </summary>
    Dim _excludedTables As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Maps an engine entity-type handle to its table; instances whose type has no entry are
    ''' skipped by the walk.
    ''' </summary>
    Dim _tablesByHandle As Dictionary(Of Long, Table)
    ''' <summary>
    ''' Only columns with an entry here are filled; the value is the attribute handle handed to the
    ''' cell helpers.
    ''' </summary>
    Dim _columnHandles As Dictionary(Of ColumnBase, Long)
    ''' <summary>
    ''' Only the presence of a key is read here; entity types listed in this map have their rows
    ''' added to the reference list.
    ''' </summary>
    Dim _hasReferenceFlags As Dictionary(Of Long, Boolean)
    ''' <summary>
    ''' Only the presence of a key is read; listed entity types go through ProcessEntityAggregate.
    ''' </summary>
    Dim _classifiedEntityFlags As Dictionary(Of Long, Boolean)


    ''' <summary>
    ''' Does nothing unless the skip-opening-geometry option is set; otherwise it resolves one
    ''' identity for the model and adds a String column for it to each table that lacks the named
    ''' column.
    ''' </summary>
    Private Sub AddIdentityColumns(ByVal model As Model)

        If Not _options.GetSkipOpeningGeometry Then Exit Sub

        _actorIdentity = DC.Identities.GetIdentity(FeatureFlags.StringLookup.GetString(36726), model)

        For Each t In model.Tables
            If Not t.Columns.Contains(FeatureFlags.StringLookup.GetString(36756)) Then t.Columns.Add(_actorIdentity, ColumnType.String)
        Next

    End Sub

    ''' <summary>
    ''' HashSet.Add ignores duplicates, so recording the same table twice leaves all three sets
    ''' unchanged; the entity handle comes from the engine by the table's source key.
    ''' </summary>
    Private Sub AddTableNames(ByVal table As Table)
        _excludedTableKeys.Add(table.Key)
        _excludedTableNames.Add(table.Name)
        _excludedEntityHandles.Add(IfcEngine.sdaiGetEntity(_modelHandle, table.SourceIdentity.SourceKey))
        Belritro.simplebim.Developer.Core.Application.ReportInformation(String.Format(FeatureFlags.StringLookup.GetString(36698), table.Name))
    End Sub

    ''' <summary>
    ''' Fills _model from the engine instances, then adds to row, in the named column, a reference
    ''' list holding the rows of reference-bearing instances in the order the walk met them.
    ''' </summary>
    Private Sub ProcessRows(ByVal tables As Dictionary(Of String, Table), ByVal row As Row)
        Dim aggregateEntity9 As Long
        Dim isAggregateEntity As Boolean
        ' The whole import runs only when this flag is enabled; otherwise the method returns
        ' without touching row or the model.
        If FeatureFlags.StringLookup.IsEnabled(172) Then
            Dim aggregateEntity3, aggregateEntity6 As Long
            Dim column As ColumnBase
            Dim progressCounter As Integer
            Dim cruncher As PolygonCruncherWrapper.MyPolygonCruncher
            Dim aggregateEntity8, aggregateEntity7 As Long
            Dim tableName, sourceKey As String
            Dim entityType, instanceInfo As Long
            Dim enumerationAttributes As ReadOnlyDictionary(Of String, ReadOnlyCollection(Of String))
            Dim skipProcessing As Boolean = False
            If skipProcessing Then
                _options.SetImportFaces(False)
            End If
            Dim aggregateEntity2, instance As Long
            Dim hierarchyClassificationKey As ClassificationKey
            Dim hierarchyKey As String
            Dim aggregateEntity4 As Long
            Dim itemKeyIndex As Dictionary(Of ItemKeyTable.RecordCollection, ReferenceGeometryItemKey)
            Dim referenceColumn As ColumnBase
            Dim referenceValues As ReferenceValueList
            Dim instanceHandle, lineNumber As Long
            Dim processedCount, reportInterval As Integer
            Dim aggregateEntity1 As Long
            Dim aggregateCells, inverseCells As Dictionary(Of InstanceKey, ColumnCell)
            Dim semanticIdentities As Dictionary(Of String, SemanticIdentity)
            Dim nameIndices As Dictionary(Of String, Integer)
            Dim classification As SemanticClassification
            Dim entityRow As Row
            Dim geometryIndex As Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))()
            Dim geometryEntityB, geometryEntityC, geometryEntityA, aggregateEntity5 As Long
            Dim currentTable As Table = Nothing
            processedCount = 0
            progressCounter = 0
            ' The upper bound 254 gives 255 slots, each starting as Nothing, and the array is
            ' passed to BuildGeometryIndex.
            geometryIndex = New Dictionary(Of Long, Dictionary(Of ArrayKeys.ArrayKey, ReferenceGeometryItemKey))(254) {}
            itemKeyIndex = New Dictionary(Of ItemKeyTable.RecordCollection, ReferenceGeometryItemKey)()
            aggregateCells = New Dictionary(Of InstanceKey, ColumnCell)()
            inverseCells = New Dictionary(Of InstanceKey, ColumnCell)()
            nameIndices = New Dictionary(Of String, Integer)()
            semanticIdentities = New Dictionary(Of String, SemanticIdentity)()
            ' The cruncher is owned by this call: it is passed to every ResolveGeometryRow and
            ' disposed after the walk.
            cruncher = New PolygonCruncherWrapper.MyPolygonCruncher()
            Dim wasSuspended As Boolean
            Dim offsetX As Double = 0
            Dim offsetY As Double = 0
            Dim offsetZ As Double = 0
            CreateModelTables()
            ' The table maps and the instance count the loop below reads come from the tables just made.
            AllocateGeometryBuffers()
            DataCubeAccessors.LoadClassification(_model)
            Dim aggregateEntity10 As Long
            Dim hasReference, isClassified As Boolean
            Dim columnHandle As Long
            ' Entity handles are resolved by name once, so the loop compares numeric type handles
            ' rather than strings for every instance.
            geometryEntityA = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(36780))
            geometryEntityB = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(36822))
            geometryEntityC = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(36880))
            aggregateEntity1 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(36938))
            aggregateEntity2 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(36962))
            aggregateEntity4 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(36982))
            aggregateEntity3 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(37010))
            aggregateEntity5 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(37030))
            aggregateEntity6 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(37052))
            aggregateEntity7 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(37090))
            aggregateEntity8 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(37136))
            aggregateEntity10 = IfcEngine.sdaiGetEntity(_modelHandle, FeatureFlags.StringLookup.GetString(37184))
            ' These lookups are shared by every instance in the loop and are not rebuilt inside
            ' it.
            enumerationAttributes = IFC4.AttributeKeys.EnumerationAttributes(True)
            hierarchyKey = IFC4.Classifications.GetInheritanceHierarchyKey(FeatureFlags.StringLookup.GetString(37202))
            hierarchyClassificationKey = _model.Cube.Classifications(hierarchyKey).Key
            classification = DC.Classifications.GetClassificationIdentity(FeatureFlags.StringLookup.GetString(37226), _model)
            referenceValues = New ReferenceValueList()
            ' Records whether events were already suspended, so that only a suspension started
            ' here is resumed at the end and an outer caller's suspension stays in place.
            If _model.IsSuspendedEvents Then
                wasSuspended = True
            Else
                wasSuspended = False
                _model.SuspendEvents(False)
            End If
            InitializeTables()
            ImportReferenceGeometry()
            ' Offsets given in the options take precedence; otherwise TryImportReferenceGeometry
            ' may supply them; if neither does, all three stay 0, no metadata is written and
            ' ResolveGeometryRow still receives zeros.
            If _options.HasGeometryOffsets() Then
                offsetX = _options.GetGeometryOffsets()(0)
                offsetY = _options.GetGeometryOffsets()(1)
                offsetZ = _options.GetGeometryOffsets()(2)
                DC.Metadata.SetGeometry3DOffsetValue(_model.Metadata, New Belritro.simplebim.Developer.Core.Math.Double.Vector3(offsetX, offsetY, offsetZ))
            ElseIf TryImportReferenceGeometry(offsetX, offsetY, offsetZ) Then
                DC.Metadata.SetGeometry3DOffsetValue(_model.Metadata, New Belritro.simplebim.Developer.Core.Math.Double.Vector3(offsetX, offsetY, offsetZ))
            End If
            reportInterval = 0
            ' For example, 25,000 gives a report every 100 instances, 150,000 every 1,000 and
            ' 500,000 every 5,000.
            If _cellIndex < 30000 Then
                reportInterval = 100
            ElseIf _cellIndex < 300000 Then
                reportInterval = 1000
            Else
                reportInterval = 5000
            End If
            RaiseEvent ProgressSectionStarted(30, 60)
            If _options.GetReinforcementCircleSegments() Then
                ' This reuses currentTable as the loop variable; the walk below overwrites it
                ' through TryGetValue before reading it.
                For Each currentTable In _model.Tables
                    If Not _excludedTables.ContainsKey(currentTable.SourceIdentity.SourceKey) Then
                        currentTable.AllowReferencedBy = False
                    End If
                Next
            End If
            ' entityType and instanceInfo are filled by the iteration call, so they are reset
            ' before each call; the walk starts from 0 and stops when the call returns 0.
            entityType = 0
            instanceInfo = 0
            itemKeyIndex.Clear()
            BuildGeometryIndex(geometryIndex, geometryEntityA, geometryEntityB, geometryEntityC)
            ' Geometry classes are configured only when geometry import is not switched off.
            If Not _options.GetNoGeometry() Then
                GeometryLoader.ConfigureGeometryClasses(_modelHandle, _model)
            End If
            instance = IfcEngine.iterateOverInstances(_modelHandle, 0, entityType, instanceInfo)
            While instance <> 0
                ' Called for every instance, skipped ones included; reportInterval is passed in so
                ' the helper can throttle its output.
                ReportRemainingTime(FeatureFlags.StringLookup.GetString(37258), _cellIndex, processedCount, reportInterval, progressCounter)
                ' An instance is skipped when its type is excluded or has no table mapped to it.
                If Not ContainsExcludedEntity(entityType) AndAlso _tablesByHandle.TryGetValue(entityType, currentTable) Then
                    sourceKey = currentTable.SourceIdentity.SourceKey
                    tableName = currentTable.Name
                    ' Instances of this one named table only get AddInstanceRow; because Continue
                    ' While jumps past the advance at the loop's end, the reset and advance are
                    ' repeated here, and without them the same instance would be handled forever.
                    If Not skipProcessing AndAlso tableName = FeatureFlags.StringLookup.GetString(37318) Then
                        AddInstanceRow(instance, currentTable)
                        entityType = 0
                        instanceInfo = 0
                        instance = IfcEngine.iterateOverInstances(_modelHandle, instance, entityType, instanceInfo)
                        Continue While
                    End If
                    instanceHandle = instance
                    ' The STEP line number of the instance is passed to ResolveGeometryRow and to
                    ' the integer cells.
                    lineNumber = IfcEngine.internalGetP21Line(instanceHandle)
                    hasReference = False
                    isClassified = False
                    isAggregateEntity = False
                    hasReference = _hasReferenceFlags.ContainsKey(entityType)
                    isClassified = _classifiedEntityFlags.ContainsKey(entityType)
                    ' ResolveGeometryRow can return Nothing, and such an instance adds no
                    ' reference and no cells.
                    entityRow = ResolveGeometryRow(instanceHandle, currentTable, hasReference, lineNumber, entityType, geometryEntityA, geometryEntityB, geometryEntityC, cruncher, geometryIndex, itemKeyIndex, offsetX, offsetY, offsetZ)
                    If Not skipProcessing AndAlso entityRow IsNot Nothing Then
                        If hasReference Then
                            ' The reference is recorded before the cells are filled, so it is
                            ' collected for the outer row whatever the columns hold.
                            referenceValues.Add(entityRow.Reference)
                        End If
                        For Each column In entityRow.Table.Columns
                            columnHandle = 0
                            ' Columns with no attribute handle are left empty.
                            If _columnHandles.TryGetValue(column, columnHandle) Then
                                ' Dispatch is by aggregation first and then by value type; a
                                ' combination not listed, such as a Boolean or Logical list,
                                ' leaves that cell unset.
                                Select Case column.AggregationType
                                    Case AggregationType.Single
                                        Select Case column.ColumnType
                                            Case ColumnType.String
                                                AddEnumStringCell(column, entityRow, instanceHandle, enumerationAttributes, columnHandle)
                                            Case ColumnType.Double
                                                AddDoubleCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.MeasureValue
                                                AddMeasureCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Integer
                                                AddIntegerCell(column, entityRow, instanceHandle, columnHandle, lineNumber)
                                            Case ColumnType.Boolean
                                                AddBooleanCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Logical
                                                AddLogicalCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Reference
                                                AddReferenceCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Mixed
                                                PopulateCellFromValue(column, entityRow, instanceHandle, columnHandle)
                                        End Select
                                    Case AggregationType.List
                                        Select Case column.ColumnType
                                            Case ColumnType.String
                                                PopulateStringListCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Integer
                                                PopulateIntegerListCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Double
                                                PopulateDoubleListCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.MeasureValue
                                                PopulateMeasureListCell(column, entityRow, instanceHandle, columnHandle)
                                            Case ColumnType.Reference
                                                ' Reference list cells also receive the context
                                                ' entity type and its table from the fields.
                                                CollectReferenceCells(column, entityRow, instanceHandle, columnHandle, _contextTypeA, ContextTable)
                                            Case ColumnType.Mixed
                                                CollectStringAndDoubleCells(column, entityRow, instanceHandle, columnHandle)
                                        End Select
                                End Select
                            End If
                        Next
                        ' The type is counted as aggregate when it equals one of the handles
                        ' resolved before the walk.
                        If entityType = aggregateEntity1 OrElse entityType = aggregateEntity2 OrElse entityType = aggregateEntity3 OrElse entityType = aggregateEntity4 OrElse entityType = aggregateEntity5 OrElse entityType = aggregateEntity6 OrElse entityType = aggregateEntity7 OrElse entityType = aggregateEntity8 OrElse entityType = aggregateEntity9 OrElse entityType = aggregateEntity10 Then
                            isAggregateEntity = True
                        End If
                        ' Both aggregate passes can run for the same instance, and both share the
                        ' same cell, name and identity caches across the whole walk.
                        If hasReference OrElse isAggregateEntity Then
                            DataCubeAccessors.ProcessAggregateElements(instanceHandle, entityRow, classification, _model, False, _options.GetReadTypeObjects(), _options.GetEncoding(), aggregateCells, inverseCells, nameIndices, semanticIdentities)
                        End If
                        If isClassified Then
                            DataCubeAccessors.ProcessEntityAggregate(instanceHandle, entityRow, classification, _model, _options.GetEncoding(), aggregateCells, inverseCells, nameIndices, semanticIdentities)
                        End If
                    End If
                End If
                ' This is the normal advance for the next instance; the same reset happens here as
                ' before the first call.
                entityType = 0
                instanceInfo = 0
                instance = IfcEngine.iterateOverInstances(_modelHandle, instance, entityType, instanceInfo)
            End While
            ' The indexer must find the named column in the passed row's table, and the list
            ' gathered over the whole walk goes there as one cell.
            referenceColumn = row.Table.Columns(FeatureFlags.StringLookup.GetString(37352))
            row.Cells.Add(referenceColumn.Key, referenceValues)
            ' The caches are cleared and released once the walk is done, since they can grow with
            ' the instance count.
            geometryIndex = Nothing
            itemKeyIndex.Clear()
            itemKeyIndex = Nothing
            aggregateCells.Clear()
            aggregateCells = Nothing
            inverseCells.Clear()
            inverseCells = Nothing
            nameIndices.Clear()
            nameIndices = Nothing
            semanticIdentities.Clear()
            semanticIdentities = Nothing
            cruncher.Dispose()
            ' Events are resumed only if this method suspended them, which matches the check made
            ' before the tables were initialised.
            If Not wasSuspended Then
                _model.ResumeEvents()
            End If
        End If
    End Sub

End Class
End Namespace
