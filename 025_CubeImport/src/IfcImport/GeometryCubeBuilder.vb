' Imports an IFC2x3 model, held open by an SDAI engine and identified by a numeric handle, into a
' simplebim data cube model. ImportModel copies its many options into fields. Then, for a non-zero
' handle only, it creates the tables and hierarchy classifications and collects which entity
' tables are merged. When asked, it also gathers the relationship and property tables that the
' hierarchy filter skips. It then adds inverse and identity columns, creates and fills the root
' row, and leaves the entity reading to FillRowFromIfcEntities and FinishImport, which work from
' the fields set here. AddTableByName and ProcessTable share the processed-key, name and
' entity-handle sets, so they can only run after ImportModel has created those sets.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3

Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.Progress

Namespace IfcImport

    Partial Friend Class GeometryCubeBuilder
        Implements IWithProgressReporting

        Private _reportLabel As String
        ''' <summary>
        ''' Target model, set at the start of ImportModel; every helper in this class reads and
        ''' changes it.
        ''' </summary>
        Private _model As DataCube.DataModel.Model
        ''' <summary>
        ''' Running count of imported items. It is reset to zero for each import and finally written
        ''' into the root row's key cell as an Integer.
        ''' </summary>
        Private _importedCount As Long
        Private _sourceLabel As String
        Private _outputDirectory As String
        ''' <summary>
        ''' Engine model handle. When it is zero, no tables are created and nothing is read, but
        ''' FinishImport still runs.
        ''' </summary>
        Private _modelHandle As Long

        ''' <summary>
        ''' Value-type codes of the SDAI access interface, numbered 1 to 11.
        ''' </summary>
        Private Const sdaiADB As Long = 1
        Private Const sdaiAGGR As Long = 2
        Private Const sdaiBINARY As Long = 3
        Private Const sdaiBOOLEAN As Long = 4
        Private Const sdaiENUM As Long = 5
        Private Const sdaiINSTANCE As Long = 6
        Private Const sdaiINTEGER As Long = 7
        Private Const sdaiLOGICAL As Long = 8
        Private Const sdaiREAL As Long = 9
        Private Const sdaiSTRING As Long = 10
        Private Const sdaiUNICODE As Long = 11

        Private Const ProgressScale As Long = 1000
        Private Const PercentScale As Long = 100

        Private _configuration As ModuleConfiguration

        Private _keyColumn As ColumnBase
        ''' <summary>
        ''' Holds 6 when reference geometry is requested and 3 otherwise.
        ''' </summary>
        Private _importMode As Long
        Private _generateReferenceGeometry As Boolean
        Private _tableType As TableType
        Private _skipArrays As Boolean
        Private _buildHierarchyFilter As Boolean
        Private _keepSourceIds As Boolean
        Private _skipDuplicates As Boolean
        Private _mergeSameNames As Boolean
        Private _validateOnly As Boolean
        Private _attachDetails As Boolean
        Private _ignoreMatches As Boolean
        Private _writeUnclassified As Boolean
        ''' <summary>
        ''' Holds the caller's array reference itself, so later changes to that array by the caller
        ''' are seen here.
        ''' </summary>
        Private _placementMatrix() As Double

        Private _useGeometryRanges As Boolean
        Private _addIdentityCell As Boolean

        Private _parentFileIdentity As IdentityBase
        ''' <summary>
        ''' Keys of tables already merged; ProcessTable checks it so that each table is handled
        ''' once, even when several lists name it.
        ''' </summary>
        Private _processedTableKeys As HashSet(Of TableKey)
        ''' <summary>
        ''' Names of merged tables, compared without regard to case.
        ''' </summary>
        Private _processedNames As HashSet(Of String)
        ''' <summary>
        ''' Engine entity handles of merged tables, looked up by table name in ProcessTable; as a
        ''' set, it keeps each handle once.
        ''' </summary>
        Private _entityHandles As HashSet(Of Long)

        ''' <summary>
        ''' Caller's entity skip list, or an empty dictionary when none is given, so later readers
        ''' need not test for Nothing.
        ''' </summary>
        Private _entitySkipMap As Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Source keys that the hierarchy filter skips; it is created only when
        ''' buildHierarchyFilter is set and otherwise stays Nothing.
        ''' </summary>
        Private _inverseSkipMap As Dictionary(Of String, Boolean)
        Private _relatedDictionary As Dictionary(Of String, String)
        Private _classificationNames As Dictionary(Of String, String)
        Private _attributeDictionary As Dictionary(Of String, String)
        Private _entityClassification As DataCube.Identification.SemanticClassification
        Private _semanticIdentity As SemanticIdentity

        Private _unusedCounter As Int32
        Private _inputEncoding As Text.Encoding
        Private _outputEncoding As Text.Encoding

        Private _referenceColumn As ReferenceColumn
        Private _booleanColumn As BooleanColumn
        Private _nameColumn As StringColumn
        Private _coordinateXColumn As DoubleColumn
        Private _coordinateYColumn As DoubleColumn
        Private _firstReferenceColumn As ReferenceColumn
        Private _secondReferenceColumn As ReferenceColumn
        Private _measureValueColumn As MeasureValueListColumn
        Private _doubleListColumn As DoubleListColumn

        Private _tablesByEntityId As Dictionary(Of Long, DataCube.DataModel.Table)
        Private _attributeIdByColumn As Dictionary(Of DataCube.DataModel.ColumnBase, Long)

        Private _buildingStoreyFlags As Dictionary(Of Long, Boolean)
        Private _entityFlags As Dictionary(Of Long, Boolean)

        ''' <summary>
        ''' Set to Row.MaxRowKeyValue just before the entity rows are filled.
        ''' </summary>
        Private _maxRowKey As Long

#Region "  Progress reporting "

        ' Public event definitions
        Private Event ProgressInfoChanged As IWithProgressReporting.ProgressInfoChangedEventHandler _
          Implements IWithProgressReporting.ProgressInfoChanged
        ''' <summary>
        ''' Like ProgressInfoChanged, these events are reached only through the
        ''' IWithProgressReporting interface; ImportModel raises ProgressSectionCompleted once,
        ''' after the entity rows are filled.
        ''' </summary>
        Private Event ProgressSectionCompleted As IWithProgressReporting.ProgressSectionCompletedEventHandler Implements IWithProgressReporting.ProgressSectionCompleted
        Private Event ProgressSectionStarted As IWithProgressReporting.ProgressSectionStartedEventHandler Implements IWithProgressReporting.ProgressSectionStarted
        Private Event TaskStepsCompleted As IWithProgressReporting.TaskStepsCompletedEventHandler Implements IWithProgressReporting.TaskStepsCompleted

#End Region


        ''' <summary>
        ''' Cubifies the provided external model to the SimpleBIM data model. 
        ''' </summary>
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1809:AvoidExcessiveLocals")>
        Friend Sub ImportModel(targetModel As DataCube.DataModel.Model,
                               modelHandle As Int64,
                               sourceFilePath As String,
                               reservedFlag As Boolean,
                               keepSourceIds As Boolean,
                               buildHierarchyFilter As Boolean,
                               skipArrays As Boolean,
                               generateReferenceGeometry As Boolean,
                               mergeElementTables As Boolean,
                               importTableType As DataCube.DataModel.TableType,
                               entitySkiplist As Dictionary(Of String, Boolean),
                               buildingStoreySkiplist As Dictionary(Of Long, Boolean),
                               skipDuplicates As Boolean,
                               mergeSameNames As Boolean,
                               validateOnly As Boolean,
                               attachDetails As Boolean,
                               writeUnclassified As Boolean,
                               ignoreMatches As Boolean,
                               skipList As List(Of String),
                               classificationSkiplist As List(Of String),
                               placementMatrix As Double(),
                               useGeometryRanges As Boolean,
                               collapseRepresentationItems As Boolean,
                               addIdentityCell As Boolean)

            ' Add the tables and columns to the data model.

            Dim keyColumn As ColumnBase
            Dim sourceFile As IO.FileInfo
            Dim rootRow As Row = Nothing

            _model = targetModel

            _modelHandle = modelHandle

            Dim classification As ClassificationBase
            Dim currentTable As Table

            Dim tablesByName As Dictionary(Of String, Table)
            Dim tableTypes As Dictionary(Of String, Belritro.simplebim.Developer.Core.DataCube.DataModel.TableType)

            ' Unsafe row references stay on for the whole import. The Finally block at the end
            ' restores the caller's setting, even when the import throws.
            Dim previousUnsafeReferences As Boolean = _model.UseUnsafeRowReferences
            _model.UseUnsafeRowReferences = True
            Try
            _keepSourceIds = keepSourceIds
            _skipArrays = skipArrays
            _mergeSameNames = mergeSameNames
            _buildHierarchyFilter = buildHierarchyFilter
            _skipDuplicates = skipDuplicates
            _attachDetails = attachDetails
            _writeUnclassified = writeUnclassified
            _ignoreMatches = ignoreMatches
            _useGeometryRanges = useGeometryRanges

            ' Reference geometry selects import mode 6, otherwise mode 3 is used.
            If generateReferenceGeometry = True Then
                _generateReferenceGeometry = True
                _importMode = 6
            Else
                _generateReferenceGeometry = False
                _importMode = 3
            End If

            _validateOnly = validateOnly
            _tableType = importTableType
            _placementMatrix = placementMatrix
            _addIdentityCell = addIdentityCell


            _importedCount = 0

            ' Path of the compressed additional-data file inside the module's additional-data
            ' directory.
            _outputDirectory = ModuleHost.ModuleState.AdditionalData.Info.DirectoryPath & "\additionaldata.gz"

            _entitySkipMap = If(entitySkiplist, New Dictionary(Of String, Boolean))

            sourceFile = New IO.FileInfo(sourceFilePath)

            ' All table setup and reading sits inside this branch; a zero handle goes straight to
            ' FinishImport.
            If _modelHandle <> 0 Then


                RaiseEvent ProgressInfoChanged("Initializing")

                Dim skipName As String
                Dim classificationName As String

                ' The table-type dictionary built for the chosen table type is registered with
                ' ClassificationWriter and then used to add the tables, which are returned keyed
                ' by name.
                tableTypes = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Tables.GetTableTypeDictionary(_tableType)
                CubeImport.ClassificationWriter.RegisterTableTypes(tableTypes)
                tablesByName = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Tables.AddTables(_model, tableTypes)

                Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.AddInheritanceHierarchyClassification(_model)
                Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.AddModelHierarchyClassification(_model)
                Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.AddTypeHierarchyClassification(_model)

                ' Runs after the type hierarchy classification has been added by the line above.
                Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.AssignTypeHierarchyToInstanceTables(_model)

                ' These three sets must exist before AddTableByName or ProcessTable are called,
                ' because both write into them.
                _processedTableKeys = New HashSet(Of TableKey)

                _processedNames = New HashSet(Of String)(StringComparer.InvariantCultureIgnoreCase)
                _entityHandles = New HashSet(Of Long)

                ' Merge collection is wrapped in a report group, and the Finally closes the group
                ' even if a lookup throws.
                Belritro.simplebim.Developer.Core.Application.StartReportGroup("Adding merges")
                Try

                ' Tables named in the caller's skip list are merged first; names with no table in
                ' the model are passed over.
                For Each skipName In skipList

                    AddTableByName(skipName)

                Next

                For Each classificationName In classificationSkiplist

                    ' A classification name not found in the cube is passed over. For a name that
                    ' is found, every table classified by it is merged.
                    classification = _model.Cube.Classifications(classificationName)

                    If classification Is Nothing Then
                    Else


                        For Each currentTable In targetModel.Classifications.GetClassifiedTables(classification)

                            ProcessTable(currentTable)

                        Next

                    End If

                Next

                ' A fixed list of element and element-type tables is merged when element tables
                ' are to be merged.
                If mergeElementTables = True Then

                    AddTableByName("IfcBuildingElement")
                    AddTableByName("IfcFurnishingElement")
                    AddTableByName("IfcDistributionElement")
                    AddTableByName("IfcDistributionElarement")
                    AddTableByName("IfcDistributionFlowElement")
                    AddTableByName("IfcDistributionControlElement")
                    AddTableByName("IfcBuildingElementType")
                    AddTableByName("IfcFurnishingElementType")
                    AddTableByName("IfcBuildingType")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")

                End If

                ' When representation items are collapsed, the profile, curve and annotation
                ' tables are merged as well.
                If collapseRepresentationItems = True Then

                    AddTableByName("IfcCircleProfileDef")
                    AddTableByName("IfcCircle")
                    AddTableByName("IfcEllipseProfileDef")
                    AddTableByName("IfcEllipse")
                    AddTableByName("IfcAnnotation")
                    AddTableByName("IfcAnnotationOccurrence")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")
                    AddTableByName("")

                End If

                Finally
                Belritro.simplebim.Developer.Core.Application.EndReportGroup()
                End Try

                ' Builds the skip map for the hierarchy filter from two sources: entities that
                ' have inverse attributes, and tables that belong to relationship or property
                ' classifications.
                If _buildHierarchyFilter = True Then

                    Dim relationshipClass As ClassificationBase = Nothing
                    Dim relDefinesClass As ClassificationBase = Nothing
                    Dim relDecomposesClass As ClassificationBase = Nothing
                    Dim relAssociatesClass As ClassificationBase = Nothing
                    Dim relConnectsClass As ClassificationBase = Nothing
                    Dim propertyDefinitionClass As ClassificationBase = Nothing
                    Dim propertySingleValueClass As ClassificationBase = Nothing


                    ' Classifications are looked up by their inheritance-hierarchy keys, so that
                    ' the table test below also matches subtypes such as any IfcRelDefines table.
                    relationshipClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcRelationship"))
                    relDefinesClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcRelDefines"))
                    relDecomposesClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcRelDecomposes"))
                    relAssociatesClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcRelAssociates"))
                    relConnectsClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcRelConnects"))
                    propertyDefinitionClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcPropertyDefinition"))
                    propertySingleValueClass = targetModel.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Classifications.GetInheritanceHierarchyKey("IfcPropertySingleValue"))

                    ' hide relationship tables
                    Dim inverseDictionary As Dictionary(Of String, Dictionary(Of String, InverseItem))
                    Dim inverseEntry As KeyValuePair(Of String, Dictionary(Of String, InverseItem))
                    inverseDictionary = Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Tables.GetInverseDictionary()
                    ' alle relationships selektieren, die inverse attributes haben.

                    _inverseSkipMap = New Dictionary(Of String, Boolean)

                    ' Each entity with at least one inverse attribute is added by its entity
                    ' identity key. For example, an entity whose inner dictionary holds two items
                    ' is added once, and one with zero items is left out.
                    For Each inverseEntry In inverseDictionary
                        If inverseEntry.Value.Count > 0 Then _inverseSkipMap.Add(Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities.GetEntityIdentityKey(inverseEntry.Key), True)
                    Next

                    Dim candidateTable As Table
                    ' A table is skipped when any listed classification or identity matches. Its
                    ' source key is added only if it is not already present, so keys that came
                    ' from the inverse dictionary are not added twice.
                    For Each candidateTable In targetModel.Tables

                        If candidateTable.Classifications.Contains(relationshipClass.Key) OrElse candidateTable.Identities.Contains("eventtype") OrElse candidateTable.Classifications.Contains(relDefinesClass.Key) OrElse candidateTable.Identities.Contains("ConstraintRefersToObject") OrElse candidateTable.Classifications.Contains(relDecomposesClass.Key) OrElse candidateTable.Classifications.Contains(relAssociatesClass.Key) OrElse candidateTable.Classifications.Contains(relConnectsClass.Key) OrElse candidateTable.Identities.Contains("causes") OrElse candidateTable.Classifications.Contains(propertyDefinitionClass.Key) OrElse candidateTable.Classifications.Contains(propertySingleValueClass.Key) Then

                            If Not _inverseSkipMap.ContainsKey(candidateTable.SourceIdentity.SourceKey) Then
                                _inverseSkipMap.Add(candidateTable.SourceIdentity.SourceKey, True)
                            End If

                        End If

                    Next

                    _inverseSkipMap.Add("E_EMPTY", True)

                End If

                ' Inverse columns are added after all tables exist and before the identity columns
                ' below.
                CubeImport.ClassificationWriter.AddInverseColumnsIfPresent(_model)

                ' Fetches the IfcSourceReference identity by name; CType throws
                ' InvalidCastException if it is not a SemanticIdentity.
                _semanticIdentity = CType(_model.Cube.Identities.Item("IfcSourceReference"), SemanticIdentity)

                AddIdentityColumns(_model)

                RaiseEvent ProgressInfoChanged("Reading data, this may take a while")

                PrepareGeometryArrays()


                ' The root table comes from the dictionary returned by AddTables; the indexer
                ' throws KeyNotFoundException if E_ROOT is missing.
                currentTable = tablesByName("E_ROOT")

                ' The root row is created and filled with file header data before any entity rows,
                ' and then passed on to FillRowFromIfcEntities.
                rootRow = currentTable.Rows.Add
                FillFileHeaderRow(sourceFile, currentTable, rootRow)

                _maxRowKey = DataCube.DataModel.Row.MaxRowKeyValue

                FillRowFromIfcEntities(tablesByName, rootRow)

                RaiseEvent ProgressSectionCompleted()

                ' After reading, the imported count is converted with CInt and stored in the root
                ' row's key cell.
                keyColumn = currentTable.Columns.Item("key")
                rootRow.Cells.Add(keyColumn.Key, CInt(_importedCount))

            End If

            ' Runs for zero and non-zero handles alike, inside the Try, so the unsafe-reference
            ' setting is restored after it.
            FinishImport()

            Finally
            _model.UseUnsafeRowReferences = previousUnsafeReferences
            End Try

        End Sub

        ''' <summary>
        ''' Merges the table with the given name when the model has one. When the lookup returns
        ''' Nothing, the name is ignored.
        ''' </summary>
        Private Sub AddTableByName(tableName As String)
            Dim namedTable As Table
            namedTable = _model.Tables(tableName)
            If namedTable IsNot Nothing Then
                ProcessTable(namedTable)
            End If
        End Sub

        ''' <summary>
        ''' Records a table for merging once per table key: its key, its name and the engine entity
        ''' handle found from the table name through sdaiGetEntity are stored, and a "Merging" line
        ''' goes to the report. A second call for the same table does nothing.
        ''' </summary>
        Private Sub ProcessTable(sourceTable As Table)
            If _processedTableKeys.Contains(sourceTable.Key) = False Then
                _processedTableKeys.Add(sourceTable.Key)
                _entityHandles.Add(Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex.IfcEngine.sdaiGetEntity(_modelHandle, sourceTable.Name))
                Belritro.simplebim.Developer.Core.Application.ReportInformation("Merging " & sourceTable.Name)
                _processedNames.Add(sourceTable.Name)
            End If
        End Sub

        ''' <summary>
        ''' Runs only when identity cells are requested. It adds a string column for the
        ''' IfcParentFile identity to each table whose identities do not contain "ParentFile";
        ''' tables that already have that identity are left unchanged.
        ''' </summary>
        Private Sub AddIdentityColumns(sourceModel As DataCube.DataModel.Model)

            Dim currentTable As Table

            If _addIdentityCell = True Then

                _parentFileIdentity = Belritro.simplebim.Developer.Core.Libraries.DC.Identities.GetIdentity("IfcParentFile", sourceModel)

                For Each currentTable In sourceModel.Tables

                    If currentTable.Identities.Contains("ParentFile") Then
                    Else
                        currentTable.Columns.Add(_parentFileIdentity, DataCube.DataModel.Columns.ColumnType.String)
                    End If

                Next

            End If

        End Sub

    End Class

End Namespace
