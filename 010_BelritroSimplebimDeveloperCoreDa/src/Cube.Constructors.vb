' Sets up a Cube, either empty or read from a file stream. The parameterless constructor creates
' every owned collection with the cube as owner, then seeds fixed 3D and 2D appearances. The
' five-argument stream constructor forwards to a six-argument overload, passing Nothing as the
' last argument. The id-shift dictionaries and loading flags hold per-load state.
' ReadCubeStreamPartition is called repeatedly to walk a stream section by section until it
' returns False.
Imports System.Drawing
Imports System.IO
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Layers

Partial Public NotInheritable Class Cube
    Implements IDisposable, ReferenceGeometry.IWithAppearance3D

#Region "Constants"

    Private Const LOGGING_SOURCE As String = "CORE"

#End Region

#Region "CubeCollections"


#End Region

#Region "Appearance3D"

    Private _appearance3DDefault As Appearance3D

#End Region

#Region "DataModelIds"

    ''' <summary>
    ''' Created empty by the parameterless constructor, so a new cube starts with no model
    ''' identifiers.
    ''' </summary>
    Private _modelGuids As Utilities.ThreadSafeIdentifierDictionary

#End Region

#Region "Metadata"

#End Region

#Region "InternalIdObject"

    ''' <summary>
    ''' Together with _databaseIds, maps between string identifiers and integer ids in opposite
    ''' directions.
    ''' </summary>
    Private _identifierDictionary As Dictionary(Of String, Integer)
    Private _databaseIds As Dictionary(Of Integer, String)

#End Region

#Region "IdShiftHandling"

    'Shift ids from stream to avoid away clash with nam new ids
    Private _loadaMapReferenceGeometry As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Each _loadaMap dictionary maps an integer id read from the stream to the integer id used in
    ''' this cube, one dictionary per kind of object.
    ''' </summary>
    Private _loadaMapAppearance3DId As Dictionary(Of Integer, Integer)
    Private _loadaMapAppearance3DIdCompositeSet As Dictionary(Of Integer, Integer)
    Private _loadaMapCubeProperty As Dictionary(Of Integer, Integer)
    Private _loadaMapCubeIdentity As Dictionary(Of Integer, Integer)
    Private _loadaMapArea As Dictionary(Of Integer, Integer)

    Private _loadMapCubeModelIndex As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Keyed by Long and holding a Row rather than an integer, unlike the other load maps.
    ''' </summary>
    Private _loadMapDataModelIndex As Dictionary(Of Long, Row)

    Private _loadMapDataModelNodeStructureIndex As Dictionary(Of Integer, Integer)
    Private _loadMapQueueConfiguration As Dictionary(Of Integer, Integer)

#End Region

#Region "Loading"

    ''' <summary>
    ''' Loading flags that together describe how the current stream load behaves.
    ''' </summary>
    Private _loadFromStream As Boolean
    Private _dontRecomputeModelCheckSum As Boolean
    Private _isMergingStream As Boolean

#End Region

#Region "Events"


#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new Geometry Cube.
    ''' </summary>
    Public Sub New()
        ' Every collection receives Me, tying it to this cube instance.
        _models = New DataModel.CubeModelCollection(Me)

        _identificationSources = New Identification.CubeIdentificationSourceCollection(Me)
        ' The settings, schemas and 2D appearances the stream constructor reads: a new cube starts with them empty.
        _settings = New Settings.CubeSettings()
        _identificationSchemas = New Identification.CubeIdentificationSchemaCollection(Me)
        _appearances2D = New ReferenceGeometry.Appearance2DCollection(Me)
        _identities = New Identification.CubeIdentityCollection(Me)
        _classifications = New Identification.CubeClassificationCollection(Me)

        _referenceGeometries = New ReferenceGeometry.ReferenceGeometryCollection(Me)

        _appearances3D = New Appearance3DCollection(Me)
        ' The default appearance must be added before SetAppearance3DOverride is called with its
        ' name.
        Me.Appearances3D.Add(APPEARANCE3D_DEFAULT, Color.Gray, TransparencyType.Opaque)
        Me.SetAppearance3DOverride(APPEARANCE3D_DEFAULT)
        ' The returned appearance is kept in NullAppearance3D, while the hidden one added next is
        ' white with Invisible transparency.
        Me.NullAppearance3D = Me.Appearances3D.Add(APPEARANCE3D_NULL, Color.DarkGray, TransparencyType.Opaque)
        Me.Appearances3D.Add(APPEARANCE3D_HIDDEN, Color.White, TransparencyType.Invisible)
        ' The 2D pair the stream writes after its appearances (override and null), as for 3D.
        Me.Appearances2D.Add(APPEARANCE2D_DEFAULT, New Appearance2DInfo(Color.Black, Nothing, Nothing))
        ' Mirrors the 3D order: the default is added first, then set as the override.
        Me.SetAppearance2DOverride(APPEARANCE2D_DEFAULT)
        Me.NullAppearance2D = Me.Appearances2D.Add(APPEARANCE2D_NULL, New Appearance2DInfo(Color.DarkGray, Nothing, Nothing))

        _modelGuids = New Utilities.ThreadSafeIdentifierDictionary()

        _metadata = New Identification.MetadataCollection
    End Sub



    ''' <summary>
    ''' Imports the geometry cube from another geometry cube
    ''' </summary>
    Public Sub New(ByVal fileStream As FileStream, _
                   ByVal modelViewLoader As IModelViewLoader, _
                   ByVal refGeomStorageType As GeometryStorageType, _
                   ByVal validateReferencesInStream As Boolean, _
                   ByVal dropInvalidReferencesInStream As Boolean)
        ' Nothing fills the sixth parameter of the fuller overload.
        Me.New(fileStream, modelViewLoader, refGeomStorageType, validateReferencesInStream, dropInvalidReferencesInStream, Nothing)
    End Sub


    ''' <summary>
    ''' Reads the identifier of the next section of the cube stream.
    ''' </summary>
    ''' <returns>False if there is no further section</returns>
    Friend Shared Function ReadCubeStreamPartition(ByVal reader As StreamSectionReader, ByRef partition As SectionType) As Boolean
        ' The section id is one byte cast to SectionType; any byte value is accepted here.
        partition = CType(reader.ReadByte(), SectionType)
        ' Zero marks the end of the sections, so a byte of 0 returns False with partition left at
        ' 0, and any other byte returns True.
        If partition = 0 Then
            Return False
        End If
        Return True
    End Function
#End Region

End Class
