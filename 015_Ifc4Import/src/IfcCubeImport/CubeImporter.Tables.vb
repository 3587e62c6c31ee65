' Links the IFC engine's entity definitions to the data model's tables and columns, and prepares
' shared geometry buffers before instances are read. CreateModelTables resolves a set of entity
' handles by name through IfcEngine.sdaiGetEntity, fetches tables from _model and adds one string
' column to each. AllocateGeometryBuffers builds two handle dictionaries from tables carrying
' hierarchy classifications, indexes tables and their mapped columns by engine handle, counts the
' model's instances into _cellIndex, and sizes the shared geometry arrays unless geometry is
' turned off. Each step runs only when its StringLookup flag allows it, and the handle lookups
' need _modelHandle to be open.
Imports System.Runtime.InteropServices.WindowsRuntime
Imports Belritro.GeometryServices
Imports Belritro.simplebim.Developer.Core.Application.Globals.CoreProperty.Performance
Imports Belritro.simplebim.Developer.Core.DataCube
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.DataCube.Folding
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Item
Imports Belritro.simplebim.Developer.Core.DataCube.Modules.BIMBase
Imports Belritro.simplebim.Developer.Core.Decimator
Imports Belritro.simplebim.Developer.Core.Libraries
Imports Belritro.simplebim.Developer.Core.Libraries.DC
Imports Belritro.simplebim.Developer.Core.Libraries.IFC4
Imports Belritro.simplebim.Developer.Core.Math
Imports Belritro.simplebim.Developer.Core.Modules.IFC4Dravarex
Imports Belritro.simplebim.Developer.Core.Runtime
Imports Belritro.simplebim.Developer.Core.Runtime.Logging
Imports Belritro.simplebim.Developer.Core.Runtime.Threading
Imports FeatureFlags
Imports IfcGeometryImport
Imports typ = Belritro.simplebim.Developer.Core.DataCube.DataModel.Types


Namespace IfcCubeImport
Partial Friend Class CubeImporter
    Implements Belritro.simplebim.Developer.Core.Progress.IWithProgressReporting


    ''' <summary>
    ''' Entity definition handles resolved by name in CreateModelTables; they stay zero if that
    ''' method returns early, and elsewhere here a zero handle is treated as a name the engine does
    ''' not know.
    ''' </summary>
    Private _firstEntityHandle As Long
    Private _thirdEntityHandle As Long
    Private _fourthEntityHandle As Long
    Private _classificationTypeCode As Long
    Private _classificationOffset As Long
    Private _connectionTypeId As Long
    Private _eighthEntityHandle As Long
    Private _ninthEntityHandle As Long
    Private _propertyRowCode As Long
    Private _colorOffset As Long
    Private _layerOffset As Long
    Private _actorRowCode As Long
    Private _fourteenthEntityHandle As Long
    Private _fifteenthEntityHandle As Long
    Private _sixteenthEntityHandle As Long
    Private _documentOffset As Long
    Private _costOffset As Long
    Private _firstMaterialRowCode As Long
    Private _materialTypeId As Long

    ''' <summary>
    ''' Tables fetched by name in CreateModelTables; each one receives exactly one of the string
    ''' columns below.
    ''' </summary>
    Private ProjectTable As Table
    Private ConnectionTable As Table
    Private ReferenceTable As Table
    Private ValueTable As Table
    Private ElementTable As Table
    Private GroupTable As Table
    Private RelationTable As Table
    Private MaterialTable As Table
    ''' <summary>
    ''' Columns returned by Columns.Add in CreateModelTables, one per table, in the same order as
    ''' the tables above.
    ''' </summary>
    Private _idColumn As ColumnBase
    Private _nameColumn As ColumnBase
    Private _keyColumn As ColumnBase
    Private _typeColumn As ColumnBase
    Private _parentColumn As ColumnBase
    Private _descriptionColumn As ColumnBase
    Private _actorColumn As ColumnBase
    Private _codeColumn As ColumnBase
    Private _materialColumn As ColumnBase

#REGION "PTS Extension"

#End Region

    ''' <summary>
    ''' Resolves the entity handles, then fetches the tables, then adds the columns; the tables must
    ''' be assigned before the column step, which dereferences them.
    ''' </summary>
    Private Sub CreateModelTables()
        ' When flag 176 is not set, nothing is resolved: handles keep their current values and the
        ' table and column fields stay as they were.
        If Not StringLookup.IsFlagSet(176) Then
            Return
        End If
        _firstEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37382))
        _contextTypeA = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37400))
        _thirdEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37442))
        _fourthEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37486))
        _classificationTypeCode = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37504))
        _classificationOffset = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37546))
        _connectionTypeId = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37568))
        _eighthEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37614))
        _ninthEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37632))
        _propertyRowCode = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37674))
        _colorOffset = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37696))
        _layerOffset = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37742))
        _actorRowCode = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37780))
        _fourteenthEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37828))
        _fifteenthEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37848))
        _sixteenthEntityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37892))
        _documentOffset = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37910))
        _costOffset = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37952))
        _firstMaterialRowCode = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(37996))
        _materialTypeId = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(38018))
        ContextTable = _model.Tables(StringLookup.GetString(38064))
        ProjectTable = _model.Tables(StringLookup.GetString(38092))
        ConnectionTable = _model.Tables(StringLookup.GetString(38120))
        ReferenceTable = _model.Tables(StringLookup.GetString(38152))
        ValueTable = _model.Tables(StringLookup.GetString(38180))
        ElementTable = _model.Tables(StringLookup.GetString(38212))
        GroupTable = _model.Tables(StringLookup.GetString(38260))
        RelationTable = _model.Tables(StringLookup.GetString(38290))
        MaterialTable = _model.Tables(StringLookup.GetString(38318))
        ' Each column is created as ColumnType.String under an identity looked up on _model, and
        ' the returned column object is kept so rows can be written to it later.
        _idColumn = ContextTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38350), _model), ColumnType.String)
        _nameColumn = ProjectTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38402), _model), ColumnType.String)
        _keyColumn = ConnectionTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38454), _model), ColumnType.String)
        _typeColumn = ReferenceTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38506), _model), ColumnType.String)
        _parentColumn = ValueTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38558), _model), ColumnType.String)
        _descriptionColumn = ElementTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38610), _model), ColumnType.String)
        _actorColumn = GroupTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38662), _model), ColumnType.String)
        _codeColumn = RelationTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38714), _model), ColumnType.String)
        _materialColumn = MaterialTable.Columns.Add(DC.Identities.GetIdentity(StringLookup.GetString(38766), _model), ColumnType.String)
    End Sub


    ''' <summary>
    ''' Returns a dictionary keyed by engine entity handle, with every value False, for tables
    ''' classified under the inheritance hierarchy key; each matching table also gets a column added
    ''' from three identities.
    ''' </summary>
    Private Function CollectInheritedTables() As Dictionary(Of Long, Boolean)
        Dim result As New Dictionary(Of Long, Boolean)
        Dim hierarchyKey As ClassificationKey = _model.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(StringLookup.GetString(38818))).Key
        Dim firstIdentity As IdentityBase = DC.Identities.GetIdentity(StringLookup.GetString(38842), _model)
        Dim secondIdentity As IdentityBase = DC.Identities.GetIdentity(StringLookup.GetString(38866), _model)
        Dim thirdIdentity As IdentityBase = DC.Identities.GetIdentity(StringLookup.GetString(38894), _model)

        For Each t As Table In _model.Tables
            ' GetDecimate is read again for every table; with decimation on, tables that already
            ' carry a particular identity are skipped entirely, so they neither enter the result
            ' nor receive the column.
            If _options.GetDecimate() Then
                If t.Classifications.Contains(hierarchyKey) AndAlso Not t.Identities.Contains(StringLookup.GetString(38924)) Then
                    Dim entity As Long = 0
                    entity = IfcEngine.sdaiGetEntity(_modelHandle, t.Name)
                    ' Tables whose name the engine does not recognise resolve to zero and are left
                    ' out.
                    If entity <> 0 Then
                        ' Dictionary.Add throws if two tables resolve to the same entity handle.
                        result.Add(entity, False)
                        ' The column is added only after the handle check succeeds, so unresolved
                        ' tables are never changed.
                        t.Columns.Add(secondIdentity, firstIdentity, thirdIdentity)
                    End If
                End If
            Else
                If t.Classifications.Contains(hierarchyKey) Then
                    Dim classifiedEntity As Long = 0
                    classifiedEntity = IfcEngine.sdaiGetEntity(_modelHandle, t.Name)
                    If classifiedEntity <> 0 Then
                        result.Add(classifiedEntity, False)
                        t.Columns.Add(secondIdentity, firstIdentity, thirdIdentity)
                    End If
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Same scan as CollectInheritedTables but for a different hierarchy key, with no decimation
    ''' filter and no columns added; only the handle dictionary, with every value False, is
    ''' produced.
    ''' </summary>
    Private Function CollectClassifiedTableHandles() As Dictionary(Of Long, Boolean)
        Dim result As New Dictionary(Of Long, Boolean)
        Dim classKey As ClassificationKey = _model.Cube.Classifications(Belritro.simplebim.Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(StringLookup.GetString(38972))).Key

        For Each t As Table In _model.Tables
            If t.Classifications.Contains(classKey) Then
                Dim entity As Long = 0
                entity = IfcEngine.sdaiGetEntity(_modelHandle, t.Name)
                If entity <> 0 Then
                    result.Add(entity, False)
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds the per-import lookup state and buffer sizes; it does nothing unless flag 180 is set.
    ''' </summary>
    Private Sub AllocateGeometryBuffers()
        If Not StringLookup.IsFlagSet(180) Then
            Return
        End If

        Dim elementClassKey As ClassificationKey
        Dim hierarchyKey As String
        Dim entityHandle As Long
        Dim iterEntity As Long = 0
        Dim instance As Long
        Dim iterState As Long = 0

        hierarchyKey = Belritro.simplebim.Developer.Core.Libraries.IFC4.Classifications.GetInheritanceHierarchyKey(StringLookup.GetString(39004))
        entityHandle = IfcEngine.sdaiGetEntity(_modelHandle, StringLookup.GetString(39028))
        elementClassKey = _model.Cube.Classifications(hierarchyKey).Key

        ' Starting the iteration from 0 returns the model's first instance, or 0 when the model
        ' has none, which leaves the counting loop below with zero passes.
        instance = IfcEngine.iterateOverInstances(_modelHandle, 0, iterEntity, iterState)

        ' Both dictionaries are rebuilt from the current tables, so columns that
        ' CollectInheritedTables adds are in place before IndexTablesAndColumns enumerates table
        ' columns.
        _hasReferenceFlags = CollectInheritedTables()
        _classifiedEntityFlags = CollectClassifiedTableHandles()

        ' New dictionaries are created here and filled by IndexTablesAndColumns; if that method
        ' returns early they stay empty but are not Nothing.
        _tablesByHandle = New Dictionary(Of Long, Table)
        _columnHandles = New Dictionary(Of ColumnBase, Long)

        IndexTablesAndColumns(_tablesByHandle, _columnHandles)

        ' _cellIndex ends as the number of instances visited: with three instances the loop body
        ' runs three times and _cellIndex is 3. The iterator state is reset before each call that
        ' continues from the previous instance.
        _cellIndex = 0
        While instance <> 0
            _cellIndex += 1
            iterEntity = 0
            iterState = 0
            instance = IfcEngine.iterateOverInstances(_modelHandle, instance, iterEntity, iterState)
        End While

        ' Buffers are sized from GeometryLoader thresholds, not from the instance count. Vertices
        ' scale by GetGeometryCodeForLoadNormals and normals by 3; the helper index size uses
        ' floating division, so a threshold of 10 gives CInt(10 / 3 * 4) = CInt(13.33) = 13.
        If Not _options.GetNoGeometry() Then
            ReferenceGeometry.SharedGeometryArrays.SetInstanceVerticesSize(CInt(GeometryLoader.InstanceBufferThreshold * _options.GetGeometryCodeForLoadNormals()))
            ReferenceGeometry.SharedGeometryArrays.SetInstanceVerticesSingleSize(CInt(GeometryLoader.InstanceBufferThreshold * _options.GetGeometryCodeForLoadNormals()))
            ReferenceGeometry.SharedGeometryArrays.SetInstanceNormalsSize(CInt(GeometryLoader.InstanceBufferThreshold * 3))
            ReferenceGeometry.SharedGeometryArrays.SetInstanceNormalsSingleSize(CInt(GeometryLoader.InstanceBufferThreshold * 3))
            ReferenceGeometry.SharedGeometryArrays.SetInstanceIndicesIntegerSize(CInt(GeometryLoader.InstanceBufferThreshold))
            ReferenceGeometry.SharedGeometryArrays.SetInstanceIndicesIntegerHelperSize(CInt(GeometryLoader.InstanceBufferThreshold / 3 * 4))
            ReferenceGeometry.SharedGeometryArrays.SetInstanceIndicesUIntegerSize(CInt(GeometryLoader.InstanceBufferThreshold))

            ' The face buffer uses LargeModelThreshold rather than the per-instance threshold used
            ' for the arrays above.
            ReferenceGeometry.SharedGeometryArrays.SetInstanceFacesIntegerSize(CInt(GeometryLoader.LargeModelThreshold))
        End If
    End Sub

    ''' <summary>
    ''' Membership test against _excludedEntityHandles by engine entity handle.
    ''' </summary>
    Private Function ContainsExcludedEntity(ByVal entity As Long) As Boolean
        Return _excludedEntityHandles.Contains(entity)
    End Function

    ''' <summary>
    ''' Membership test against _excludedTableKeys by table key rather than by name or handle.
    ''' </summary>
    Private Function IsExcludedTable(ByVal t As Table) As Boolean
        Return _excludedTableKeys.Contains(t.Key)
    End Function

    ''' <summary>
    ''' Fills tableIndexDict with engine entity handle to table, and columnIndexDict with column to
    ''' engine attribute definition handle, for columns that have an IFC identity mapping.
    ''' </summary>
    Private Sub IndexTablesAndColumns(ByVal tableIndexDict As Dictionary(Of Long, Table) _
                                      , ByVal columnIndexDict As Dictionary(Of ColumnBase, Long))

        ' This gate is inverted compared with the other methods here: it returns when flag 184 is
        ' set, leaving both dictionaries unchanged.
        If StringLookup.IsFlagSet(184) Then
            Return
        End If

        Dim iid As IdentityBase = Nothing
        Dim tableIndex As Long = 0
        Dim columnIndex As Long
        Dim ifcVersion As Belritro.simplebim.Developer.Core.Libraries.IFC4.IfcVersion

        ' If a particular metadata key is present, columns are mapped using IFC2x3 identities;
        ' otherwise IFC4 identities are used. This choice decides which attribute names are looked
        ' up below.
        If _model.Metadata.Contains(StringLookup.GetString(39070)) Then
            ifcVersion = Belritro.simplebim.Developer.Core.Libraries.IFC4.IfcVersion.ifc2x3
        Else
            ifcVersion = Belritro.simplebim.Developer.Core.Libraries.IFC4.IfcVersion.ifc4
        End If

        For Each t As Table In _model.Tables
            ' Tables whose name is not an engine entity resolve to zero and are skipped together
            ' with all their columns; Add throws if two tables share a handle.
            tableIndex = IfcEngine.sdaiGetEntity(_modelHandle, t.Name)
            If tableIndex <> 0 Then
                tableIndexDict.Add(tableIndex, t)
                For Each c As ColumnBase In t.Columns
                    ' Columns without an identity for the chosen IFC version are left out of
                    ' columnIndexDict; a mapped column is stored even if sdaiGetAttrDefinition
                    ' returns zero for it.
                    columnIndex = 0
                    If Belritro.simplebim.Developer.Core.Libraries.IFC4.Identities.TryGetIfcIdentity(c, ifcVersion, iid) Then
                        columnIndex = IfcEngine.sdaiGetAttrDefinition(tableIndex, iid.Name)
                        columnIndexDict.Add(c, columnIndex)
                    End If
                Next
            End If
        Next
    End Sub

End Class
End Namespace
