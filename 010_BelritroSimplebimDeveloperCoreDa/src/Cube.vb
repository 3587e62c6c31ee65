Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.Settings

Partial Public NotInheritable Class Cube
    Implements ReferenceGeometry.IWithAppearance3D, ReferenceGeometry.IWithAppearance2D, IDisposable

''' <summary>
''' The current version of the DataCube
''' </summary>
''' <remarks></remarks>
Public Const CUBE_VERSION As String = "CUBE#1"

''' <summary> The subversion of Cube </summary>
Public Const CUBE_SUB_VERSION As String = "CUBESUBVERSION"
''' <summary> The name of the application that generated the Cube </summary>
Public Const CUBE_APPLICATION_NAME As String = "APPLICATIONNAME"
''' <summary> The version of the application that generated the Cube </summary>
Public Const CUBE_APPLICATION_VERSION As String = "APPLICATIONVERSION"
''' <summary> The raw version of the application that generated the Cube </summary>
Public Const CUBE_APPLICATION_RAW_VERSION As String = "APPLICATIONRAWVERSION"

#Region "Members"

Private _CubeModelNameToIDDictionary As Dictionary(Of Integer, Integer)

Private _StateTypeIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _ClassificationIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _IdentityIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _IdentityMetricIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _IdentitySourceIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _IdentitySchemaIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _ReferenceGeometryIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _Appearance2DIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
''' <summary>
''' Exists only during stream construction and is set to Nothing when construction ends.
''' </summary>
Private _StreamVarificationInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _ModelIDToInt32IDDictionary As Dictionary(Of Integer, Integer)

Private _RowIDToRowDictionary As Dictionary(Of Long, Row)

Private _FormatVersionDictionary As Dictionary(Of Integer, Integer)

Private _Appearance3DIDToInt32IDDictionary As Dictionary(Of Integer, Integer)
Private _StreamVarificationOffsetDictionary As Dictionary(Of Integer, Integer)

''' <summary>
''' Both flags are True only while the stream constructor runs, and its Finally block resets
''' them.
''' </summary>
Private _IsFromStream As Boolean
Private _IsConstructing As Boolean

''' <summary>
''' Occurs before a CubeVersion-section of the stream is merged with the CubeModel
''' </summary>
Public Event BeforeMergeStream As BeforeMergeStreamEventHandler

''' <summary>
''' Occurs when all data of a CubeVersion-section of the Stream is merged.
''' </summary>
Public Event StreamMerged As StreamMergedEventHandler

Public Const APPEARANCE3D_NULL As String = "NULL"
Public Const APPEARANCE3D_DEFAULT As String = "DEFAULT"
Public Const APPEARANCE3D_HIDDEN As String = "HIDDEN"
Public Const APPEARANCE2D_NULL As String = "NULL"
Public Const APPEARANCE2D_DEFAULT As String = "DEFAULT"


#End Region

#Region "ReferenceGeometry Overrideable Appearances"

' Custom Appearances


#End Region

Private _StreamVerificationState As CubeStreamVerification.VerificationState
Private _LayerTypeToNumberDictionary As Dictionary(Of String, Integer)
Private _NumberToLayerTypeDictionary As Dictionary(Of Integer, String)

#Region "Cube Version Handling"

Private Shared _CubeModelVersion As String = Nothing

Private Shared _DebugStreamEnabled As Boolean

Private _IsReady As Boolean

Public Event ModelAdded As ModelAddedEventHandler
Public Event BeforeModelClose As BeforeModelCloseEventHandler
Public Event ModelClosed As ModelClosedEventHandler
Public Event Appearance3DChanged As Appearance3DChangedEventHandler
Public Event Appearance2DChanged As Appearance2DChangedEventHandler


Public Event Disposed As DisposedEventHandler

''' <summary>
''' Trys to read the version of a CubeModel from a filestream
''' </summary>
''' <param name="fileStream">The filestream of the stored CubeModel</param>
''' <param name="cubeVersion">The version of the CubeModel</param>
''' <returns></returns>
Public Shared Function TryGetCubeVersionFromFileStream( _
        ByVal fileStream As System.IO.FileStream, _
        ByRef cubeVersion As String) As Boolean

    Dim lTyp As CubeStreamObjectType
    Dim Version As String
    Dim Success As Boolean
    Dim streamSecReader As StreamSectionReader

    Try
        'Init Stream
        streamSecReader = New StreamSectionReader(New System.IO.BinaryReader(fileStream), Nothing, Nothing)

        Call ReadHead(streamSecReader)

        ' Layers before the first Version layer are skipped. The search stops at the first
        ' one, and its string is returned without being compared to CUBE_VERSION.
        While QueryToNextLayer(streamSecReader, lTyp)

            Select Case lTyp

                Case CubeStreamObjectType.Version

                    Call ReadHead(streamSecReader, CubeStreamObjectType.Version.ToString)

                    Version = streamSecReader.ReadString()
                    cubeVersion = Version
                    Success = True

                    Exit While

                Case Else

                    Call GoToIndependentEndTAG(streamSecReader)

            End Select

        End While

        streamSecReader = Nothing

        ' On False, cubeVersion keeps the value the caller passed in.
        Return Success

    Catch ex As Exception
        streamSecReader = Nothing
        Return False
    End Try

End Function

''' <summary>
''' Trys to read the metadata of a CubeModel from a filestream
''' </summary>
''' <param name="fileStream">The filestream of the stored CubeModel</param>
''' <param name="metadata">The metadata of the CubeModel</param>
''' <returns></returns>
Public Shared Function TryGetCubeMetadataFromFileStream( _
        ByVal fileStream As System.IO.FileStream, _
        ByRef metadata As Identification.MetadataCollection) As Boolean

    Dim Success As Boolean = False
    Dim streamSecReader As StreamSectionReader

    Try
        'Init Stream
        streamSecReader = New StreamSectionReader(New System.IO.BinaryReader(fileStream), Nothing, Nothing)

        Dim lTyp As CubeStreamObjectType

        Call ReadHead(streamSecReader)

        While QueryToNextLayer(streamSecReader, lTyp)

            Select Case lTyp

                Case CubeStreamObjectType.Version

                    Call ReadHead(streamSecReader, CubeStreamObjectType.Version.ToString)

                    Call streamSecReader.ReadString()

                    Dim lTyp2 As CubeStreamObjectType

                    ' Metadata is searched only among the layers that follow a Version string.
                    ' Top-level layers of other types are skipped.
                    While QueryToNextLayer(streamSecReader, lTyp2)

                        Select Case lTyp2

                            Case CubeStreamObjectType.MetadataCollection

                                Call ReadHead(streamSecReader, lTyp2.ToString)

                                metadata = New Identification.MetadataCollection(streamSecReader, False)
                                Success = True

                                Exit While

                            Case Else

                                Call GoToIndependentEndTAG(streamSecReader)

                        End Select

                    End While

                Case Else

                    Call GoToIndependentEndTAG(streamSecReader)

            End Select

            ' Ends the outer walk once metadata was found. Otherwise the next top-level layer
            ' is tried.
            If Success Then Exit While

        End While

        streamSecReader = Nothing

        ' False when no metadata was found or reading failed. In that case metadata keeps the
        ' value the caller passed in.
        Return Success

    Catch ex As Exception
        streamSecReader = Nothing
        Return False
    End Try

End Function

#End Region

#Region "Konstruktor / Destruktor / Dispose"

''' <summary>
''' Creates a new instance of a Stream-merged CubeModel from a filestream
''' </summary>
''' <param name="stream">The Stream to read the CubeModel from</param>
Public Sub New(ByVal stream As FileStream, ByVal modelViewLoader As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.IModelViewLoader)

    ' Defaults are default geometry storage, no reference validation and no model layer.
    Me.New(stream, modelViewLoader, Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.GeometryStorageType.Default, False, False, Nothing)

End Sub


''' <summary>
''' Creates a new instance of a merged CubeModel from a filestream and with defined storage-type of ReferenceGeometry-Data
''' </summary>
''' <param name="fileStream">The Stream to read the CubeModel from</param>
''' <param name="modelViewLoader">The modelViewLoader to load streams of ModelViews</param>
''' <param name="refGeomStorageType">The data-storage type of ReferenceGeometry data</param>
''' <param name="cubeModelLayer">Is the cubeModelLayer for the CubeModels</param>
Public Sub New(ByVal fileStream As FileStream, ByVal modelViewLoader As Belritro.Simplebim.Developer.Core.DataCube.DataModelView.IModelViewLoader, refGeomStorageType As Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry.GeometryStorageType, ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean, ByVal cubeModelLayer As Belritro.Simplebim.Developer.Core.DataCube.Layers.ICubeModelLayer)

    Dim lTyp As CubeStreamObjectType

    Call Initialize()

    ' Without a cube environment, the instance is marked disposed and returned without reading
    ' the stream.
    If GetCubeEnvironment() Is Nothing Then

        Me._isDisposed = True
        Return

    End If

    ' Dropping invalid references only applies when references are validated.
    If Not validateReferencesInStream Then

        dropInvalidReferencesInStream = False

    End If

    Me._referenceGeometryStorageType = refGeomStorageType

    Me._IsFromStream = True
    Me._IsConstructing = True

    Try

        Me._StreamVarificationInt32IDDictionary = New Dictionary(Of Integer, Integer)
        Me._StreamVerificationState = New CubeStreamVerification.VerificationState()

        'Init Stream
        Dim streamSecReader As StreamSectionReader = New StreamSectionReader(New System.IO.BinaryReader(fileStream), Me, modelViewLoader)
        ' The stream is walked in passes that each start with ReadHead: layer registration,
        ' then version header and metadata, then references, then data.
        Call ReadHead(streamSecReader)

        Call OrderDataStreamToLayerTypeNumber("CubeStreamVarificationKeys")

        ' Every top-level layer is registered under "Layer: " plus its type, and its content
        ' is skipped.
        While QueryToNextLayer(streamSecReader, lTyp)

            Call RegistLayerToNumber(String.Concat("Layer: ", lTyp))

            ' The string table is written last and read first: later sections refer to its keys.
            If lTyp = CubeStreamObjectType.Strings Then
                Call ReadStrings(streamSecReader)
            Else
                Call GoToIndependentEndTAG(streamSecReader)
            End If

        End While

        Call FinishLayerToNumber()

        Me._StreamVarificationOffsetDictionary = New Dictionary(Of Integer, Integer)

        Call ReadHead(streamSecReader)

        Call OrderDataStreamToLayerTypeNumber("CubeStreamVersionHeader")

        While QueryToNextLayer(streamSecReader, lTyp)

            Select Case lTyp

                Case CubeStreamObjectType.Version

                    Call ReadHead(streamSecReader, CubeStreamObjectType.Version.ToString)

                    Dim buf As String = streamSecReader.ReadString

                    ' Case-sensitive comparison. Any other version string stops the load
                    ' before identification, appearance, geometry or model data are read.
                    If String.Compare(buf, CUBE_VERSION, False) <> 0 Then

                        Throw New CubeStreamVersionException(buf, CUBE_VERSION)

                    End If

                Case CubeStreamObjectType.MetadataCollection

                    Call ReadHead(streamSecReader, lTyp.ToString)

                    Me._metadata = New Identification.MetadataCollection(streamSecReader, False)

                Case Else

                    Call GoToIndependentEndTAG(streamSecReader)

            End Select

        End While

        Call ReadHead(streamSecReader)

        While QueryToNextLayer(streamSecReader, lTyp)

            Select Case lTyp

                Case CubeStreamObjectType.Reference

                    Call ReadReference(streamSecReader)

                Case Else

                    Call GoToIndependentEndTAG(streamSecReader)

            End Select

        End While

        Dim enCubeVersion As Version = New Version("1.0")
        Dim eFullVersion As String

        ' The same set is handed to both the legacy ReferenceGeometryCollection and the legacy
        ' CubeModelCollection. The current layout does not use it.
        Dim readReferences As HashSet(Of Integer) = New HashSet(Of Integer)

        ' _metadata is read here and in HasCubeStreamVersion, so the version-header pass that
        ' assigns it must run first. A malformed sub-version makes New Version throw, which
        ' ends the load with CubeStreamParseException.
        If Me._metadata.TryGetValue(CUBE_SUB_VERSION, eFullVersion) Then

            Call MergedCUBESUBVERSION(New Version(eFullVersion), enCubeVersion)

        End If

        Call ReadHead(streamSecReader)

        Dim cubeStreamVersion As String

        ' The stored sub-version picks the layout. True reads the current layout, whose
        ' collection constructors receive the sub-version string. False reads the legacy
        ' layout, which passes readReferences or the layer type instead.
        If Me.HasCubeStreamVersion(Me._metadata, cubeStreamVersion) Then

            While QueryToNextLayer(streamSecReader, lTyp)

                Call DebugCubeActionInfomation(vbTab, lTyp.ToString)

                Select Case lTyp

                    Case CubeStreamObjectType.CubeIdentificationSourceCollection

                        Call ReadHead(streamSecReader, CubeStreamObjectType.CubeIdentificationSourceCollection.ToString)

                        Me._identificationSources = New Identification.CubeIdentificationSourceCollection(Me, streamSecReader, cubeStreamVersion)

                    Case CubeStreamObjectType.CubeIdentityCollection

                        Call ReadHead(streamSecReader, CubeStreamObjectType.CubeIdentityCollection.ToString)

                        Me._identities = New Identification.CubeIdentityCollection(Me, streamSecReader, cubeStreamVersion)

                    Case CubeStreamObjectType.CubeClassificationCollection

                        Call ReadHead(streamSecReader, CubeStreamObjectType.CubeClassificationCollection.ToString)

                        Me._classifications = New Identification.CubeClassificationCollection(Me, streamSecReader, cubeStreamVersion)

                    Case CubeStreamObjectType.Apperance3DCollection

                        Call ReadHead(streamSecReader, CubeStreamObjectType.Apperance3DCollection.ToString)

                        Me._appearances3D = New ReferenceGeometry.Appearance3DCollection(Me, streamSecReader, cubeStreamVersion)

                        ' The collection section is followed by two strings, read in this
                        ' order: the override key, then the key of the null appearance.
                        ' Reading them in another order would misalign every later read.
                        Me.SetAppearance3DOverride(streamSecReader.ReadString())

                        ' The key is looked up through Appearances3D, so the collection above
                        ' must already be assigned.
                        Me.NullAppearance3D = Me.Appearances3D.Item(streamSecReader.ReadString())

                    Case CubeStreamObjectType.Apperance2DCollection

                        Call ReadHead(streamSecReader, CubeStreamObjectType.Apperance2DCollection.ToString)

                        Me._appearances2D = New Appearance2DCollection(Me, streamSecReader)

                        Me.SetAppearance2DOverride(streamSecReader.ReadString())

                        Me.NullAppearance2D = Me.Appearances2D.Item(streamSecReader.ReadString())

                    Case CubeStreamObjectType.ReferenceGeometryCollection

                        Call ReadHead(streamSecReader, CubeStreamObjectType.ReferenceGeometryCollection.ToString)

                        Me._referenceGeometries = New ReferenceGeometry.ReferenceGeometryCollection(Me, streamSecReader, cubeStreamVersion)

                    Case CubeStreamObjectType.CubeModels

                        Call ReadHead(streamSecReader, CubeStreamObjectType.CubeModels.ToString)

                        Me._models = New CubeModelCollection(Me, streamSecReader, validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, cubeStreamVersion)

                    Case Else

                        Call GoToIndependentEndTAG(streamSecReader)

                End Select

            End While

        Else

            While QueryToNextLayer(streamSecReader, lTyp)

                Select Case lTyp

                    Case CubeStreamObjectType.CubeSettings

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._settings = New CubeSettings(streamSecReader)

                    Case CubeStreamObjectType.CubeIdentificationSourceCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._identificationSources = New Identification.CubeIdentificationSourceCollection(Me, streamSecReader)

                    Case CubeStreamObjectType.CubeIdentificationSchemaCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._identificationSchemas = New Identification.CubeIdentificationSchemaCollection(Me, streamSecReader)

                    Case CubeStreamObjectType.CubeIdentityCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._identities = New Identification.CubeIdentityCollection(Me, streamSecReader)

                    Case CubeStreamObjectType.CubeClassificationCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._classifications = New Identification.CubeClassificationCollection(Me, streamSecReader)

                    Case CubeStreamObjectType.Apperance3DCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._appearances3D = New ReferenceGeometry.Appearance3DCollection(Me, streamSecReader, lTyp)

                        Me.SetAppearance3DOverride(streamSecReader.ReadString())

                        Me.NullAppearance3D = Me.Appearances3D.Item(streamSecReader.ReadString())

                    Case CubeStreamObjectType.State

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        ' The legacy State section is read the same way as the 3D appearance
                        ' collection, and lTyp tells the collection which section it came
                        ' from. If both sections are present, the later one replaces the
                        ' earlier.
                        Me._appearances3D = New ReferenceGeometry.Appearance3DCollection(Me, streamSecReader, lTyp)

                        Me.SetAppearance3DOverride(streamSecReader.ReadString())

                        Me.NullAppearance3D = Me.Appearances3D.Item(streamSecReader.ReadString())

                    Case CubeStreamObjectType.Apperance2DCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._appearances2D = New Appearance2DCollection(Me, streamSecReader)

                        Me.SetAppearance2DOverride(streamSecReader.ReadString())

                        Me.NullAppearance2D = Me.Appearances2D.Item(streamSecReader.ReadString())

                    Case CubeStreamObjectType.ReferenceGeometryCollection

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._referenceGeometries = New ReferenceGeometry.ReferenceGeometryCollection(Me, streamSecReader, readReferences)

                    ' These four legacy section types all build the model collection. A later
                    ' one replaces the collection built before it.
                    Case CubeStreamObjectType.CubeModels, CubeStreamObjectType.CubeModel, CubeStreamObjectType.NewModelView, CubeStreamObjectType.NewSubModelGroupView

                        Call ReadHead(streamSecReader, lTyp.ToString)

                        Me._models = New CubeModelCollection(Me, streamSecReader, lTyp, validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, readReferences)

                    Case Else

                        Call GoToIndependentEndTAG(streamSecReader)

                End Select

            End While

        End If

        Call FinishLayerToNumber()

        Call CheckIfCubeIsReadyAction()

        ' Perform Optimisation
        Call Optimize()

    Catch ex As CubeStreamVersionException
        Throw ex

    Catch ex As System.Exception

        ' Is needed because ReadHead () and Close () commands does not called 
        Call CheckIfCubeIsReadyAction()

        ' Retrow Stream Exception
        Throw New CubeStreamParseException(ex)

    Finally

        ' Runs on success and failure alike, so the verification ID map and both flags hold
        ' only during stream construction.
        Me._StreamVarificationInt32IDDictionary = Nothing

        Me._IsFromStream = False
        Me._IsConstructing = False

    End Try

End Sub


#End Region

''' <summary>
''' Returns True when the metadata holds no CUBESUBVERSION entry, or when MergedCUBESUBVERSION
''' answers False for the stored value against the threshold below. Only a True answer from that
''' call selects the legacy layout.
''' </summary>
Private Function HasCubeStreamVersion(metadata As Identification.MetadataCollection, ByRef cubeStreamVersion As String) As Boolean

    ' Threshold handed to MergedCUBESUBVERSION together with the stored sub-version.
    Dim read As Version = New Version("1.14.32.77")

    If metadata.TryGetValue(CUBE_SUB_VERSION, cubeStreamVersion) Then

        ' New Version throws on a malformed sub-version string. Inside the constructor this
        ' surfaces as a CubeStreamParseException.
        If MergedCUBESUBVERSION(New Version(cubeStreamVersion), read) Then
            Return False
        Else
            Return True
        End If

    Else
        Return True

    End If

End Function



#Region "Section walk"

' The helpers the stream constructor and the two TryGet functions walk the cube stream with. A section
' is a type byte, an Int64 body length and the body (StreamSectionWriter); a type byte of 0 ends the
' sections of one level (GetStream writes one after the nested sections of Version and one at the end).

''' <summary>Starts a new pass over the stream: goes back to its first section.</summary>
Private Shared Sub ReadHead(ByVal reader As StreamSectionReader)
    reader.ResetStreamPositionToZeroBase()
End Sub

''' <summary>Reads the header (body length) of the section whose type byte QueryToNextLayer just read.</summary>
Private Shared Sub ReadHead(ByVal reader As StreamSectionReader, ByVal sectionName As String)
    If reader.ReadInt64() < 0 Then
        Throw New InvalidDataException(sectionName)
    End If
End Sub

''' <summary>Reads the type byte of the next section; False at the end marker (0) or at the end of the stream.</summary>
Private Shared Function QueryToNextLayer(ByVal reader As StreamSectionReader, ByRef type As CubeStreamObjectType) As Boolean
    Try
        type = CType(reader.ReadByte(), CubeStreamObjectType)
    Catch ex As EndOfStreamException
        Return False
    End Try
    Return type <> 0
End Function

''' <summary>Skips the section whose type byte QueryToNextLayer just read (header and body).</summary>
Private Shared Sub GoToIndependentEndTAG(ByVal reader As StreamSectionReader)
    reader.SkipValue()
End Sub

''' <summary>A Reference section: no writer of the program writes one, so its body is skipped.</summary>
Private Sub ReadReference(ByVal reader As StreamSectionReader)
    GoToIndependentEndTAG(reader)
End Sub

''' <summary>True when the stored sub-version is older than the given one.</summary>
Private Shared Function MergedCUBESUBVERSION(ByVal storedVersion As Version, ByVal version As Version) As Boolean
    Return storedVersion < version
End Function

''' <summary>Creates the empty collections; the stream constructor replaces those the stream holds.</summary>
Private Sub Initialize()
    _models = New DataModel.CubeModelCollection(Me)
    _identificationSources = New Identification.CubeIdentificationSourceCollection(Me)
    _identificationSchemas = New Identification.CubeIdentificationSchemaCollection(Me)
    _identities = New Identification.CubeIdentityCollection(Me)
    _classifications = New Identification.CubeClassificationCollection(Me)
    _referenceGeometries = New ReferenceGeometry.ReferenceGeometryCollection(Me)
    _appearances3D = New Appearance3DCollection(Me)
    _appearances2D = New Appearance2DCollection(Me)
    _metadata = New Identification.MetadataCollection
    _settings = New CubeSettings()
    _modelGuids = New Utilities.ThreadSafeIdentifierDictionary()
End Sub

''' <summary>The folder the cube keeps its temp files in; Nothing when it cannot be had.</summary>
Private Shared Function GetCubeEnvironment() As String
    Dim folder As String = GetTempFolder(True)
    If Directory.Exists(folder) Then Return folder
    Return Nothing
End Function

''' <summary>Starts numbering the sections of one pass (kept for the debug trace).</summary>
Private Sub OrderDataStreamToLayerTypeNumber(ByVal passName As String)
    _LayerTypeToNumberDictionary = New Dictionary(Of String, Integer)
    _NumberToLayerTypeDictionary = New Dictionary(Of Integer, String)
    DebugCubeActionInfomation(String.Empty, passName)
End Sub

Private Sub RegistLayerToNumber(ByVal layerName As String)
    If _LayerTypeToNumberDictionary Is Nothing Then OrderDataStreamToLayerTypeNumber(String.Empty)
    If Not _LayerTypeToNumberDictionary.ContainsKey(layerName) Then
        _NumberToLayerTypeDictionary.Add(_LayerTypeToNumberDictionary.Count, layerName)
        _LayerTypeToNumberDictionary.Add(layerName, _LayerTypeToNumberDictionary.Count)
    End If
End Sub

Private Sub FinishLayerToNumber()
    _LayerTypeToNumberDictionary = Nothing
    _NumberToLayerTypeDictionary = Nothing
End Sub

Private Shared Sub DebugCubeActionInfomation(ByVal indent As String, ByVal text As String)
    If _DebugStreamEnabled Then Debug.WriteLine(indent & text)
End Sub

''' <summary>Marks the cube ready once loading ended (also after a failed load).</summary>
Private Sub CheckIfCubeIsReadyAction()
    _IsReady = True
End Sub

#End Region


#Region "Stream key maps"

' While a stream is read, its items get keys of this cube; these maps (stream key -> cube key) translate
' the keys the later sections refer to. The source, identity and classification maps are Cube.StringsAndStreamKeys.vb's fields.

Friend _streamIdentificationSchemas As Dictionary(Of Integer, Integer)
Private _streamTables As Dictionary(Of Integer, Integer)
Private _streamColumns As Dictionary(Of Integer, Integer)
Private _streamActors3D As Dictionary(Of Integer, Integer)
Private _streamActors2D As Dictionary(Of Integer, Integer)
Private _streamRows As Dictionary(Of Integer, Integer)

Private Shared Function TranslateStreamKey(ByVal map As Dictionary(Of Integer, Integer), ByVal streamKey As Integer) As Integer
    Dim key As Integer
    If map IsNot Nothing AndAlso map.TryGetValue(streamKey, key) Then Return key
    Return streamKey
End Function

Private Shared Sub MapStreamKey(ByRef map As Dictionary(Of Integer, Integer), ByVal streamKey As Integer, ByVal key As Integer)
    If map Is Nothing Then map = New Dictionary(Of Integer, Integer)
    map(streamKey) = key
End Sub

Friend Function TranslateIdentityKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamIdentities, streamKey)
End Function

Friend Function TranslateClassificationKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamClassifications, streamKey)
End Function

Friend Sub MapTableKey(ByVal streamKey As Integer, ByVal key As Integer)
    MapStreamKey(_streamTables, streamKey, key)
End Sub

Friend Function MapTableKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamTables, streamKey)
End Function

Friend Sub MapColumnKey(ByVal streamKey As Integer, ByVal key As Integer)
    MapStreamKey(_streamColumns, streamKey, key)
End Sub

Friend Function MapColumnKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamColumns, streamKey)
End Function

''' <summary>A merged model's stream key and the key it got (Cube.StringsAndStreamKeys.vb's model map).</summary>
Friend Sub MapModelKey(ByVal streamKey As Integer, ByVal key As Integer)
    MapStreamKey(_streamModels, streamKey, key)
End Sub

''' <summary>The 3D and 2D actor keys rows refer to, through the actor maps the merge's DeserializeBinary fills.</summary>
Friend Function TranslateGeometry3DKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamActors3D, streamKey)
End Function

Friend Function TranslateGeometry2DKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamActors2D, streamKey)
End Function

''' <summary>A row read under a table's stream key and its saved row key (the row map field of Cube.vb).</summary>
Friend Sub MapRow(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByVal row As Row)
    If _RowIDToRowDictionary Is Nothing Then _RowIDToRowDictionary = New Dictionary(Of Long, Row)
    _RowIDToRowDictionary((CLng(tableKeyValue) << 32) Or (CLng(rowKeyValue) And &HFFFFFFFFL)) = row
    MapStreamKey(_streamRows, rowKeyValue, row.KeyValue)
End Sub

''' <summary>A row found by the table's stream key and its saved row key (a row LoadRows mapped while merging).</summary>
Friend Function TryGetRow(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer, ByRef row As Row) As Boolean
    Return _RowIDToRowDictionary IsNot Nothing AndAlso _RowIDToRowDictionary.TryGetValue((CLng(tableKeyValue) << 32) Or (CLng(rowKeyValue) And &HFFFFFFFFL), row)
End Function

Friend Function GetRow(ByVal tableKeyValue As Integer, ByVal rowKeyValue As Integer) As Row
    Return _RowIDToRowDictionary((CLng(tableKeyValue) << 32) Or (CLng(rowKeyValue) And &HFFFFFFFFL))
End Function

''' <summary>The cube key of a table the stream being merged holds under streamKey.</summary>
Friend Function TryGetTableKeyValue(ByVal streamKey As Integer, ByRef key As Integer) As Boolean
    Return _streamTables IsNot Nothing AndAlso _streamTables.TryGetValue(streamKey, key)
End Function

Friend Function GetTableKeyValue(ByVal streamKey As Integer) As Integer
    Return _streamTables(streamKey)
End Function

''' <summary>The stream key a table was read under (the reverse of MapTableKey); the row map is keyed by it.</summary>
Friend Function StreamTableKey(ByVal key As Integer) As Integer
    If _streamTables IsNot Nothing Then
        For Each pair In _streamTables
            If pair.Value = key Then Return pair.Key
        Next
    End If
    Return key
End Function

''' <summary>The key a merged reference geometry got (the map ReferenceGeometries.DeserializeBinary returns).</summary>
Friend Function TranslateReferenceGeometryKey(ByVal streamKey As Integer) As Integer
    Return TranslateStreamKey(_streamReferenceGeometries, streamKey)
End Function

''' <summary>Reads a row key; when merging, the key the row got (MapRow keeps the saved-to-new row keys).</summary>
Friend Function ReadRowKey(ByVal reader As StreamSectionReader, ByVal merge As Boolean) As Integer
    Dim rowKeyValue As Integer = reader.ReadInt32()
    If merge Then Return TranslateStreamKey(_streamRows, rowKeyValue)
    Return rowKeyValue
End Function

''' <summary>Reads a 3D geometry node key; when merging, the key the node got.</summary>
Friend Function ReadNodeKey(ByVal reader As StreamSectionReader, ByVal merge As Boolean) As Integer
    Dim nodeKeyValue As Integer = reader.ReadInt32()
    If merge Then Return TranslateNodeKey(nodeKeyValue)
    Return nodeKeyValue
End Function

#End Region


#Region "Merge"

''' <summary>
''' Merges another cube stream (as GetStream writes it) into this cube: its sources, schemas, identities and
''' classifications join the existing ones (an item whose key is present is reused), its appearances are
''' added where their keys are new, its reference geometry and models are added with new keys. The keys the
''' stream refers to are translated through the stream-key maps.
''' </summary>
Public Sub MergeStream(ByVal stream As FileStream, ByVal modelViewLoader As IModelViewLoader,
                       ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean,
                       ByVal cubeModelLayer As ICubeModelLayer)

    Dim lTyp As CubeStreamObjectType
    Dim reader As StreamSectionReader
    Dim noSchemas As New Dictionary(Of Integer, Integer)

    ThrowIfDisposed()

    RaiseEvent BeforeMergeStream(Me, New EventArgs)

    _streamIdentificationSources = Nothing
    _streamIdentificationSchemas = Nothing
    _streamIdentities = Nothing
    _streamClassifications = Nothing
    _streamTables = Nothing
    _streamColumns = Nothing
    _streamModels = Nothing
    _streamReferenceGeometries = Nothing
    _RowIDToRowDictionary = Nothing
    _streamRows = Nothing
    _streamActors3D = New Dictionary(Of Integer, Integer)
    _streamActors2D = New Dictionary(Of Integer, Integer)

    Try
        ' The BinaryReader is not disposed: that would close the caller's stream.
        reader = New StreamSectionReader(New BinaryReader(stream), Me, modelViewLoader)

        ' The string table first (it is written last).
        Call ReadHead(reader)
        While QueryToNextLayer(reader, lTyp)
            If lTyp = CubeStreamObjectType.Strings Then
                Call ReadStrings(reader)
            Else
                Call GoToIndependentEndTAG(reader)
            End If
        End While

        Call ReadHead(reader)

        While QueryToNextLayer(reader, lTyp)

            Select Case lTyp

                Case CubeStreamObjectType.Version
                    Call ReadHead(reader, lTyp.ToString)
                    Dim version As String = reader.ReadString()
                    If String.Compare(version, CUBE_VERSION, False) <> 0 Then
                        Throw New CubeStreamVersionException(version, CUBE_VERSION)
                    End If
                    ' The merged stream's metadata is not taken over.
                    Dim nested As CubeStreamObjectType
                    While QueryToNextLayer(reader, nested)
                        Call GoToIndependentEndTAG(reader)
                    End While

                Case CubeStreamObjectType.CubeIdentificationSourceCollection
                    Call ReadHead(reader, lTyp.ToString)
                    _streamIdentificationSources = Me.IdentificationSources.ReadIdentificationSources(reader)

                Case CubeStreamObjectType.CubeIdentificationSchemaCollection
                    Call ReadHead(reader, lTyp.ToString)
                    _streamIdentificationSchemas = Me.IdentificationSchemas.LoadFromStream(reader)

                Case CubeStreamObjectType.CubeIdentityCollection
                    Call ReadHead(reader, lTyp.ToString)
                    _streamIdentities = Me.Identities.Deserialize(reader, _streamIdentificationSources, If(_streamIdentificationSchemas, noSchemas))

                Case CubeStreamObjectType.CubeClassificationCollection
                    Call ReadHead(reader, lTyp.ToString)
                    _streamClassifications = Me.Classifications.ReadClassifications(reader, _streamIdentificationSources, If(_streamIdentificationSchemas, noSchemas))

                Case CubeStreamObjectType.Apperance3DCollection
                    Call ReadHead(reader, lTyp.ToString)
                    Me.Appearances3D.Deserialize(reader, CType(lTyp, SectionType))

                Case CubeStreamObjectType.Apperance2DCollection
                    Call ReadHead(reader, lTyp.ToString)
                    Me.Appearances2D.Read(reader)

                Case CubeStreamObjectType.ReferenceGeometryCollection
                    Call ReadHead(reader, lTyp.ToString)
                    _streamReferenceGeometries = Me.ReferenceGeometries.DeserializeBinary(reader, _streamActors3D, _streamActors2D, New HashSet(Of Integer))

                Case CubeStreamObjectType.CubeModels
                    Call ReadHead(reader, lTyp.ToString)
                    Me.Models.LoadModels(reader, CType(lTyp, SectionType), validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, New HashSet(Of Integer))

                Case Else
                    Call GoToIndependentEndTAG(reader)

            End Select

        End While

        Call Optimize()

        RaiseEvent StreamMerged(Me, New OperationResultEventArgs(New OperationResultInfo(OperationResult.OK)))

    Catch versionEx As CubeStreamVersionException
        RaiseEvent StreamMerged(Me, New OperationResultEventArgs(New OperationResultInfo(versionEx)))
        Throw

    Catch ex As Exception
        RaiseEvent StreamMerged(Me, New OperationResultEventArgs(New OperationResultInfo(ex)))
        Throw New CubeStreamParseException(ex)

    End Try

End Sub

#End Region

End Class
