' Builds a Model from a serialized model section. It reads, in one fixed stream order, the key,
' metadata, settings, units, reference geometry keys, appearance overrides, world offset,
' definitions, table rows and cells, group categories, geometry node maps and views. The
' constructor creates the child collections before reading anything, so later sections can resolve
' tables and rows through Tables and the parent Cube. When merging into an existing cube, stream
' keys for the model, tables, rows, nodes and reference geometry go through the Cube's mapping
' calls instead of being used as read. Events stay suspended and unsafe row references stay
' enabled for the whole load, and both are reset only at the end.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Helpers
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings
Imports Belritro.Simplebim.Developer.Core.Math.Double
Imports Belritro.Simplebim.Developer.Core.Units
Namespace DataModel
Partial Public NotInheritable Class Model
    Implements IDisposable, IWithAppearance3D, IWithAppearance2D, IComparable(Of Model)


#Region "Private members"

    Private _cube As Cube


    ''' <summary>
    ''' Shared by every Model instance, so it tracks the highest model key seen across loads and
    ''' supplies the next key when merging.
    ''' </summary>
    Private Shared NextKeyValue As Int32
    Private _metadata As MetadataCollection
    Private _tables As ModelTableCollection
    Private _groups As ModelRowGroupCollection

    Private _projectionReferenceValues As Dictionary(Of Int32, ReferenceValueList)
    Private _appearance2DReferenceValues As Dictionary(Of Int32, ReferenceValueList)

    Private _modelViews As ModelViewCollection
    Private _readOnlyMode As Boolean
    Private _hasChanges As Boolean = True
    Private _timestamp As Integer = -1
    Private _modelUnitsTimestamp As Integer = -1

    Private _filtersEnabled As Boolean
    Private _sortingEnabled As Boolean
    Private _isSoftLocked As Boolean

#End Region

#Region "Internal constructors"
    ''' <summary>
    ''' Expects the reader to sit at the start of a model section; sections are read one after
    ''' another with no offsets, so misreading one shifts every later read.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Friend Sub New(parent As Cube, reader As Serialization.StreamSectionReader, modelSectionType As Cube.SectionType, mergeToExistingCube As Boolean, validateReferencesInStream As Boolean, dropInvalidReferencesInStream As Boolean, cubeModelLayer As Layers.ICubeModelLayer, invalidActors As HashSet(Of Integer))
        UseUnsafeRowReferences = True
        _cube = parent


        InitReferenceGeometry()

        _modelViews = New Belritro.Simplebim.Developer.Core.DataCube.DataModelView.ModelViewCollection(Me)
        _tables = New ModelTableCollection(Me)
        _groupCategories = New ModelRowGroupCategoryCollection(Me)
        _groups = New ModelRowGroupCollection(Me)
        _identities = New ModelIdentityCollection(Me)
        _classifications = New ModelClassificationCollection(Me)
        _projectionReferenceValues = New Dictionary(Of Integer, ReferenceValueList)()
        _appearance2DReferenceValues = New Dictionary(Of Integer, ReferenceValueList)()
        _modelHelper = New ModelHelper(Me)
        InitializeModelUnits()

        ' ResumeEvents is the last step, so an exception partway through the load leaves events
        ' suspended.
        SuspendEvents(False)

        'Keyvalue
        Dim modelKeyValue = reader.ReadInt32()
        ' Merging gives the model a fresh key and records the old-to-new mapping on the cube; with
        ' NextKeyValue 5 and stream key 3, the model gets 6 and 3 maps to 6.
        If mergeToExistingCube Then
            NextKeyValue += 1
            _keyValue = NextKeyValue
            parent.MapModelKey(modelKeyValue, _keyValue)
        Else
            ' Without merging the stream key is kept and NextKeyValue is raised to it, so a later
            ' merge cannot hand it out again; stream key 8 with NextKeyValue 5 leaves both at 8.
            _keyValue = modelKeyValue
            If modelKeyValue > NextKeyValue Then
                NextKeyValue = modelKeyValue
            End If
        End If

        'Meta
        Dim metadataSectionVersion = reader.ReadByte()
        ' Only this one version byte is accepted; any other throws through the reader before
        ' settings are read.
        If (metadataSectionVersion = 3) Then
            _metadata = New MetadataCollection(reader, True)
        Else
            reader.ThrowUnsupportedVersion(String.Format("Unsupported metadata section version '{0}'.", metadataSectionVersion))
        End If


        'Settings
        Dim settingsSectionVersion = reader.ReadByte()
        ' Settings likewise require one exact version byte.
        If (settingsSectionVersion = 49) Then
            reader.Validate("Adding settings")
            _settings = New ModelSettings(reader)
        Else
            reader.ThrowUnsupportedVersion(String.Format("Unsupported metadata section version '{0}'.", settingsSectionVersion))
        End If

        'Units
        Dim unitsSectionVersion = reader.ReadByte()
        If unitsSectionVersion = 52 Then
            reader.Validate("Adding units")
            ' The count is a single byte, so at most 255 units are read.
            Dim unitCount = reader.ReadByte()
            For unitIndex As Int32 = 1 To unitCount
                Dim unitName As String = reader.ReadString()
                Dim unitDefinition As UnitDefinitionBase = Nothing
                ' Blank or whitespace names are skipped without a warning.
                If Not String.IsNullOrWhiteSpace(unitName) Then
                    ' The prefix is stripped and the rest becomes the unit name: "Monetary - EUR"
                    ' yields a MonetaryUnit named "EUR".
                    If unitName.StartsWith("Monetary - ") Then
                        unitName = unitName.Substring("Monetary - ".Length)
                        unitDefinition = New MonetaryUnit(unitName)
                    ElseIf unitName.Equals("Monetary", StringComparison.OrdinalIgnoreCase) OrElse unitName.Equals("$", StringComparison.OrdinalIgnoreCase) Then
                        unitDefinition = New MonetaryUnit(unitName)
                    End If
                    ' Any other name is looked up through the application's unit utility; an
                    ' unknown name only warns and the unit is left out.
                    If (unitDefinition Is Nothing) AndAlso (Not Application.UnitUtility.TryGetUnitDefinition(unitName, unitDefinition)) Then
                        Application.ReportWarning($"The unit '{unitName}' is not a valid unit definition.")
                    End If
                    ' A unit that resolves but is refused by Units.SetUnit also only warns, so
                    ' loading continues with the units that were accepted.
                    If (unitDefinition IsNot Nothing) AndAlso (Not Units.SetUnit(unitDefinition)) Then
                        Application.ReportWarning(
                        $"The unit with the id '{unitName}' couldn't be added into the model.")
                    End If
                End If
            Next

        Else
            reader.ThrowUnsupportedVersion(String.Format("Unsupported metadata section version '{0}'.", unitsSectionVersion))
        End If

        Dim geometry3DKeyValue = reader.ReadInt32()
        ' The key of the model's 3D reference geometry; -1 means none and is kept as it is. Other keys are remapped
        ' only when merging.
        If mergeToExistingCube AndAlso geometry3DKeyValue <> -1 Then
            geometry3DKeyValue = _cube.TranslateReferenceGeometryKey(geometry3DKeyValue)
        End If
        _referenceGeometry3DIndex = geometry3DKeyValue

        ' Only this section type stores the 2D reference geometry key. For other types the model
        ' keeps none.
        If modelSectionType = Cube.SectionType.ModelsVersion80 Then
            Dim geometry2DKeyValue As Int32 = reader.ReadInt32()
            If mergeToExistingCube AndAlso geometry2DKeyValue <> -1 Then
                geometry2DKeyValue = _cube.TranslateReferenceGeometryKey(geometry2DKeyValue)
            End If
            _reference2DID = geometry2DKeyValue
        End If

        ' Registers this model with its 3D reference geometry once the 3D key has been set.
        If HasReferenceGeometry3D Then
            ReferenceGeometry3D.AddModel(Me)
        End If

        ' Each appearance override is stored as a presence flag followed by a string.
        If reader.ReadBoolean() Then
            SetAppearance3DOverride(reader.ReadString())
        End If

        ' Other section types store no 2D override flag, so the flag is read only for these three
        ' types.
        If modelSectionType = Cube.SectionType.ModelsVersion67 Or modelSectionType = Cube.SectionType.significantlyImprovedFurtherRevisedVersion Or modelSectionType = Cube.SectionType.ModelsVersion80 Then
            If reader.ReadBoolean() Then
                SetAppearance2DOverride(reader.ReadString())
            End If
        End If


        'World offset
        _geometry3DOffset = New Vector3(reader.ReadDouble(), reader.ReadDouble(), reader.ReadDouble())

        'Identity definitions
        Dim identitiesCount = reader.ReadInt32()
        ' Identity definitions go through Tables.LoadTable and classification definitions through
        ' Tables.LoadColumns, both before any row or cell section is read.
        For i = 1 To identitiesCount
            Tables.LoadTable(reader, modelSectionType, mergeToExistingCube)
        Next

        'Classification definitions
        Dim classificationsCount = reader.ReadInt32()
        For i = 1 To classificationsCount
            Tables.LoadColumns(reader, mergeToExistingCube)
        Next
        ' Removed after the definitions load, so the setting is dropped from the model even when
        ' the stream carried it.
        Settings.Remove($"Decimator.PointOfOrigo")

        ' process tables

        'Table Definitions/Metadata
        Dim modelTableCount = reader.ReadInt32()
        ' Rows for every table load in one pass and cells in a second pass, so all rows exist
        ' before any cell is read; each pass resolves its table through ReadTable and passes the
        ' cube's stream key for that table.
        For tableIndex = 1 To modelTableCount
            Dim table = ReadTable(reader, mergeToExistingCube)
            Dim referenceKeyValue = parent.StreamTableKey(table.KeyValue)
            Tables.LoadRows(reader, modelSectionType, mergeToExistingCube, table, referenceKeyValue, invalidActors)
        Next

        'Table Contents
        Dim cellTableCount = reader.ReadInt32()
        For tableIndex = 1 To cellTableCount
            Dim table = ReadTable(reader, mergeToExistingCube)
            Dim referenceKeyValue = parent.StreamTableKey(table.KeyValue)
            ' The two reference flags reach only this call, so checking or dropping stream
            ' references applies to cell contents alone.
            Tables.LoadCells(reader, mergeToExistingCube, validateReferencesInStream, dropInvalidReferencesInStream, table, referenceKeyValue)
        Next
        ReadGroupCategoryDefinitions(reader, mergeToExistingCube)

        'Reference geometry
        If modelSectionType = Cube.SectionType.significantlyImprovedFurtherRevisedVersion Or modelSectionType = Cube.SectionType.ModelsVersion80 Then
            ' The stored section type byte is checked against the reader by its name before any
            ' map is read.
            Dim geometryMapType = CType(reader.ReadByte(), Cube.SectionType)
            reader.Validate(geometryMapType.ToString())
            _geometryNodeToRowMaps = New Dictionary(Of Integer, GeometryNodeToRowMap)()

            ' The upper bound of a For loop is evaluated once, so each count is read once before
            ' its loop body reads entries.
            For mapIndex = 1 To reader.ReadInt32()
                Dim mapKeyValue As Int32 = _cube.ReadRowKey(reader, mergeToExistingCube)
                Dim geometryNodeMap As GeometryNodeToRowMap = New GeometryNodeToRowMap()
                Dim nodeKeyValue As Integer
                Dim rowKeyValue As Integer
                ' Maps are keyed by row key, and Dictionary.Add throws if two maps share one;
                ' entries inside a map use AddOrReplace, so a repeated node key keeps the last row
                ' read.
                _geometryNodeToRowMaps.Add(mapKeyValue, geometryNodeMap)

                For nodeIndex = 1 To reader.ReadInt32()
                    nodeKeyValue = _cube.ReadNodeKey(reader, mergeToExistingCube)
                    rowKeyValue = _cube.ReadRowKey(reader, mergeToExistingCube)
                    geometryNodeMap.AddOrReplace(nodeKeyValue, rowKeyValue)
                Next
            Next

        End If
        ' Runs after the geometry maps and before the model views; an error from the layer is
        ' reported and not rethrown, so the load still completes.
        If cubeModelLayer IsNot Nothing Then
            Try
                cubeModelLayer.Process(Me)
            Catch ex As Exception
                Application.ReportError($"Error while processing model layer.", ex)
            End Try
        End If

        'Model views
        Dim modelViewCount = reader.ReadInt32()
        For viewIndex = 1 To modelViewCount
            ModelViews.Load(reader, mergeToExistingCube)
        Next
        ' Runs only once tables, geometry maps and views are all in place, and before events
        ' resume.
        InitProjected3DProperties()
        UseUnsafeRowReferences = False
        ResumeEvents()
    End Sub
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Function ReadTable(reader As StreamSectionReader, mergeToExistingCube As Boolean) As Table
        ' Reads one table key and resolves it in Tables, translating it through the cube first
        ' when merging.
        Dim tableKeyValue As Int32 = reader.ReadInt32()
        If mergeToExistingCube Then
            tableKeyValue = Cube.MapTableKey(tableKeyValue)
        End If

        Return Tables(tableKeyValue)
    End Function

#End Region

End Class
End Namespace
