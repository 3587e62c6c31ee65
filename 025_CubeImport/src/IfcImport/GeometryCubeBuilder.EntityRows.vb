' Builds rows in the data cube from the instances of an IFC model opened in IfcEngine. A single
' pass asks the engine for one instance after another. Each instance whose type maps to a table
' becomes a row, and its cells are filled from its attributes according to the column's
' aggregation and type. Geometry-bearing types also get instanced actors and collected geometry
' and representation items. The pass depends on lookups prepared elsewhere in the partial class
' (_tablesByEntityId, _attributeIdByColumn and the flag dictionaries). Its dictionaries are shared
' across all instances, and model events stay suspended until a Finally block resumes them, but
' only if this method suspended them.
Option Explicit On
Option Strict On

Imports CubeImport
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Math.Double
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports PolygonCruncherWrapper
Imports CoreApplication = Belritro.simplebim.Developer.Core.Application

Namespace IfcImport
    Partial Friend Class GeometryCubeBuilder
        Implements IWithProgressReporting

        ''' <summary>
        ''' Creates one row per model instance that maps to a table, copies each mapped attribute
        ''' into a cell and collects geometry and representation items. It then stores the
        ''' regular-geometry row references in row. Nothing happens when the feature checked below is
        ''' disabled.
        ''' </summary>
        Private Sub FillRowFromIfcEntities(tables As Dictionary(Of String, Table), row As Row)
            ' Output slots for engine reads that return text pointers: single enumeration strings,
            ' single booleans, and ADB booleans and boolean enums. They are declared outside the
            ' feature check but are only used inside it, and each read overwrites its slot before
            ' the pointer is converted to a string.
            Dim enumPointer As Long
            Dim booleanPointer As Long
            Dim adbBooleanPointer As Long
            Dim adbEnumPointer As Long
            ' When this feature is disabled, the method leaves row and the model untouched.
            If StringResources.StringResources.IsEnabled(392) Then
                Dim actor As Actor3D
                Dim column As ColumnBase
                Dim cruncher As MyPolygonCruncher
                Dim rootTable As Table
                Dim pointTable As Table
                Dim vectorTable As Table
                Dim resourceTable As Table
                Dim currentTable As Table = Nothing
                ' Every enumeration text has this character trimmed from both ends, because STEP
                ' writes enumeration values between dots. TrimStart and TrimEnd remove repeated
                ' dots as well, so ".X." and "..X.." both become "X".
                Dim trimChar As Char
                Dim tableName As String
                Dim sourceKey As String
                Dim text As String
                ' The loop reads this value after each iterateOverInstances call as the type
                ' handle of the returned instance. It is the key into the flag dictionaries and
                ' into _tablesByEntityId, and it is compared with the entity handles resolved
                ' before the loop.
                Dim entityType As Long
                Dim iteratorState As Long
                Dim instance As Long
                Dim currentInstance As Long
                ' The instance's line number in the P21 (STEP) file. It is passed to AddRow,
                ' AddRowWithActor and BuildInstancedActor, and it appears in the out-of-range
                ' integer warning so the source line can be found.
                Dim p21Line As Long
                Dim memberIndex As Long
                Dim memberCount As Long
                Dim attributeId As Long
                ' A handle shared by single reference reads and every aggregate read. It is reset
                ' after each column, so a handle from one column is never carried into the next
                ' column's read.
                Dim attributeValue As Long = 0
                ' Receives each member handle of a reference aggregate. A zero handle means the
                ' member is skipped, not turned into a reference.
                Dim elementInstance As Long
                Dim enumerationAttributes As Dictionary(Of String, Boolean)
                Dim isCancelled As Boolean = False
                If isCancelled Then
                    _skipDuplicates = False
                End If
                Dim rootClassificationKey As ClassificationKey
                Dim hierarchyKey As String
                Dim classification As SemanticClassification
                Dim selectTypes As Dictionary(Of String, ColumnType)
                Dim regularGeometryColumn As ColumnBase
                Dim regularGeometryIds As ReferenceValueList
                Dim progressCount As Integer
                Dim progressInterval As Integer
                Dim progressStep As Integer
                ' An array of 255 similarity buckets (upper bound 254), allocated below with every
                ' slot Nothing. InitializeSimilarityBuckets receives it together with
                ' mappingEntity, and then every BuildInstancedActor call in the pass gets the same
                ' array. That lets actors built for later instances see the entries made for
                ' earlier ones.
                Dim similarGeometries As Dictionary(Of Long, Dictionary(Of SimilarReferenceGeometry, ReferenceGeometryItemKey))()
                Dim mappedItems As Dictionary(Of SimilarMappedItem, ReferenceGeometryItemKey)
                ' These two dictionaries, together with nameCounts and semanticIdentities, are
                ' passed to CollectGeometryItems and CollectRepresentations for every instance.
                ' They therefore build up over the whole pass rather than per row, and they are
                ' cleared only after the loop ends.
                Dim geometryItems As Dictionary(Of ClassificationWriter.ElementKey, ClassificationWriter.CellSpec)
                Dim representationItems As Dictionary(Of ClassificationWriter.ElementKey, ClassificationWriter.CellSpec)
                Dim nameCounts As Dictionary(Of String, Integer)
                Dim semanticIdentities As Dictionary(Of String, SemanticIdentity)
                Dim newRow As Row
                ' This starts as True so that if the Try fails before the suspension check, the
                ' Finally block does not resume events that this method never suspended.
                Dim eventsWereSuspended As Boolean = True
                Dim isRegularGeometry As Boolean
                Dim hasRepresentation As Boolean
                Dim isMappedLine As Boolean

                trimChar = "."c
                elementInstance = 0
                progressCount = 0
                progressStep = 0

                'Reference list for the mapped item classes
                similarGeometries = New Dictionary(Of Long, Dictionary(Of SimilarReferenceGeometry, ReferenceGeometryItemKey))(254) {}

                'Reference list for the mapped item coordinates
                mappedItems = New Dictionary(Of SimilarMappedItem, ReferenceGeometryItemKey)()

                geometryItems = New Dictionary(Of ClassificationWriter.ElementKey, ClassificationWriter.CellSpec)()
                representationItems = New Dictionary(Of ClassificationWriter.ElementKey, ClassificationWriter.CellSpec)()
                nameCounts = New Dictionary(Of String, Integer)()
                semanticIdentities = New Dictionary(Of String, SemanticIdentity)()

                ' The cruncher is created before the Try, so once the Try has started, the Finally
                ' block disposes it on every exit path, whether the method ends normally or
                ' through an exception.
                cruncher = New MyPolygonCruncher()
                Try

                ' All three offsets stay zero unless the placement matrix or TryGetOriginOffset
                ' provides a value. They are passed to every BuildInstancedActor call, so actor
                ' geometry and the offset stored in the metadata always use the same numbers.
                Dim offsetX As Double = 0.0
                Dim offsetY As Double = 0.0
                Dim offsetZ As Double = 0.0

                ' Each entity name is resolved once to the engine's type handle. The loop can then
                ' compare entityType with these handles directly instead of comparing names per
                ' instance. primaryEntity and resourceEntity go to AddRow, and resourceEntity also
                ' sends columns and references to resourceTable.
                Dim primaryEntity As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46492))
                Dim resourceEntity As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46510))
                Dim mappingEntity As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46552))
                ' These seven type handles are used only in the test before CollectGeometryItems.
                ' An instance of any of them has its geometry items collected even when it is not
                ' flagged as regular geometry.
                Dim geometryEntity1 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46594))
                Dim geometryEntity2 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46618))
                Dim geometryEntity3 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46638))
                Dim geometryEntity4 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46666))
                Dim geometryEntity5 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46686))
                Dim geometryEntity6 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46708))
                Dim geometryEntity7 As Long = IfcEngine.sdaiGetEntity(_modelHandle, StringResources.StringResources.GetString(46752))

                rootTable = Nothing
                pointTable = Nothing
                vectorTable = Nothing

                ' Collects the reference of each regular-geometry row as it is created. The list
                ' is written into row only after the loop, so it is complete at that point.
                regularGeometryIds = New ReferenceValueList()

                ' The suspension state is recorded before this method changes it. If events were
                ' already suspended by a caller, they are left suspended and not resumed in the
                ' Finally block, so the caller's suspension is respected.
                If _model.IsSuspendedEvents Then
                    eventsWereSuspended = True
                Else
                    eventsWereSuspended = False
                    _model.SuspendEvents(False)
                End If

                'Get IfcEnumeration dictionary
                enumerationAttributes = IFC2x3.Tables.GetEnumerationAttributeDictionary()

                'Get the first table(s)
                rootTable = _model.Tables(StringResources.StringResources.GetString(46770))
                ' Tables are looked up by names taken from the resources. rootTable, pointTable
                ' and vectorTable supply the columns cached below, and these must exist in the
                ' model before the pass starts.
                pointTable = _model.Tables(StringResources.StringResources.GetString(46818))
                vectorTable = _model.Tables(StringResources.StringResources.GetString(46870))

                ' Each DirectCast throws InvalidCastException if the named column exists with a
                ' different column class. The columns are stored in fields of the class, and
                ' nothing later in this method reads those fields directly.
                _referenceColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(46912)), ReferenceColumn)
                _booleanColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(46982)), BooleanColumn)
                _nameColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(47060)), StringColumn)
                _coordinateXColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(47150)), DoubleColumn)
                _coordinateYColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(47230)), DoubleColumn)
                _firstReferenceColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(47310)), ReferenceColumn)
                _secondReferenceColumn = DirectCast(rootTable.Columns(StringResources.StringResources.GetString(47390)), ReferenceColumn)
                _measureValueColumn = DirectCast(pointTable.Columns(StringResources.StringResources.GetString(47470)), MeasureValueListColumn)
                _doubleListColumn = DirectCast(vectorTable.Columns(StringResources.StringResources.GetString(47546)), DoubleListColumn)

                ' InitializePlacementMatrix must run before the test below, which reads elements 0
                ' to 2 of _placementMatrix as a translation.
                InitializePlacementMatrix()

                ' If any of the first three matrix elements is non-zero, they become the offset.
                ' For example, (1000, 0, 0) stores an offset of (1000, 0, 0) in the metadata. If
                ' all three are zero, TryGetOriginOffset is tried; if it also fails, the offsets
                ' stay zero and no metadata offset is written.
                If _placementMatrix(0) <> 0.0 OrElse _placementMatrix(1) <> 0.0 OrElse _placementMatrix(2) <> 0.0 Then
                    offsetX = _placementMatrix(0)
                    offsetY = _placementMatrix(1)
                    offsetZ = _placementMatrix(2)
                    DC.Metadata.SetGeometry3DOffsetValue(_model.Metadata, New Vector3(offsetX, offsetY, offsetZ))
                Else
                    If TryGetOriginOffset(offsetX, offsetY, offsetZ) Then
                        DC.Metadata.SetGeometry3DOffsetValue(_model.Metadata, New Vector3(offsetX, offsetY, offsetZ))
                    End If
                End If

                hierarchyKey = IFC2x3.Classifications.GetInheritanceHierarchyKey(StringResources.StringResources.GetString(47620))
                rootClassificationKey = _model.Cube.Classifications(hierarchyKey).Key
                ' This classification identity is passed to every CollectGeometryItems and
                ' CollectRepresentations call in the loop.
                classification = DC.Classifications.GetClassificationIdentity(StringResources.StringResources.GetString(47644), _model)

                selectTypes = IFC2x3.Tables.GetSelectTypeDictionary()
                progressInterval = 0
                ' The reporting interval grows with the instance count. For example, 20,000
                ' imported instances give an interval of 100, 50,000 give 1,000, and 300,000 or
                ' more give 5,000.
                If _importedCount < 30000 Then
                    progressInterval = 100
                ElseIf _importedCount < 300000 Then
                    progressInterval = 1000
                Else
                    progressInterval = 5000
                End If

                RaiseEvent ProgressSectionStarted(30, 60)

                ' When the hierarchy filter is on, every table whose source key is missing from
                ' _inverseSkipMap has AllowReferencedBy set to False. Tables found in the map keep
                ' their setting. The loop variable currentTable is reassigned by the instance loop
                ' before it is read again.
                If _buildHierarchyFilter Then
                    For Each currentTable In _model.Tables
                        If Not _inverseSkipMap.ContainsKey(currentTable.SourceIdentity.SourceKey) Then
                            currentTable.AllowReferencedBy = False
                        End If
                    Next
                End If

                'Regular geometries
                resourceTable = _model.Tables(StringResources.StringResources.GetString(47676))
                ' A new string column is added to resourceTable each time this runs, under an
                ' identity resolved from the resources, and is kept in _keyColumn.
                _keyColumn = resourceTable.Columns.Add(DirectCast(DC.Identities.GetIdentity(StringResources.StringResources.GetString(47708), _model), IdentityBase), ColumnType.String)

                entityType = 0
                iteratorState = 0
                ' Passing 0 as the previous instance starts the iteration at the model's first
                ' instance. Each later call passes the current instance to get the next one, and a
                ' return of 0 ends the loop.
                instance = IfcEngine.iterateOverInstances(_modelHandle, 0, entityType, iteratorState)

                mappedItems.Clear()
                ' The similarity buckets are prepared once per pass, before any instance is
                ' processed, because the first BuildInstancedActor call already reads them.
                InitializeSimilarityBuckets(similarGeometries, mappingEntity)

                ' The handles are initialized only when arrays are not skipped. This matches the
                ' only branch that calls BuildInstancedActor.
                ' The handles read the reference geometry's length unit, so the reference geometry
                ' is added first, with the unit the model's properties give.
                If Not _skipArrays Then
                    InitializeReferenceGeometry()
                    ClassificationWriter.InitializeHandles(_modelHandle, _model)
                End If

                ' ReportProgress is called once for every instance the engine returns, including
                ' instances that are skipped or produce no row.
                While instance <> 0
                    ReportProgress(StringResources.StringResources.GetString(47808), CInt(_importedCount), progressCount, progressInterval, progressStep)

                    ' An instance gets a row only if its type is not excluded by ContainsInstance
                    ' and has a table in _tablesByEntityId. Anything else falls through to the
                    ' iterator advance at the end of the loop body.
                    If Not ContainsInstance(entityType) AndAlso _tablesByEntityId.TryGetValue(entityType, currentTable) Then
                        sourceKey = currentTable.SourceIdentity.SourceKey
                        tableName = currentTable.Name

                        ' Instances of the table whose name matches this resource text are handed
                        ' whole to ImportInstance, with no row or cells created here.
                        If Not isCancelled AndAlso tableName = StringResources.StringResources.GetString(47868) Then
                            ImportInstance(instance, currentTable)
                            ' Continue While skips the advance at the end of the loop body, so
                            ' each early exit must advance the iterator itself. Without this, the
                            ' loop would process the same instance again indefinitely.
                            entityType = 0
                            iteratorState = 0
                            instance = IfcEngine.iterateOverInstances(_modelHandle, instance, entityType, iteratorState)
                            Continue While
                        End If

                        currentInstance = instance
                        newRow = Nothing

                        ' The P21 line is read once here, before any branch, because AddRow,
                        ' AddRowWithActor and BuildInstancedActor all take it.
                        p21Line = IfcEngine.internalGetP21Line(currentInstance)
                        isRegularGeometry = False
                        hasRepresentation = False

                        ' Membership in _buildingStoreyFlags marks regular geometry, and
                        ' membership in _entityFlags marks types whose representations are
                        ' collected after the cells are filled.
                        isRegularGeometry = _buildingStoreyFlags.ContainsKey(entityType)
                        hasRepresentation = _entityFlags.ContainsKey(entityType)
                        ' With _skipArrays set, no actor is ever built, so every mapped instance
                        ' gets a plain row. This matches the handle and reference geometry setup
                        ' that was skipped before the loop.
                        If _skipArrays Then
                            newRow = AddRow(currentTable, p21Line, entityType, primaryEntity, resourceEntity)
                        Else
                            isMappedLine = False
                            ' MatchesLine compares the instance type with mappingEntity. A match
                            ' sends the instance through BuildInstancedActor even when it is not
                            ' regular geometry, and the result is passed on as the last argument.
                            isMappedLine = MatchesLine(entityType, mappingEntity)

                            If isRegularGeometry OrElse isMappedLine Then
                                actor = Nothing
                                ' BuildInstancedActor fills actor. When it returns True, the
                                ' actor's Key links the new row to that actor. The shared
                                ' similarity buckets, mapped items and cruncher let repeated
                                ' geometry be recognized across instances.
                                If ClassificationWriter.BuildInstancedActor(currentInstance, currentTable, entityType, actor, _model, _modelHandle, _generateReferenceGeometry, CInt(_importMode), _keepSourceIds, similarGeometries, mappedItems, _skipDuplicates, cruncher, False, offsetX, offsetY, offsetZ, _useGeometryRanges, p21Line, isMappedLine) Then
                                    newRow = AddRowWithActor(currentTable, actor.Key, p21Line, entityType, primaryEntity, resourceEntity)
                                    ' With _mergeSameNames set, the same instance goes through
                                    ' BuildInstancedActor a second time, with the flag argument
                                    ' set to True instead of False, after its row exists. The
                                    ' result of this second call is not checked.
                                    If _mergeSameNames Then
                                        ClassificationWriter.BuildInstancedActor(currentInstance, currentTable, entityType, actor, _model, _modelHandle, _generateReferenceGeometry, CInt(_importMode), _keepSourceIds, similarGeometries, mappedItems, _skipDuplicates, cruncher, True, offsetX, offsetY, offsetZ, _useGeometryRanges, p21Line, isMappedLine)
                                    End If
                                Else
                                    ' If the actor cannot be built, the instance still gets a row,
                                    ' just without an actor key.
                                    newRow = AddRow(currentTable, p21Line, entityType, primaryEntity, resourceEntity)
                                End If
                            ElseIf Not isCancelled Then
                                newRow = AddRow(currentTable, p21Line, entityType, primaryEntity, resourceEntity)
                            Else
                                entityType = 0
                                iteratorState = 0
                                instance = IfcEngine.iterateOverInstances(_modelHandle, instance, entityType, iteratorState)
                                Continue While
                            End If
                        End If

                        ' Cells are filled only when a row was actually created. The
                        ' regular-geometry reference is taken from that new row.
                        If Not isCancelled AndAlso newRow IsNot Nothing Then

                            If isRegularGeometry Then
                                ' The references are collected here and written as one list into row
                                ' after the loop.
                                regularGeometryIds.Add(newRow.Reference)
                            End If

                            ' Every column of the instance's table is visited. Each column's
                            ' mapped attribute is read by aggregation type and then column type,
                            ' and combinations that are not handled add no cell.
                            For Each column In currentTable.Columns
                                attributeId = 0

                                ' For resource-entity instances, the For Each variable is replaced
                                ' by the resourceTable column with the same source key. The
                                ' attribute-id lookup and the cell key then both refer to the
                                ' resourceTable column.
                                If entityType = resourceEntity Then
                                    column = resourceTable.Columns(column.SourceIdentity.Key)
                                End If

                                ' Columns with no attribute id in _attributeIdByColumn have no
                                ' source attribute and are skipped, leaving no cell.
                                If Not _attributeIdByColumn.TryGetValue(column, attributeId) Then
                                    Continue For
                                End If

                                Select Case column.AggregationType
                                    Case AggregationType.Single
                                        Select Case column.ColumnType
                                            Case ColumnType.String
                                                If enumerationAttributes.ContainsKey(column.Identities.SourceIdentity.SourceKey) Then
                                                    ' Enumeration attributes are read as Unicode text. A
                                                    ' zero return (unset attribute) or empty text adds
                                                    ' no cell. Because the emptiness check comes before
                                                    ' trimming, a value made only of dots adds an empty
                                                    ' string.
                                                    If IfcEngine.sdaiGetAttr(currentInstance, attributeId, sdaiUNICODE, enumPointer) <> 0 Then
                                                        text = ClassificationWriter.UnicodePointerToString(enumPointer)
                                                        If Not String.IsNullOrEmpty(text) Then
                                                            text = text.TrimEnd(trimChar)
                                                            text = text.TrimStart(trimChar)

                                                            newRow.Cells.Add(column.Key, text)
                                                        End If
                                                    End If
                                                Else
                                                    ' Non-enumeration strings go through ReadAttribute,
                                                    ' which also takes _keepSourceIds. Whitespace-only
                                                    ' text adds no cell, and other text is stored
                                                    ' trimmed on both sides.
                                                    Dim attributeText As String = ClassificationWriter.ReadAttribute(currentInstance, attributeId, _keepSourceIds)
                                                    If Not String.IsNullOrWhiteSpace(attributeText) Then
                                                        newRow.Cells.Add(column.Key, attributeText.Trim())
                                                    End If
                                                End If

                                            Case ColumnType.Double
                                                Dim doubleValue As Double = 0.0
                                                ' A non-zero return from sdaiGetAttr means the
                                                ' attribute holds a value. An unset attribute
                                                ' returns 0 and adds no cell, not a zero.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiREAL, doubleValue) <> 0 Then
                                                    newRow.Cells.Add(column.Key, doubleValue)
                                                End If

                                            Case ColumnType.MeasureValue
                                                Dim measureValue As Double = 0.0
                                                ' The same REAL read as a Double column, with the
                                                ' value wrapped in MeasureValue. An unset attribute
                                                ' likewise adds no cell.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiREAL, measureValue) <> 0 Then
                                                    newRow.Cells.Add(column.Key, New MeasureValue(measureValue))
                                                End If

                                            Case ColumnType.Integer
                                                Dim integerValue As Long = 0
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, sdaiINTEGER, integerValue) <> 0 Then
                                                    ' The attribute is read into a Long so that values
                                                    ' beyond Integer range can be detected before CInt.
                                                    ' For example, 3,000,000,000 exceeds 2,147,483,647.
                                                    ' It is reported with its P21 line, table and
                                                    ' column, and stored as Failed instead of a
                                                    ' number.
                                                    If integerValue > Integer.MaxValue OrElse integerValue < Integer.MinValue Then
                                                        CoreApplication.ReportWarning(String.Format(StringResources.StringResources.GetString(47902), p21Line, column.Table.Name, column.Name, integerValue))
                                                        newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                    Else
                                                        newRow.Cells.Add(column.Key, CInt(integerValue))
                                                    End If
                                                End If

                                            Case ColumnType.Boolean
                                                ' A boolean is read as text and compared with one
                                                ' resource text. That text gives True, and any other
                                                ' text, including unexpected ones, gives False, so a
                                                ' cell is always added when the attribute is set.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, sdaiUNICODE, booleanPointer) <> 0 Then
                                                    Dim booleanText As String = ClassificationWriter.UnicodePointerToString(booleanPointer)
                                                    If booleanText = StringResources.StringResources.GetString(47986) Then
                                                        newRow.Cells.Add(column.Key, True)
                                                    Else
                                                        newRow.Cells.Add(column.Key, False)
                                                    End If
                                                End If

                                            Case ColumnType.Logical
                                                Dim logicalText As String = String.Empty
                                                ' Logical attributes are read as text through
                                                ' ReadAttribute rather than as a typed value, so
                                                ' they can be compared with the resource texts
                                                ' below.
                                                logicalText = ClassificationWriter.ReadAttribute(currentInstance, attributeId, _keepSourceIds)
                                                ' Empty text leaves no cell. The three recognized
                                                ' texts map to True, False and Unknown. Any other
                                                ' text raises a warning with the text, attribute id
                                                ' and table name, and stores Failed.
                                                If Not String.IsNullOrEmpty(logicalText) Then
                                                    Select Case logicalText
                                                        Case StringResources.StringResources.GetString(47996)
                                                            newRow.Cells.Add(column.Key, LogicalType.[True])
                                                        Case StringResources.StringResources.GetString(48006)
                                                            newRow.Cells.Add(column.Key, LogicalType.[False])
                                                        Case StringResources.StringResources.GetString(48016)
                                                            newRow.Cells.Add(column.Key, LogicalType.Unknown)
                                                        Case Else
                                                            CoreApplication.ReportWarning(String.Format(StringResources.StringResources.GetString(48026), logicalText, attributeId, column.Table.Name))
                                                            newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                    End Select
                                                End If

                                            Case ColumnType.Reference
                                                attributeValue = 0
                                                ' The attribute is read as an instance handle. Its
                                                ' type decides the target table: the resource entity
                                                ' goes to resourceTable, other types to their mapped
                                                ' table, and unmapped or excluded types add no cell.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiINSTANCE, attributeValue) <> 0 Then
                                                    Dim referencedType As Long = 0
                                                    referencedType = IfcEngine.sdaiGetInstanceType(attributeValue)

                                                    If Not ContainsInstance(referencedType) Then
                                                        Dim referencedTable As Table = Nothing
                                                        If referencedType = resourceEntity Then
                                                            referencedTable = resourceTable
                                                            ' The reference pairs the target table's key with
                                                            ' GetRowKey of the referenced instance handle, so
                                                            ' the target is identified from the handle alone.
                                                            newRow.Cells.Add(column.Key, New ReferenceValue(referencedTable.Key, GetRowKey(attributeValue)))
                                                        ElseIf _tablesByEntityId.TryGetValue(referencedType, referencedTable) Then
                                                            newRow.Cells.Add(column.Key, New ReferenceValue(referencedTable.Key, GetRowKey(attributeValue)))
                                                        End If
                                                    End If
                                                End If

                                            Case ColumnType.Mixed
                                                Dim adbValue As Long = 0
                                                Dim adbLong As Long = 0
                                                Dim adbDouble As Double = 0.0
                                                ' A select value is read as an ADB handle, and a
                                                ' zero handle leaves no cell. ADB types below 0 or
                                                ' above sdaiUNICODE are ignored without a warning.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, sdaiADB, adbValue) <> 0 AndAlso adbValue <> 0 Then
                                                    Dim adbType As Long = IfcEngine.sdaiGetADBType(adbValue)
                                                    If adbType <= sdaiUNICODE AndAlso adbType >= 0 Then
                                                        Select Case adbType
                                                            Case sdaiBOOLEAN
                                                                ' An ADB boolean is read as text. One resource text
                                                                ' gives False and another gives True, while any
                                                                ' other text adds no cell. An existing cell for the
                                                                ' column is never replaced.
                                                                IfcEngine.sdaiGetADBValue(adbValue, sdaiUNICODE, adbBooleanPointer)
                                                                Dim adbBooleanText As String = ClassificationWriter.UnicodePointerToString(adbBooleanPointer)
                                                                If Not newRow.Cells.Contains(column.Key) Then
                                                                    If adbBooleanText = StringResources.StringResources.GetString(48104) Then
                                                                        newRow.Cells.Add(column.Key, False, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                    ElseIf adbBooleanText = StringResources.StringResources.GetString(48114) Then
                                                                        newRow.Cells.Add(column.Key, True, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                    End If
                                                                End If

                                                            Case sdaiENUM
                                                                Dim typePath As String = String.Empty
                                                                ' The type path at index 0 decides how an ADB enum
                                                                ' is read. Only the compared copy is upper-cased, so
                                                                ' the path stored with the cell keeps the case the
                                                                ' engine returned.
                                                                typePath = ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0))
                                                                ' Enums whose type path matches this text are
                                                                ' treated as logicals. For example, a member
                                                                ' matching the first text stores LogicalType.True
                                                                ' with its type path, unless the column already has
                                                                ' a cell.
                                                                If typePath.ToUpper() = StringResources.StringResources.GetString(48124) Then
                                                                    IfcEngine.sdaiGetADBValue(adbValue, sdaiUNICODE, adbLong)
                                                                    Dim logicalEnumText As String = ClassificationWriter.UnicodePointerToString(adbLong)
                                                                    ' Six texts are accepted: two map to True, two to
                                                                    ' False and two to Unknown. Anything else raises a
                                                                    ' warning naming the text, column and table, and
                                                                    ' stores Failed.
                                                                    Select Case logicalEnumText
                                                                        Case StringResources.StringResources.GetString(48148)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.[True], typePath)
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48158)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.[False], typePath)
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48168)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.Unknown, typePath)
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48178)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.[True], typePath)
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48184)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.[False], typePath)
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48190)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.Unknown, typePath)
                                                                            End If
                                                                        Case Else
                                                                            CoreApplication.ReportWarning(String.Format(StringResources.StringResources.GetString(48196), logicalEnumText, column.Name, column.Table.Name))
                                                                            newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                                    End Select
                                                                ElseIf typePath.ToUpper() = StringResources.StringResources.GetString(48274) Then
                                                                    IfcEngine.sdaiGetADBValue(adbValue, sdaiUNICODE, adbEnumPointer)
                                                                    Dim booleanEnumText As String = ClassificationWriter.UnicodePointerToString(adbEnumPointer)
                                                                    If Not newRow.Cells.Contains(column.Key) Then
                                                                        If booleanEnumText = StringResources.StringResources.GetString(48298) Then
                                                                            newRow.Cells.Add(column.Key, False, typePath)
                                                                        ElseIf booleanEnumText = StringResources.StringResources.GetString(48308) Then
                                                                            newRow.Cells.Add(column.Key, False, typePath)
                                                                        ElseIf booleanEnumText = StringResources.StringResources.GetString(48314) Then
                                                                            newRow.Cells.Add(column.Key, True, typePath)
                                                                        ElseIf booleanEnumText = StringResources.StringResources.GetString(48324) Then
                                                                            newRow.Cells.Add(column.Key, True, typePath)
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Any other enum is read as ANSI text, with its dots
                                                                    ' trimmed from both ends, and stored with its type
                                                                    ' path. Empty text adds no cell.
                                                                    Dim enumText As String = String.Empty
                                                                    IfcEngine.sdaiGetADBValue(adbValue, sdaiENUM, adbLong)
                                                                    enumText = ClassificationWriter.AnsiPointerToString(adbLong)
                                                                    If Not String.IsNullOrEmpty(enumText) Then
                                                                        enumText = enumText.TrimEnd(trimChar)
                                                                        enumText = enumText.TrimStart(trimChar)
                                                                        newRow.Cells.Add(column.Key, enumText, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                    End If
                                                                End If

                                                            Case sdaiINTEGER
                                                                ' The integer is read into a Long and converted with
                                                                ' CInt before being stored with its type path.
                                                                IfcEngine.sdaiGetADBValue(adbValue, sdaiINTEGER, adbLong)
                                                                newRow.Cells.Add(column.Key, CInt(adbLong), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))

                                                            Case sdaiLOGICAL
                                                                ' An ADB logical is read as Unicode text. Empty text
                                                                ' adds no cell, and the three recognized texts map
                                                                ' to True, False and Unknown, keeping any existing
                                                                ' cell.
                                                                IfcEngine.sdaiGetADBValue(adbValue, sdaiUNICODE, adbLong)
                                                                Dim logicalValueText As String = ClassificationWriter.UnicodePointerToString(adbLong)
                                                                If Not String.IsNullOrEmpty(logicalValueText) Then
                                                                    Select Case logicalValueText
                                                                        Case StringResources.StringResources.GetString(48330)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.[True], ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48340)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.[False], ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                            End If
                                                                        Case StringResources.StringResources.GetString(48350)
                                                                            If Not newRow.Cells.Contains(column.Key) Then
                                                                                newRow.Cells.Add(column.Key, LogicalType.Unknown, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                            End If
                                                                        Case Else
                                                                            CoreApplication.ReportWarning(String.Format(StringResources.StringResources.GetString(48360), logicalValueText, column.Name, column.Table.Name))
                                                                            newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                                    End Select
                                                                End If

                                                            Case sdaiREAL
                                                                ' The REAL value is stored as a plain Double with
                                                                ' its type path, not as a MeasureValue.
                                                                IfcEngine.sdaiGetADBValue(adbValue, IfcEngine.sdaiREAL, adbDouble)
                                                                newRow.Cells.Add(column.Key, adbDouble, ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))

                                                            Case sdaiSTRING
                                                                Dim adbText As String = String.Empty
                                                                ' String ADBs go through ReadAdbText with
                                                                ' _keepSourceIds. Whitespace-only results add no
                                                                ' cell, and other text is stored trimmed with its
                                                                ' type path.
                                                                adbText = ClassificationWriter.ReadAdbText(adbValue, _keepSourceIds)
                                                                If Not String.IsNullOrWhiteSpace(adbText) Then
                                                                    newRow.Cells.Add(column.Key, adbText.Trim(), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                End If

                                                            Case sdaiUNICODE
                                                                Dim adbValueText As String = String.Empty
                                                                ' Unicode ADBs go through ReadAdbValueText instead,
                                                                ' with the same whitespace and trimming rules.
                                                                adbValueText = ClassificationWriter.ReadAdbValueText(adbValue, _keepSourceIds)
                                                                If Not String.IsNullOrWhiteSpace(adbValueText) Then
                                                                    newRow.Cells.Add(column.Key, adbValueText.Trim(), ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(adbValue, 0)))
                                                                End If
                                                        End Select
                                                    End If
                                                End If
                                        End Select

                                    Case AggregationType.List
                                        Select Case column.ColumnType
                                            Case ColumnType.String
                                                ' Members are read by index from 0 to memberCount
                                                ' minus 1. Empty member texts are dropped, so an
                                                ' aggregate of three members with one empty text
                                                ' stores a list of two, and a list with no texts
                                                ' adds no cell.
                                                memberIndex = 0
                                                memberCount = 0
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                    memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                    Dim stringValues As New StringValueList(CInt(memberCount))
                                                    While memberIndex < memberCount
                                                        Dim stringPointer As Long = 0
                                                        Dim memberText As String = String.Empty
                                                        IfcEngine.engiGetAggrElement(attributeValue, memberIndex, sdaiUNICODE, stringPointer)
                                                        memberText = ClassificationWriter.PointerToText(stringPointer, _keepSourceIds)
                                                        If Not String.IsNullOrEmpty(memberText) Then
                                                            stringValues.AddItem(memberText)
                                                        End If
                                                        memberIndex = memberIndex + 1
                                                    End While
                                                    If stringValues.Count > 0 Then
                                                        newRow.Cells.Add(column.Key, stringValues)
                                                    End If
                                                End If

                                            Case ColumnType.Integer
                                                memberIndex = 0
                                                memberCount = 0
                                                ' Unlike string and reference lists, a missing
                                                ' Integer, Double or Measure aggregate stores
                                                ' Failed. An aggregate with zero members
                                                ' still stores an empty list.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                    ' Every member is converted with CInt and kept, so a
                                                    ' three-member aggregate always gives a three-item
                                                    ' list, with no empty-value filtering.
                                                    memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                    Dim integerValues As New IntegerValueList(CInt(memberCount))
                                                    While memberIndex < memberCount
                                                        Dim integerMember As Long = 0
                                                        IfcEngine.engiGetAggrElement(attributeValue, memberIndex, sdaiINTEGER, integerMember)
                                                        integerValues.AddItem(CInt(integerMember))
                                                        memberIndex = memberIndex + 1
                                                    End While
                                                    newRow.Cells.Add(column.Key, integerValues)
                                                Else
                                                    newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                End If

                                            Case ColumnType.Double
                                                memberIndex = 0
                                                memberCount = 0
                                                ' Double members are copied one for one, so the list
                                                ' length always equals memberCount.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                    memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                    Dim doubleValues As New DoubleValueList(CInt(memberCount))
                                                    While memberIndex < memberCount
                                                        Dim doubleMember As Double = 0.0
                                                        IfcEngine.engiGetAggrElement(attributeValue, memberIndex, IfcEngine.sdaiREAL, doubleMember)
                                                        doubleValues.AddItem(doubleMember)
                                                        memberIndex = memberIndex + 1
                                                    End While
                                                    newRow.Cells.Add(column.Key, doubleValues)
                                                Else
                                                    newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                End If

                                            Case ColumnType.MeasureValue
                                                memberIndex = 0
                                                memberCount = 0
                                                ' Measure members are read as REAL values and copied
                                                ' one for one into a MeasureValueList.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                    memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                    Dim measureValues As New MeasureValueList(CInt(memberCount))
                                                    While memberIndex < memberCount
                                                        Dim measureMember As Double = 0.0
                                                        IfcEngine.engiGetAggrElement(attributeValue, memberIndex, IfcEngine.sdaiREAL, measureMember)
                                                        measureValues.AddItem(measureMember)
                                                        memberIndex = memberIndex + 1
                                                    End While
                                                    newRow.Cells.Add(column.Key, measureValues)
                                                Else
                                                    newRow.Cells.Add(column.Key, CellStatus.Failed)
                                                End If

                                            Case ColumnType.Reference
                                                memberIndex = 0
                                                memberCount = 0
                                                ' Zero member handles, excluded types and unmapped
                                                ' types are dropped. References use the same table
                                                ' choice as single references, and an empty result
                                                ' adds no cell.
                                                If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                    memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                    Dim referenceValues As New ReferenceValueList(CInt(memberCount))
                                                    While memberIndex < memberCount
                                                        IfcEngine.engiGetAggrElement(attributeValue, memberIndex, IfcEngine.sdaiINSTANCE, elementInstance)
                                                        If elementInstance <> 0 Then
                                                            Dim elementType As Long = 0
                                                            elementType = IfcEngine.sdaiGetInstanceType(elementInstance)
                                                            If Not ContainsInstance(elementType) Then
                                                                Dim elementTable As Table = Nothing
                                                                If elementType = resourceEntity Then
                                                                    elementTable = resourceTable
                                                                    referenceValues.Add(New ReferenceValue(elementTable.Key, GetRowKey(elementInstance)))
                                                                ElseIf _tablesByEntityId.TryGetValue(elementType, elementTable) Then
                                                                    referenceValues.Add(New ReferenceValue(elementTable.Key, GetRowKey(elementInstance)))
                                                                End If
                                                            End If
                                                        End If
                                                        memberIndex = memberIndex + 1
                                                    End While
                                                    If referenceValues.Count > 0 Then
                                                        newRow.Cells.Add(column.Key, referenceValues)
                                                    End If
                                                End If

                                            Case ColumnType.Mixed
                                                ' Mixed lists are handled only for tables carrying
                                                ' one of two identities. For the first identity,
                                                ' only the column with this name is filled, and
                                                ' other Mixed list columns of that table add no
                                                ' cell.
                                                If currentTable.Identities.Contains(StringResources.StringResources.GetString(48438)) Then
                                                    If column.Name = StringResources.StringResources.GetString(48508) Then
                                                        Dim selectTexts As New StringValueList()
                                                        memberIndex = 0
                                                        memberCount = 0
                                                        If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                            memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                            While memberIndex < memberCount
                                                                Dim textPointer As Long = 0
                                                                IfcEngine.engiGetAggrElement(attributeValue, memberIndex, sdaiUNICODE, textPointer)
                                                                text = ClassificationWriter.UnicodePointerToString(textPointer)
                                                                ' Every member is added, even when its text is
                                                                ' empty, unlike plain string lists, which drop empty
                                                                ' texts.
                                                                selectTexts.AddItem(ClassificationWriter.PointerToText(textPointer, _keepSourceIds))
                                                                memberIndex = memberIndex + 1
                                                            End While
                                                        End If
                                                        If selectTexts.Count > 0 Then
                                                            newRow.Cells.Add(column.Key, selectTexts)
                                                        End If
                                                    End If
                                                ElseIf currentTable.Identities.Contains(StringResources.StringResources.GetString(48546)) Then
                                                    Dim selectDoubles As New DoubleValueList()
                                                    memberIndex = 0
                                                    memberCount = 0
                                                    ' The members must share one type path and all be
                                                    ' REAL to be stored. For example, three REAL members
                                                    ' with the same path give a three-item list, while a
                                                    ' second path or a non-REAL member stops the read.
                                                    If IfcEngine.sdaiGetAttr(currentInstance, attributeId, IfcEngine.sdaiAGGR, attributeValue) <> 0 Then
                                                        memberCount = IfcEngine.sdaiGetMemberCount(attributeValue)
                                                        Dim isUniform As Boolean = True
                                                        Dim isFirst As Boolean = True
                                                        Dim firstTypePath As String = String.Empty

                                                        While memberIndex < memberCount
                                                            Dim memberAdb As Long = 0
                                                            Dim memberDouble As Double = 0.0

                                                            IfcEngine.engiGetAggrElement(attributeValue, memberIndex, sdaiADB, memberAdb)

                                                            If memberAdb <> 0 Then
                                                                ' Type paths are compared upper-cased, and the
                                                                ' upper-cased first path is the one later stored
                                                                ' with the cell and passed to GetResolvedDataType.
                                                                Dim memberTypePath As String = ClassificationWriter.ReadAnsiPointer(IfcEngine.sdaiGetADBTypePath(memberAdb, 0)).ToUpper()

                                                                ' Zero member handles are skipped without affecting
                                                                ' uniformity. If every member is zero, firstTypePath
                                                                ' stays empty and the list stays empty.
                                                                If isFirst Then
                                                                    firstTypePath = memberTypePath
                                                                    isFirst = False
                                                                ElseIf firstTypePath <> memberTypePath Then
                                                                    isUniform = False
                                                                    Exit While
                                                                End If

                                                                Select Case IfcEngine.sdaiGetADBType(memberAdb)
                                                                    Case sdaiREAL
                                                                        IfcEngine.sdaiGetADBValue(memberAdb, IfcEngine.sdaiREAL, memberDouble)
                                                                        selectDoubles.AddItem(memberDouble)
                                                                    Case Else
                                                                        isUniform = False
                                                                        Exit While
                                                                End Select
                                                            End If

                                                            memberIndex = memberIndex + 1
                                                        End While

                                                        If isUniform Then
                                                            ' The shared type path decides the cell: Double
                                                            ' stores the doubles, MeasureValue copies them into
                                                            ' a MeasureValueList, and any other resolved type
                                                            ' warns with the column and path and adds no cell.
                                                            Dim resolvedType As ColumnType = IFC2x3.DefinedTypes.GetResolvedDataType(firstTypePath)
                                                            If resolvedType = ColumnType.Double Then
                                                                newRow.Cells.Add(column.Key, selectDoubles, firstTypePath)
                                                            ElseIf resolvedType = ColumnType.MeasureValue Then
                                                                Dim selectMeasures As New MeasureValueList()
                                                                For Each measure As Double In selectDoubles.Items
                                                                    selectMeasures.AddItem(measure)
                                                                Next
                                                                newRow.Cells.Add(column.Key, selectMeasures, firstTypePath)
                                                            Else
                                                                CoreApplication.ReportWarning(String.Format(StringResources.StringResources.GetString(48600), column.Name, firstTypePath))
                                                            End If
                                                        Else
                                                            ' A mixed or non-REAL aggregate adds no cell, and
                                                            ' the warning is built by appending the column name
                                                            ' to the resource text.
                                                            CoreApplication.ReportWarning(StringResources.StringResources.GetString(48706) & column.Name)
                                                        End If
                                                    End If
                                                End If
                                        End Select
                                End Select

                                ' Cleared after every column, so a handle left by one column's
                                ' read is never mistaken for the next column's value.
                                attributeValue = 0
                            Next

                            ' Geometry items are collected after the cells are filled, for regular
                            ' geometry and for the seven geometry types. The shared dictionaries
                            ' carry names, counts and identities across every instance of the
                            ' pass.
                            If isRegularGeometry OrElse entityType = geometryEntity1 OrElse entityType = geometryEntity2 OrElse entityType = geometryEntity4 OrElse entityType = geometryEntity3 OrElse entityType = geometryEntity5 OrElse entityType = geometryEntity6 OrElse entityType = geometryEntity7 Then
                                ClassificationWriter.CollectGeometryItems(currentInstance, newRow, classification, _model, False, _validateOnly, _keepSourceIds, geometryItems, representationItems, nameCounts, semanticIdentities)
                            End If

                            ' Representations are collected only for types in _entityFlags, using
                            ' the same shared dictionaries as the geometry items.
                            If hasRepresentation Then
                                ClassificationWriter.CollectRepresentations(currentInstance, newRow, classification, _model, _keepSourceIds, geometryItems, representationItems, nameCounts, semanticIdentities)
                            End If

                        End If
                    End If

                    ' This is the normal advance for every instance that did not leave through
                    ' Continue While, including instances skipped by the type or table checks.
                    entityType = 0
                    iteratorState = 0
                    instance = IfcEngine.iterateOverInstances(_modelHandle, instance, entityType, iteratorState)
                End While

                ' row's table must have this column. The list is written once, after all instances,
                ' and is an empty list when no regular-geometry rows were created.
                regularGeometryColumn = row.Table.Columns(StringResources.StringResources.GetString(48824))
                ' The whole list of regular-geometry references is written into the row passed in,
                ' in iteration order, under the column looked up by a resource name.
                row.Cells.Add(regularGeometryColumn.Key, regularGeometryIds)

                ' The shared lookup structures are cleared and released once the pass is complete.
                ' This runs only on normal completion, not when an exception leaves the Try.
                similarGeometries = Nothing

                mappedItems.Clear()
                mappedItems = Nothing

                geometryItems.Clear()
                geometryItems = Nothing

                representationItems.Clear()
                representationItems = Nothing

                nameCounts.Clear()
                nameCounts = Nothing

                semanticIdentities.Clear()
                semanticIdentities = Nothing

                Finally
                ' The cruncher is disposed on every path once the Try has started, after any
                ' BuildInstancedActor call that used it.
                cruncher.Dispose()

                ' Events are resumed only if this method suspended them, so a caller that had
                ' already suspended them keeps them suspended.
                If Not eventsWereSuspended Then
                    _model.ResumeEvents()
                End If
                End Try
            End If
        End Sub

    End Class
End Namespace
