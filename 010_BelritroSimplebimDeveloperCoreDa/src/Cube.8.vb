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

    Private _modelCollection As DataModel.CubeModelCollection
    Private _cubeIdentificationSources As Identification.CubeIdentificationSourceCollection
    Private _cubeIdentities As Identification.CubeIdentityCollection
    Private _cubeClassifications As Identification.CubeClassificationCollection

#End Region

#Region "Appearance3D"

    Private _appearance3DUnknown As Appearance3D
    Private _appearance3DDefault As Appearance3D
    Private _referenceGeometry As ReferenceGeometryCollection
    Private _appearance3Ds As Appearance3DCollection

#End Region

#Region "DataModelIds"

    Private _modelGuids As Utilities.ThreadSafeIdentifierDictionary

#End Region

#Region "Metadata"

#End Region

#Region "InternalIdObject"

    Private _identifierDictionary As Dictionary(Of String, Integer)
    Private _databaseIds As Dictionary(Of Integer, String)

#End Region

#Region "IdShiftHandling"

    'Shift ids from stream to avoid away clash with nam new ids
    Private _loadaMapReferenceGeometry As Dictionary(Of Integer, Integer)
    Private _loadaMapAppearance3DId As Dictionary(Of Integer, Integer)
    Private _loadaMapAppearance3DIdCompositeSet As Dictionary(Of Integer, Integer)
    Private _loadaMapCubeProperty As Dictionary(Of Integer, Integer)
    Private _loadaMapCubeIdentity As Dictionary(Of Integer, Integer)
    Private _loadaMapArea As Dictionary(Of Integer, Integer)

    Private _loadMapCubeModelIndex As Dictionary(Of Integer, Integer)

    Private _loadMapDataModelIndex As Dictionary(Of Long, Row)

    Private _loadMapDataModelNodeStructureIndex As Dictionary(Of Integer, Integer)
    Private _loadMapQueueConfiguration As Dictionary(Of Integer, Integer)

#End Region

#Region "Loading"

    Private _loadFromStream As Boolean
    Private _dontRecomputeModelCheckSum As Boolean
    Private _refGeomStorageType As GeometryStorageType
    Private _isMergingStream As Boolean

#End Region

#Region "Events"

    Private disposedValue As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new Geometry Cube.
    ''' </summary>
    Public Sub New()
        _modelCollection = New DataModel.CubeModelCollection(Me)

        _cubeIdentificationSources = New Identification.CubeIdentificationSourceCollection(Me)
        _cubeIdentities = New Identification.CubeIdentityCollection(Me)
        _cubeClassifications = New Identification.CubeClassificationCollection(Me)

        _referenceGeometry = New ReferenceGeometry.ReferenceGeometryCollection(Me)

        _appearance3Ds = New Appearance3DCollection(Me)
        ' DEFAULT is created first and made the override. NULL becomes the unknown appearance.
        ' HIDDEN uses the invisible transparency type. The stream constructor replaces all
        ' three with whatever the file holds.
        Me.Appearance3Ds.Add(APPEARANCE3D_DEFAULT, Color.Gray, TransparencyType.Opaque)
        Me.SetAppearance3DOverride(APPEARANCE3D_DEFAULT)
        Me.Appearance3DUnknown = Me.Appearance3Ds.Add(APPEARANCE3D_NULL, Color.DarkGray, TransparencyType.Opaque)
        Me.Appearance3Ds.Add(APPEARANCE3D_HIDDEN, Color.White, TransparencyType.Invisible)

        _modelGuids = New Utilities.ThreadSafeIdentifierDictionary()

        _metadata = New Identification.MetadataCollection
    End Sub

    ''' <summary>
    ''' Tries to open just to read the version from the cube stream
    ''' </summary>
    ''' <param name="fileStream">File Access Object to the cube stream file</param>
    ''' <param name="cubeVersion">Content of the version information (if succesful) or nothing (if not successful)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TryGetCubeVersionFromFileStream(ByVal fileStream As FileStream, ByRef cubeVersion As String) As Boolean
        Dim isSuccessful As Boolean
        Dim strmSectionRdr As StreamSectionReader

        Try
            'Read version information from cube
            strmSectionRdr = New StreamSectionReader(New BinaryReader(fileStream), Nothing, Nothing)
            strmSectionRdr.readStartArray()
            Dim sectionId As CubeStreamPartitions

            ' This reads only the first section array and stops at the first Version section.
            ' If no Version section appears before the end marker, the result is False and
            ' cubeVersion is left unchanged.
            While ReadCubeStreamPartition(strmSectionRdr, sectionId)
                Select Case sectionId
                    Case CubeStreamPartitions.Version
                        strmSectionRdr.readStringHeader(CubeStreamPartitions.Version.ToString())
                        cubeVersion = strmSectionRdr.readString
                        isSuccessful = True
                        Exit While
                End Select
            End While
            strmSectionRdr = Nothing
        Catch e As Exception
            strmSectionRdr = Nothing
            isSuccessful = False
        End Try

        Return isSuccessful
    End Function
    ''' <summary>
    ''' Tries to open just to read the metadata from the cube stream
    ''' </summary>
    ''' <param name="fileStream">File Access Object to the cube stream file</param>
    ''' <param name="metadata">Content of the metadata information (if succesful) or nothing (if not successful)</param>
    ''' <returns></returns>
    ''' <remarks></remarks> 
    Public Shared Function TryGetCubeMetadataFromFileStream(ByVal fileStream As FileStream, ByRef metadata As MetadataCollection) As Boolean
        Dim isSuccessful As Boolean
        Dim strmSectionRdr As StreamSectionReader

        Dim metaHasStarted As Boolean = False
        Try
            'Read version information from cube
            strmSectionRdr = New StreamSectionReader(New BinaryReader(fileStream), Nothing, Nothing)
            strmSectionRdr.readStartArray()

            Dim sectionId As CubeStreamPartitions
            ' Sections before Version are skipped without reading. Metadata is only accepted
            ' after the Version section, in the same array.
            While ReadCubeStreamPartition(strmSectionRdr, sectionId)
                Select Case sectionId
                    Case CubeStreamPartitions.Version
                        'no version check
                        strmSectionRdr.readStringHeader(CubeStreamPartitions.Version.ToString())
                        strmSectionRdr.readString()
                        ' This inner loop keeps scanning the same array after Version. It ends
                        ' either at the end marker or once Metadata has been read.
                        While ReadCubeStreamPartition(strmSectionRdr, sectionId)
                            Select Case sectionId
                                Case CubeStreamPartitions.Metadata
                                    metadata = New MetadataCollection(strmSectionRdr, False)
                                    metaHasStarted = True
                                    Exit While
                                Case Else
                                    strmSectionRdr.skipSectionContent()
                            End Select
                        End While
                    Case Else
                        strmSectionRdr.skipSectionContent()
                End Select
                ' This leaves the outer loop as soon as metadata has been read, so the rest of
                ' the stream is never touched.
                If metaHasStarted Then
                    Exit While
                End If
            End While

            strmSectionRdr = Nothing
            ' The result is True only when a Metadata section was found and read. The version
            ' value itself is never checked.
            isSuccessful = metaHasStarted
        Catch e As Exception
            strmSectionRdr = Nothing
            isSuccessful = False
        End Try
        Return isSuccessful
    End Function

    Public Sub New(ByVal stream As FileStream, ByVal modelViewLoader As IModelViewLoader)
        ' This uses the default geometry storage, skips reference validation and passes no
        ' model layer.
        Me.New(stream, modelViewLoader, GeometryStorageType.Default, False, False, Nothing)
    End Sub

    ''' <summary>
    ''' Imports the geometry cube from another geometry cube
    ''' </summary>
    Public Sub New(ByVal fileStream As FileStream, _
                   ByVal modelViewLoader As IModelViewLoader, _
                   ByVal refGeomStorageType As GeometryStorageType, _
                   ByVal validateReferencesInStream As Boolean, _
                   ByVal dropInvalidReferencesInStream As Boolean)
        ' This passes no model layer.
        Me.New(fileStream, modelViewLoader, refGeomStorageType, validateReferencesInStream, dropInvalidReferencesInStream, Nothing)
    End Sub

    ''' <summary>
    ''' Imports the geometry cube from another geometry cube
    ''' </summary>
    Public Sub New(ByVal fileStream As FileStream, _
                   ByVal modelViewLoader As IModelViewLoader, _
                   ByVal refGeomStorageType As GeometryStorageType, _
                   ByVal validateReferencesInStream As Boolean, _
                   ByVal dropInvalidReferencesInStream As Boolean, _
                   ByVal cubeModelLayer As Layers.ICubeModelLayer)
        ' Invalid references can only be dropped when they are validated, so the drop flag is
        ' cleared whenever validation is off.
        If Not validateReferencesInStream Then
            dropInvalidReferencesInStream = False
        End If
        _refGeomStorageType = refGeomStorageType
        ' These flags stay set only while loading and are reset in the Finally block.
        _loadFromStream = True
        _dontRecomputeModelCheckSum = True

        Try
            _loadaMapArea = New Dictionary(Of Integer, Integer)
            ' This constructor does not chain to the parameterless one, so it creates its own
            ' model id dictionary. Collections are assigned only when their section appears in
            ' the stream. A collection whose section is absent stays Nothing.
            _modelGuids = New Utilities.ThreadSafeIdentifierDictionary()
            'read the new file
            Dim convertStreamReader As New Serialization.StreamSectionReader(New BinaryReader(fileStream), Me, modelViewLoader)
            Dim cubeSectionId As CubeStreamPartitions

            'Read header sections from cube
            convertStreamReader.readStartArray()
            Trace.TraceInformation("Reading cube header sections")
            ' Header sections carry nothing this constructor uses, so each one is traced and
            ' then skipped.
            While ReadCubeStreamPartition(convertStreamReader, cubeSectionId)
                Trace.WriteLine(String.Format("Skipping cube section {0}", cubeSectionId))
                convertStreamReader.skipSectionContent()
            End While
            Trace.Flush()

            'Read version information and metadata from cube
            convertStreamReader.readStartArray()
            Trace.TraceInformation("Reading cube version")
            While ReadCubeStreamPartition(convertStreamReader, cubeSectionId)
                Select Case cubeSectionId
                    Case CubeStreamPartitions.Version
                        Dim version As String
                        convertStreamReader.readStringHeader(CubeStreamPartitions.Version.ToString())
                        version = convertStreamReader.readString
                        'check if the version of the cubeStream file is same version as the current cubeTool
                        If Not version = BelritroDataFormats.CurrentCubeVersion Then
                            Throw New CubeStreamVersionException(version, BelritroDataFormats.CurrentCubeVersion)
                        End If
                    Case CubeStreamPartitions.Metadata
                        _metadata = New Identification.MetadataCollection(convertStreamReader, False)
                    Case Else
                        convertStreamReader.skipSectionContent()
                End Select
            End While

            'Read references to other cubes from cube
            convertStreamReader.readStartArray()
            While ReadCubeStreamPartition(convertStreamReader, cubeSectionId)
                Select Case cubeSectionId
                    Case CubeStreamPartitions.ExternalReferences
                        Me.ReadExternalReferences(convertStreamReader)
                    Case Else
                        convertStreamReader.skipSectionContent()
                End Select
            End While

            'Read identities and classifications from cube
            convertStreamReader.readStartArray()
            While ReadCubeStreamPartition(convertStreamReader, cubeSectionId)
                Select Case cubeSectionId
                    Case CubeStreamPartitions.CubeIdentificationSources
                        convertStreamReader.readStringHeader(CubeStreamPartitions.CubeIdentificationSources.ToString())
                        _cubeIdentificationSources = New CubeIdentificationSourceCollection(Me, convertStreamReader)
                    Case CubeStreamPartitions.CubeIdentities
                        convertStreamReader.readStringHeader(CubeStreamPartitions.CubeIdentities.ToString())
                        _cubeIdentities = New Identification.CubeIdentityCollection(Me, convertStreamReader)
                    Case CubeStreamPartitions.CubeClassifications
                        convertStreamReader.readStringHeader(CubeStreamPartitions.CubeClassifications.ToString())
                        _cubeClassifications = New Identification.CubeClassificationCollection(Me, convertStreamReader)
                    Case CubeStreamPartitions.Appearance3Ds 'VORSICHT
                        convertStreamReader.readStringHeader(CubeStreamPartitions.Appearance3Ds.ToString())
                        _appearance3Ds = New Appearance3DCollection(Me, convertStreamReader)
                        ' Two nullable strings follow the appearance collection in this order:
                        ' the override appearance name, then the name of the appearance used
                        ' as unknown. Both are looked up after the collection is read, so they
                        ' must name appearances in it.
                        Me.SetAppearance3DOverride(convertStreamReader.readNullableString())
                        Me.Appearance3DUnknown = Me.Appearance3Ds(convertStreamReader.readNullableString())
                    Case CubeStreamPartitions.ReferenceGeometry 'VORSICHT
                        convertStreamReader.readStringHeader(CubeStreamPartitions.ReferenceGeometry.ToString())
                        _referenceGeometry = New ReferenceGeometryCollection(Me, convertStreamReader)
                    Case CubeStreamPartitions.CubeModels
                        convertStreamReader.readStringHeader(CubeStreamPartitions.CubeModels.ToString())
                        _modelCollection = New DataModel.CubeModelCollection( _
                                               Me, convertStreamReader, validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer)
                    ' Models are looked up by key in ModelCollection, so this section only
                    ' works if the CubeModels section came earlier in the same array. A count
                    ' of 0 reads nothing.
                    Case CubeStreamPartitions.ModelGuids 'deprecated
                        convertStreamReader.readStringHeader(CubeStreamPartitions.ModelGuids.ToString())
                        Dim modelCount As Integer
                        Dim modelCounter As Integer
                        Dim cubeModel As DataModel.Model
                        Dim cubeModelKey_Database As Integer
                        modelCount = convertStreamReader.readInteger
                        ' For each model the stream holds a database key followed by that
                        ' model's data.
                        For modelCounter = 1 To modelCount
                            cubeModelKey_Database = convertStreamReader.readInteger
                            cubeModel = Me.ModelCollection.Item(New Identification.ModelKey(cubeModelKey_Database))
                            'necessary in order to store the model constant ids from stream
                            cubeModel.IsCubeStreamLock(False)
                            cubeModel.Read(convertStreamReader, False)
                            cubeModel.SetCubeModelFromStream()
                        Next

                    Case Else
                        convertStreamReader.skipSectionContent()
                End Select
            End While
            Trace.Flush()

            'Activate access to the computed model checksum
            Me.SupportAutomaticChecksumRecomputationOnRelease()
            Me.PreserveComputedChecksum()
            DisposeModelcontentOnModelClose()

        Catch id As CubeStreamVersionException
            Throw id
        Catch ie As Exception
            ' Every other load failure first restores checksum recomputation and model-content
            ' disposal, then is wrapped in CubeStreamParseException.
            Me.SupportAutomaticChecksumRecomputationOnRelease()
            DisposeModelcontentOnModelClose()
            Throw New CubeStreamParseException(ie)
        Finally
            ' This runs on every path, including failures, so the cube never stays in
            ' stream-loading mode and the area id map is released.
            _loadaMapArea = Nothing
            _loadFromStream = False
            _dontRecomputeModelCheckSum = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads the identifier of the next section of the cube stream.
    ''' </summary>
    ''' <returns>False if there is no further section</returns>
    Friend Shared Function ReadCubeStreamPartition(ByVal reader As StreamSectionReader, ByRef partition As CubeStreamPartitions) As Boolean
        ' The section id read here must be converted to a partition before it is tested,
        ' because an id of 0 marks the end of the current section array. Each While loop over
        ' ReadCubeStreamPartition therefore stops at that end marker and never at end of file.
        partition = CType(reader.readSectionId(), CubeStreamPartitions)
        If partition = 0 Then
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Methods"

    ''' <summary>
    ''' Creates a new cube stream file based on this geometry cube.
    ''' </summary>
    ''' <returns>FileStream</returns>
    ''' <remarks></remarks>
    Public Function GetStream() As FileStream
        Return getCubeStream(String.Empty, Nothing)
    End Function

    ''' <summary>
    ''' Creates a new cube stream file based on this geometry cube.
    ''' </summary>
    ''' <returns>FileStream</returns>
    ''' <remarks></remarks>
    Public Function GetStream(ByVal fileName As String) As FileStream
        Return getCubeStream(fileName, Nothing)
    End Function

    ''' <summary>
    ''' Creates a new cube stream file based on this geometry cube.
    ''' </summary>
    ''' <returns>FileStream</returns>
    ''' <remarks></remarks>
    Public Function GetStream(ByVal models As DataModel.ModelCollection) As FileStream
        Return getCubeStream(String.Empty, models)
    End Function

#End Region

End Class
