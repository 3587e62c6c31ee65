' Holds the cube's id translation tables and its owned collections. Each Read helper takes an
' Int32 from a StreamSectionReader and, when allowMiss is True, translates it through a dictionary
' filled earlier by the matching Add method, so the Add calls must come before the reads that
' depend on them. Rows are looked up by one Long key that packs the model id and the object id
' together. Initialize builds the collections and seeds default 2D and 3D appearances. ReleaseMaps
' drops every translation dictionary, WriteSelections writes the selection table as a section, and
' IsEmpty checks the content collections.
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Lorrevan.Developer.Core.DataCube.Serialization
Imports Belritro.Lorrevan.Developer.Core.DataCube.DataModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.Settings
Imports Belritro.Lorrevan.Developer.Core.DataCube.ReferenceGeometry
Imports System.Drawing
Imports System.IO

Namespace Global.Belritro.Lorrevan.Developer.Core.DataCube


    Partial Public NotInheritable Class Cube
        Implements IWithAppearance3D, IWithAppearance2D, IDisposable

    ''' <summary>
    ''' Contains ID of identification (attribute "IdentificationId").
    ''' </summary>
    Private _idMap_IdentificationId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of metadata (attribute "MetadataId").
    ''' </summary>
    Private _idMap_MetadataId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of qualifier (attribute "QualifierId").
    ''' </summary>
    Private _idMap_QualifierId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of geometry (attribute "GeometryId").
    ''' </summary>
    Private _idMap_GeometryId As Dictionary(Of Integer, Integer)

    Private _idMap_Geometry As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of source element (attribute "SourceElementId").
    ''' </summary>
    Private _idMap_SourceElementId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of attribute (attribute "AttributeId").
    ''' </summary>
    Private _idMap_AttributeSymbol As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Dictionary is used to keep native (optimized by native reader) and reader IDs similar.
    ''' </summary>
    Private _idMap_Symbol As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of category (attribute "CategoryId").
    ''' </summary>
    Private _idMap_CategoryId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' The key is ModelObjectKey(modelId, objectId), so every lookup has to build the same key to
    ''' find a row.
    ''' </summary>
    Private _idMap_ModelObjectId As Dictionary(Of Long, DataModel.Row)

    ''' <summary>
    ''' Contains ID of object (attribute "ObjectId").
    ''' </summary>
    Private _idMap_ObjectId As Dictionary(Of Integer, Integer)

    Private _idMap_ClassificationId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Contains ID of model (attribute "ModelId").
    ''' </summary>
    Private _idMap_ModelId As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Only read through IsIdResequenced.
    ''' </summary>
    Private _isIdResequenced As Boolean

    ''' <summary>
    ''' Created first in Initialize, with this cube passed as owner, like the other collections
    ''' below.
    ''' </summary>
    Private _models As CubeModelCollection

    Private _identificationSources As CubeIdentificationSourceCollection

    Private _identificationSchemas As CubeIdentificationSchemaCollection

    Private _identities As CubeIdentityCollection

    Private _classifications As CubeClassificationCollection

    Private _referenceGeometries As ReferenceGeometryCollection

    Private _appearances2D As Appearance2DCollection

    Private _appearances3D As Appearance3DCollection

    Private _storedData As BitPacker

    Private _metadata As MetadataCollection

    Private _settings As CubeSettings

    ''' <summary>
    ''' Dictionary is used for decompression. There is stored concatenated drawing and model name.
    ''' </summary>
    Private _selections As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Flag indicates that the cube is disposed.
    ''' </summary>
    Private _isDisposed As Boolean

    ''' <summary>
    ''' Reads a symbol id and, when allowMiss is True, translates it through the table filled by
    ''' AddSymbolId. A value of -1 is passed through untranslated in both cases. A nonnegative id
    ''' with no entry throws KeyNotFoundException.
    ''' </summary>
    Friend Function ReadSymbolId(ByVal reader As StreamSectionReader,
                                 ByVal allowMiss As Boolean) As Integer

        Dim id As Integer
        Dim id2 As Integer


        id = reader.ReadCubeInt32ValueAuto()
        If allowMiss AndAlso id <> -1 Then
            id2 = _idMap_Symbol(id)
        Else
            id2 = id
        End If

        Return id2

    End Function


    ''' <summary>
    ''' Uses the dictionary indexer, so an id never registered through AddCategoryId throws
    ''' KeyNotFoundException instead of returning a default.
    ''' </summary>
    Friend Function GetCategoryId(ByVal id As Integer) As Integer

        Return _idMap_CategoryId(id)

    End Function


    ''' <summary>
    ''' Same lookup rule as GetCategoryId, against the table filled by AddModelId.
    ''' </summary>
    Friend Function GetModelId(ByVal id As Integer) As Integer

        Return _idMap_ModelId(id)

    End Function


    ''' <summary>
    ''' Registers the row in two tables: the packed model/object key maps to the row itself, and the
    ''' bare object id maps to row.Id for ReadObjectId.
    ''' </summary>
    Friend Sub AddModelObject(ByVal modelId As Integer, ByVal objectId As Integer, ByVal row As DataModel.Row)

        Dim objectRef As ReferenceValue

        objectRef = New ReferenceValue(modelId, objectId)

        _idMap_ModelObjectId.Add(ModelObjectKey(modelId, objectId), row)
        ' Keyed by objectId alone, so the same object id under two different models makes this Add
        ' throw ArgumentException, even though the packed key above differs.
        _idMap_ObjectId.Add(objectId, row.Id)

    End Sub


    ''' <summary>
    ''' When allowMiss is False, the raw stream value is returned. Otherwise it is translated
    ''' through the table built by AddModelObject, and a missing id throws.
    ''' </summary>
    Friend Function ReadObjectId(ByVal reader As StreamSectionReader,
                                 ByVal allowMiss As Boolean) As Integer

        Dim id As Integer
        Dim id2 As Integer


        id = reader.ReadCubeInt32ValueAuto()

        If allowMiss = False Then
            id2 = id
        Else
            id2 = _idMap_ObjectId(id)
        End If

        Return id2

    End Function


    ''' <summary>
    ''' With allowMiss False, the row is resolved only within the given model's rows. Otherwise the
    ''' cube-wide packed-key table is used, which throws if the pair was never added.
    ''' </summary>
    Friend Function ReadObjectRow(ByVal reader As StreamSectionReader,
                                  ByVal allowMiss As Boolean, ByVal model As Model) As DataModel.Row

        Dim modelId As Integer
        Dim objectId As Integer


        ' Model id is read before object id, so this order must match the order in which the pair
        ' is written.
        modelId = reader.ReadCubeInt32ValueAuto()
        objectId = reader.ReadCubeInt32ValueAuto()

        If allowMiss = False Then
            Return model.Rows.GetRow(modelId, objectId)

        Else
            Return GetModelObject(modelId, objectId)
        End If

    End Function


    ''' <summary>
    ''' Indexer lookup, so an unknown pair throws KeyNotFoundException. Use TryGetModelObject when
    ''' absence is expected.
    ''' </summary>
    Friend Function GetModelObject(ByVal modelId As Integer, ByVal objectId As Integer) As DataModel.Row

        Dim ref As ReferenceValue

        ref = New ReferenceValue(modelId, objectId)

        Return _idMap_ModelObjectId(ModelObjectKey(modelId, objectId))

    End Function


    ''' <summary>
    ''' Packs the model id into the high 32 bits and the object id into the low 32 bits, giving one
    ''' distinct key per pair.
    ''' </summary>
    Private Shared Function ModelObjectKey(ByVal modelId As Integer, ByVal objectId As Integer) As Long

        ' The mask stops a negative object id from sign-extending. For example, modelId 1 and
        ' objectId -1 give 4294967296 Or 4294967295, which is 8589934591. Without the mask,
        ' CLng(-1) would set all 64 bits and the key would be -1 for every model.
        Return (CLng(modelId) << 32) Or (CLng(objectId) And &HFFFFFFFFL)

    End Function


    ''' <summary>
    ''' Returns False and sets row to Nothing when the pair is absent, instead of throwing.
    ''' </summary>
    Friend Function TryGetModelObject(ByVal modelId As Integer, ByVal objectId As Integer, ByRef row As DataModel.Row) As Boolean

        Dim ref As ReferenceValue

        ref = New ReferenceValue(modelId, objectId)

        Return _idMap_ModelObjectId.TryGetValue(ModelObjectKey(modelId, objectId), row)

    End Function


    ''' <summary>
    ''' Dictionary.Add throws on a duplicate old value, so each stream id can be mapped only once.
    ''' The same holds for the other Add methods.
    ''' </summary>
    Friend Sub AddSymbolId(ByVal oldValue As Integer, ByVal newValue As Integer)

        _idMap_Symbol.Add(oldValue, newValue)

    End Sub


    Friend Sub AddCategoryId(ByVal guid As Integer, ByVal rowId As Integer)

        _idMap_CategoryId.Add(guid, rowId)

    End Sub


    Friend Sub AddClassificationId(ByVal guid As Integer, ByVal rowId As Integer)

        _idMap_ClassificationId.Add(guid, rowId)

    End Sub


    Friend Sub AddModelId(ByVal guid As Integer, ByVal rowId As Integer)

        _idMap_ModelId.Add(guid, rowId)

    End Sub


    ''' <summary>
    ''' With allowMiss True, the source-element table is tried first and the attribute-symbol table
    ''' second. Both tables translate into the same id space here.
    ''' </summary>
    Friend Function ReadSourceElementId(ByVal reader As StreamSectionReader,
                                        ByVal allowMiss As Boolean) As Integer

        Dim id, newId As Integer

        id = reader.ReadCubeInt32ValueAuto()

        If allowMiss = False Then
            Return id

        ElseIf _idMap_SourceElementId.TryGetValue(id, newId) Then
            Return newId

        Else
            ' If this lookup also misses, TryGetValue leaves newId at 0, so an id found in neither
            ' table comes back as 0 rather than throwing.
            _idMap_AttributeSymbol.TryGetValue(id, newId)
            Return newId
        End If


    End Function


    Friend Sub AddSourceElementId(ByVal oldValue As Integer, ByVal newValue As Integer)

        _idMap_SourceElementId.Add(oldValue, newValue)

    End Sub


    Friend Function GetSourceElementId(ByVal id As Integer) As Integer

        Return _idMap_SourceElementId(id)

    End Function


    Friend Sub AddAttributeSymbolId(ByVal oldValue As Integer, ByVal newValue As Integer)

        _idMap_AttributeSymbol.Add(oldValue, newValue)

    End Sub


    ''' <summary>
    ''' Indexer lookup, which throws for an id not added through AddAttributeSymbolId.
    ''' </summary>
    Friend Function GetAttributeSymbolId(ByVal id As Integer) As Integer

        Return _idMap_AttributeSymbol(id)

    End Function


    ''' <summary>
    ''' Section layout: an unsigned count, then for each entry its integer value followed by its
    ''' string key. The pairs come out in the dictionary's enumeration order.
    ''' </summary>
    Friend Sub WriteSelections(ByVal outStream As BinaryWriter)

        Dim sectionWriter As StreamSectionWriter

        sectionWriter = New StreamSectionWriter(CCubeSectionType.Selection, Me, outStream)

        Try
            ' The count goes first so that a reader knows how many value/key pairs follow.
            sectionWriter.WriteInt32Unsigned(_selections.Count)

            For Each selection As KeyValuePair(Of String, Integer) In _selections
                sectionWriter.WriteInt32Unsigned(selection.Value)
                sectionWriter.WriteString(selection.Key)
            Next

            ' Flush is inside the Try, so a write failure skips it, but the Finally still disposes
            ' the writer.
            sectionWriter.Flush()

        Finally

            sectionWriter?.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' After this runs, every Read, Get and Add method above that touches these dictionaries throws
    ''' NullReferenceException.
    ''' </summary>
    Private Sub ReleaseMaps()

        _idMap_IdentificationId = Nothing
        _idMap_MetadataId = Nothing
        _idMap_QualifierId = Nothing
        _idMap_GeometryId = Nothing
        _idMap_Geometry = Nothing

        _idMap_Symbol = Nothing
        _idMap_CategoryId = Nothing
        _idMap_ModelObjectId = Nothing
        _idMap_ObjectId = Nothing
        _idMap_ClassificationId = Nothing

        _idMap_ModelId = Nothing
        _idMap_SourceElementId = Nothing
        _idMap_AttributeSymbol = Nothing

    End Sub


    Friend ReadOnly Property IsIdResequenced As Boolean
        Get
            Return _isIdResequenced
        End Get
    End Property


    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()

        Initialize()

    End Sub

    ''' <summary>
    ''' Each collection is created only when it is still Nothing, and each default appearance is
    ''' added only when missing. Calling this again therefore keeps existing contents and adds no
    ''' duplicates.
    ''' </summary>
    Private Sub Initialize()

        Dim simpleLineType1, simpleLineType2 As Line2DPattern


        ' MUST be first
        If _models Is Nothing Then
            _models = New CubeModelCollection(Me)
        End If

        If _identificationSources Is Nothing Then
            _identificationSources = New CubeIdentificationSourceCollection(Me)
        End If

        If _identificationSchemas Is Nothing Then
            _identificationSchemas = New CubeIdentificationSchemaCollection(Me)
        End If

        If _identities Is Nothing Then
            _identities = New CubeIdentityCollection(Me)
        End If

        If _classifications Is Nothing Then
            _classifications = New CubeClassificationCollection(Me)
        End If

        If _referenceGeometries Is Nothing Then
            _referenceGeometries = New ReferenceGeometryCollection(Me)
        End If

        If _appearances2D Is Nothing Then
            _appearances2D = New Appearance2DCollection(Me)
        End If

        If _appearances3D Is Nothing Then
            _appearances3D = New Appearance3DCollection(Me)
        End If

        ' The 3D table also gets an entry under NullAppearanceId2D. It has to exist before
        ' SetAppearance3DOverride is pointed at it on the next line.
        If Not _appearances3D.Contains(NullAppearanceId2D) Then
            Appearances3D.Add(NullAppearanceId2D, DefaultMaterialColor3D, TransparencyType.Opaque)
        End If
        SetAppearance3DOverride(NullAppearanceId2D)

        If Not _appearances3D.Contains(DefaultAppearanceId3D) Then
            ' NullAppearance3D is assigned only when this entry is newly added, so a repeat call
            ' leaves the earlier reference in place.
            NullAppearance3D = Appearances3D.Add(DefaultAppearanceId3D, Color.Black, TransparencyType.Opaque)
        End If

        If Not _appearances3D.Contains(NullAppearanceId3D) Then
            ' Color.Empty combined with Invisible gives a 3D entry that draws nothing.
            Appearances3D.Add(NullAppearanceId3D, Color.Empty, TransparencyType.Invisible)
        End If

        If Not _appearances2D.Contains(NullAppearanceId2D) Then
            simpleLineType1 = New Line2DPattern(1, 0)
            Appearances2D.Add(NullAppearanceId2D, New Appearance2DInfo(Color.Black, 1, simpleLineType1))
        End If
        ' The 2D override is set only after the entry under NullAppearanceId2D is ensured, which
        ' mirrors the 3D order above.
        SetAppearance2DOverride(NullAppearanceId2D)

        If Not _appearances2D.Contains(DefaultAppearanceId2D) Then
            simpleLineType2 = New Line2DPattern(1, 0)
            NullAppearance2D = Appearances2D.Add(DefaultAppearanceId2D,
                                                 New Appearance2DInfo(Color.Black, 1, simpleLineType2))
        End If

        ' The stored-data packer, metadata and settings are created here but play no part in
        ' IsEmpty.
        If _storedData Is Nothing Then
            _storedData = New BitPacker
        End If

        If _metadata Is Nothing Then
            _metadata = New MetadataCollection
        End If

        If _settings Is Nothing Then
            _settings = New CubeSettings
        End If

    End Sub


    ''' <summary>
    ''' Returns flag if cube contains no data.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get

            ' Disposal is checked before any collection is touched.
            Me.CheckDisposed()

            ' Only these five content collections count. Because Initialize always seeds
            ' appearances, a freshly constructed cube still reports True. The non-short-circuit
            ' And evaluates all five counts.
            Return Me.Models.Count = 0 And Me.IdentificationSources.Count = 0 And Me.Identities.Count = 0 And Me.Classifications.Count = 0 And Me.ReferenceGeometries.Count = 0
        End Get
    End Property


End Class

End Namespace
