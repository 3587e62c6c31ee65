' Imports a model into data cube tables. ImportModel stores the caller's options, adds tables,
' columns and classifications to the model, and resolves the column handles that later import
' steps write through. When the model handle is nonzero, it writes a file header row, imports
' every table, links references and records how many objects were imported, raising a progress
' event after each of the two main phases. It then releases the lookup dictionaries it built, so
' they hold rows only while an import call runs.
Imports System.IO
Imports Belritro.simplebim.Developer.Core
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Tables
Imports Belritro.simplebim.Developer.Core.Libraries.IFC2x3.Identities
Imports Belritro.simplebim.Developer.Core.Modules.IFC2x3Dravarex
Imports Belritro.simplebim.Developer.Core.Progress
Imports CellIndexing
Imports CubeImport


Namespace IfcDataImport

    Partial Friend Class DataCubeImporter
        Implements IWithProgressReporting

#Region "Fields"

        Private _sourcePath As String
        Private _model As Model

        Private _lastRowId As Long
        Private _currentEntityId As Long
        Private _currentEntityName As String
        Private _workingDirectory As String

        Private _modelHandle As Long
        Private ObjectCount As Long
        Private _isInitialized As Boolean

        ' Entity Skiplist
        Private _excludedNames As Dictionary(Of String, Boolean)
        ''' <summary>
        ''' Assigned from the caller's storey skiplist by reference, so later changes the caller
        ''' makes to that dictionary are seen here.
        ''' </summary>
        Private _skippedStoreys As Dictionary(Of Long, Boolean)

        Private _skippedBuildings As Dictionary(Of Long, Boolean)
        ''' <summary>
        ''' Filled only when inverses are requested, keyed by entity identity key, with entries only
        ''' for entities whose inverse dictionary is non-empty; otherwise it stays Nothing.
        ''' </summary>
        Private _entitiesWithInverses As Dictionary(Of String, Boolean)

        ''' <summary>
        ''' Numeric codes 1 through 11 for the SDAI value kinds, one constant per kind, numbered
        ''' without gaps across both groups.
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

        Private _moduleConfiguration As ModuleConfiguration
        Private _keyColumn As ColumnBase

        ''' <summary>
        ''' Set to Nothing at the end of ImportModel together with the other lookup tables, so it
        ''' only holds rows during an import.
        ''' </summary>
        Private RowsByLine As Dictionary(Of Long, Row)
        Private _attributeAliases As Dictionary(Of String, String)
        ''' <summary>
        ''' Both lists are created fresh at the start of each ImportModel call and released at its
        ''' end, so nothing carries over between imports.
        ''' </summary>
        Private _pendingItems, _retryItems As List(Of CellKeyIndex)

        ''' <summary>
        ''' Rows keyed by point value; the dictionary is created before the import and released
        ''' afterwards.
        ''' </summary>
        Private RowsByPoint As Dictionary(Of Geometry.Point3DDouble, Row) ' Rows by cartesian point
        Private _pointRowIndex As Dictionary(Of Geometry.Point3DDouble, Row)

        Private RowsByKey As Dictionary(Of ObjectKey, Row)

        Private _nextRowIndex As Long
        Private _rowCount As Long

        ''' <summary>
        ''' Taken from the first of the four inheritance hierarchy keys computed in ImportModel;
        ''' _modelHierarchyKey comes from the fourth.
        ''' </summary>
        Private _inheritanceClassificationKey As Identification.ClassificationKey
        Private _modelHierarchyKey As Identification.ClassificationKey
        Private _defaultLabel As String

        Private _semanticIdentity As Identification.SemanticIdentity

        ''' <summary>
        ''' Column handles below are resolved once in ImportModel from resource-string keys and
        ''' reused for every row written afterwards.
        ''' </summary>
        Private MainTable As Table
        Private NameColumn As StringColumn
        Private LabelColumn As StringColumn

        Private ValueColumn As MixedColumn

        Private ParentColumn As ReferenceColumn
        Private _referencedByOwners As ReferencedByColumn
        Private _referencedByRelations As ReferencedByColumn
        Private _referencedByAssignments As ReferencedByColumn

        Private SecondaryTable As Table
        Private ContainerColumn As ReferenceColumn
        Private FlagColumn As BooleanColumn
        Private CodeColumn As StringColumn
        Private NumberColumn As DoubleColumn
        Private SecondaryNumberColumn As DoubleColumn
        Private SubReferenceColumn As ReferenceColumn
        Private ChildReferenceColumn As ReferenceColumn

        Private _pointTable As Table
        Private _measureColumn As MeasureValueListColumn
        Private CoordinatesColumn As DoubleListColumn

        Private _containedInColumn As ReferencedByColumn
        Private _containsColumn As ReferencedByColumn

        Private GeometryTable As Table

        Private _relatingLookup As Dictionary(Of String, String)
        Private _relatedLookup As Dictionary(Of String, String)
        Private _inverseKeys As Dictionary(Of String, Boolean)

        ' Task Flow
        Private _includeGeometry As Boolean
        Private _loadGeometricRelationships As Boolean

        Private _triangulationMode As Long
        ''' <summary>
        ''' Set together with _triangulationMode, so the two always agree: True goes with mode 6 and
        ''' False with mode 3.
        ''' </summary>
        Private _useExtendedIds As Boolean

        Private IncludeDerived As Boolean

        Private _isDirty As Boolean
        Private _buildInverses As Boolean
        Private _logProgress As Boolean

        Private _coordinateBuffer As Double()
        Private _indexBuffer As Integer()

#End Region '/Fields

#Region "Public Methods"

        ''' <summary>
        ''' Must run before any import step that writes through the column fields, because every
        ''' table, column and classification handle is resolved here; includeEnumeratedValues,
        ''' additionalOption and tableKind are taken as parameters, and tableKind selects the table
        ''' type dictionary.
        ''' </summary>
        Friend Sub ImportModel(sourceModel As Model, modelHandle As Long, sourcePath As String, includeGeometry As Boolean, withDerived As Boolean, _
        buildInverses As Boolean, includeEnumeratedValues As Boolean, useExtendedIds As Boolean, additionalOption As Boolean, ByVal tableKind As TableType, _
        entitySkiplist As Dictionary(Of String, Boolean), _
        buildingStoreySkiplist As Dictionary(Of Long, Boolean), _
        logProgress As Boolean)

            _model = sourceModel
            _modelHandle = modelHandle
            _pendingItems = New System.Collections.Generic.List(Of CellKeyIndex)
            _retryItems = New System.Collections.Generic.List(Of CellKeyIndex)
            ' VB array bounds are inclusive, so this allocates 270 doubles and 30 integers; 270 is
            ' three values for each of the 90 entries passed to SetInstanceNormalsSize below.
            _coordinateBuffer = New Double(269) {}
            _indexBuffer = New Integer(29) {}

            ' A shared geometry setting, changed before any geometry is read during this import.
            ReferenceGeometry.SharedGeometryArrays.SetInstanceNormalsSize(90)

            _includeGeometry = includeGeometry

            IncludeDerived = withDerived

            ' When geometry is included, geometric relationship loading is turned off; otherwise
            ' the field keeps whatever value it already had.
            If _includeGeometry Then
                _loadGeometricRelationships = False
            End If

            _isDirty = _isDirty

            _buildInverses = buildInverses
            _logProgress = logProgress

            ' Extended ids use triangulation mode 6; otherwise the mode is 3.
            If useExtendedIds Then
                _useExtendedIds = True
                _triangulationMode = 6
            Else
                _useExtendedIds = False
                _triangulationMode = 3
            End If

            ' Set module-wide arrays.
            _excludedNames = entitySkiplist
            _skippedStoreys = buildingStoreySkiplist

            ' Setting up the database.
            Dim tableTypeDictionary As Dictionary(Of String, TableType) = GetTableTypeDictionary(tableKind)

            ' The same dictionary drives both registration and AddTables, so the writer and the
            ' created tables agree on the set of table types.
            ClassificationWriter.RegisterTableTypes(tableTypeDictionary)

            ' Kept locally because the header table is later found by name in this dictionary
            ' rather than through _model.Tables.
            Dim addedTables As Dictionary(Of String, Table) = _
             AddTables(_model, tableTypeDictionary)

            ' These steps must come before the lookups below, which read the added columns and
            ' classifications by key.
            AddGeometryInliningColumns(sourceModel)

            Classifications.AddInheritanceHierarchyClassification(_model)
            Classifications.AddModelHierarchyClassification(_model)

            ClassificationWriter.AddInverseColumnsIfPresent(_model)
            _semanticIdentity = _model.Cube.Identities(StringResources.GetString(35892))

            _relatedLookup = GetRelRelatedDictionary()
            _relatingLookup = GetRelRelatingDictionary()

            ' Classifications for the Hierarchy.
            Dim firstHierarchyKey As String = Classifications.GetInheritanceHierarchyKey(StringResources.GetString(35942))
            Dim secondHierarchyKey As String = Classifications.GetInheritanceHierarchyKey(StringResources.GetString(35966))
            Dim thirdHierarchyKey As String = Classifications.GetInheritanceHierarchyKey(StringResources.GetString(36006))
            Dim fourthHierarchyKey As String = Classifications.GetInheritanceHierarchyKey(StringResources.GetString(36030))

            ' Only the first and fourth keys are stored, as the inheritance and model hierarchy
            ' classification keys.
            _inheritanceClassificationKey = _model.Cube.Classifications(firstHierarchyKey).Key
            _modelHierarchyKey = _model.Cube.Classifications(fourthHierarchyKey).Key

            _defaultLabel = StringResources.GetString(36064)


            ' The main table is looked up by its resource string directly, while the other tables
            ' go through GetEntityIdentityKey first.
            MainTable = _model.Tables(StringResources.GetString(36120))
            NameColumn = MainTable.Columns(StringResources.GetString(36182))
            LabelColumn = MainTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36232), StringResources.GetString(36258)))

            ValueColumn = MainTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36284), StringResources.GetString(36332)))
            ParentColumn = MainTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36360), StringResources.GetString(36408)))
            _referencedByRelations = MainTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36420), StringResources.GetString(36446)))
            _referencedByOwners = MainTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36484), StringResources.GetString(36510)))
            _referencedByAssignments = MainTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36556), StringResources.GetString(36582)))

            ' Created fresh for each call, so row lookups never see rows from an earlier import.
            RowsByKey = New Dictionary(Of ObjectKey, Row)

            SecondaryTable = _model.Tables(GetEntityIdentityKey(StringResources.GetString(36612)))
            ContainerColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36646), StringResources.GetString(36680)))
            FlagColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36704), StringResources.GetString(36738)))
            CodeColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36770), StringResources.GetString(36804)))
            NumberColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36848), StringResources.GetString(36882)))
            SecondaryNumberColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36916), StringResources.GetString(36950)))
            SubReferenceColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(36984), StringResources.GetString(37018)))
            ChildReferenceColumn = SecondaryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(37052), StringResources.GetString(37086)))

            GeometryTable = _model.Tables(GetEntityIdentityKey(StringResources.GetString(37120)))
            CoordinatesColumn = GeometryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(37148), StringResources.GetString(37176)))

            RowsByPoint = New Dictionary(Of Geometry.Point3DDouble, Row)

            _containedInColumn = GeometryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(37210), StringResources.GetString(37256)))
            _containsColumn = GeometryTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(37292), StringResources.GetString(37338)))

            _pointTable = _model.Tables(GetEntityIdentityKey(StringResources.GetString(37366)))
            _measureColumn = _pointTable.Columns( _
             GetAttributeIdentityKey(StringResources.GetString(37404), StringResources.GetString(37442)))

            _pointRowIndex = New Dictionary(Of Geometry.Point3DDouble, Row)
            ' Marked initialized only after every table and column handle above has been resolved.
            _isInitialized = True
            ' Reset for each call, so the value later written to the header row counts only this
            ' import.
            ObjectCount = 0 ' Counts imported entries.

            ' Built by plain string concatenation, with no path combining, so any separator must
            ' come from the resource string itself.
            _workingDirectory = String.Concat(ModuleHost.Current.Info.DirectoryPath, StringResources.GetString(37468))

            If _buildInverses Then
                Dim inverseDictionary As Dictionary(Of String, Dictionary(Of String, InverseItem)) = _
                 GetInverseDictionary()

                _entitiesWithInverses = New Dictionary(Of String, Boolean)
                ' Dictionary.Add throws if two entries map to the same entity identity key, which
                ' would stop the import here.
                For Each entry As KeyValuePair(Of String, Dictionary(Of String, InverseItem)) In inverseDictionary
                    If entry.Value.Count > 0 Then
                        _entitiesWithInverses.Add(GetEntityIdentityKey(entry.Key), True)
                    End If
                Next
            End If

            _sourcePath = sourcePath
            ' A Long in an If test is True when nonzero, so a zero handle skips the header, the
            ' import and the linking, while the cleanup below still runs.
            If _modelHandle Then
                ' FileInfo does not need the file to exist, but the constructor throws on a null
                ' path.
                Dim fi As FileInfo = New FileInfo(_sourcePath)
                Dim headerTable As Table = addedTables(StringResources.GetString(37518))
                ' The header row is added and filled before the tables are imported; its object
                ' count cell is only added at the end.
                Dim headerRow As Row = headerTable.Rows.Add()
                FillFileHeaderRow(fi, headerTable, headerRow)

                ' Linking runs only after ImportAllTables returns, with a progress section
                ' reported after each of the two phases.
                ImportAllTables(addedTables)

                ' Report progress.
                RaiseEvent ProgressSectionCompleted()

                LinkReferences()

                RaiseEvent ProgressSectionCompleted()

                Dim column As ColumnBase = headerTable.Columns(StringResources.GetString(37542))
                ' Written after linking and converted to Double, so the header holds the final
                ' count for this call.
                headerRow.Cells.Add(column.Key, CDbl(ObjectCount))
            End If

            ' Lookups are released whether or not the import block ran, leaving only the model and
            ' its column handles referenced.
            RowsByLine = Nothing
            _pendingItems = Nothing
            _retryItems = Nothing

            RowsByKey = Nothing

            _pointRowIndex = Nothing
            RowsByPoint = Nothing

        End Sub

#End Region '/Public Methods

    End Class


End Namespace
