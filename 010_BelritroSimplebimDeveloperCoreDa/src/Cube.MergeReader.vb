Imports System.IO
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers

Partial Public NotInheritable Class Cube

#Region "Serialization"

#Region "Global Serialization"

    ''' <summary>
    ''' Merge a cube stream. Updated reference information in the cube is carried out after the merge.
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <param name="modelViewLoader"></param>
    ''' <param name="validateReferencesInStream"></param>
    ''' <param name="dropInvalidReferencesInStream"></param>
    Public Sub MergeStream(ByVal stream As FileStream,
                      ByVal modelViewLoader As IModelViewLoader,
                      ByVal validateReferencesInStream As Boolean, ByVal dropInvalidReferencesInStream As Boolean, ByVal cubeModelLayer As ICubeModelLayer)

        Dim sectionId As StreamSectionId
        Dim metadata As MetadataCollection
        Dim exceptionMessage As String

        metadata = Nothing
        exceptionMessage = Nothing
        ' This runs before the Try, so a failure here raises neither BeforeMergeStream nor
        ' StreamMerged.
        Me.prepareMergeIndiciesData()

        Try
            Dim sectionReader As StreamSectionReader
            Dim cubeVersion As String
            Dim modelID As Integer

            ' Raise BeforeMerge event.
            RaiseEvent BeforeMergeStream(Me, New EventArgs)

            ' The BinaryReader is not disposed here. Disposing it would close the caller's
            ' FileStream, which remains the caller's to close.
            sectionReader = New StreamSectionReader(New BinaryReader(stream), Me, modelViewLoader)

            ' ----------------------------------------
            ' Process Header section.
            ' ----------------------------------------
            ' Assert header section & stream open.
            sectionReader.readSectionStart()
            ' Process all sections until end of header section.
            While Me.assertSectionStartAndBodyNotEmpty(sectionReader, sectionId)
                Trace.WriteLine("" & sectionId.ToString)
                ' Header sections are only traced and skipped; nothing from the header feeds
                ' the merge.
                sectionReader.skipSection()
            End While

            ' ----------------------------------------
            ' Process Data section.
            ' ----------------------------------------
            ' Assert data section start.
            sectionReader.readSectionStart()

            ' Process all sections until data section end.
            While Me.assertSectionStartAndBodyNotEmpty(sectionReader, sectionId)
                Select Case sectionId

                    Case StreamSectionId.VersionSection
                        sectionReader.setCurrentSection(StreamSectionId.VersionSection.ToString)
                        cubeVersion = sectionReader.readVariableUnicodeString
                        If cubeVersion <> "" Then
                            Throw New CubeStreamVersionException(cubeVersion, "")
                        End If

                    Case StreamSectionId.MetadataSection
                        metadata = New MetadataCollection(sectionReader, False)

                    Case Else
                        ' Unknown sections are skipped so the reader stays positioned at the
                        ' next section start.
                        sectionReader.skipSection()

                End Select
            End While

            ' ----------------------------------------
            ' Process Identities Index section.
            ' ----------------------------------------
            sectionReader.readSectionStart()

            While Me.assertSectionStartAndBodyNotEmpty(sectionReader, sectionId)
                ' Only the identities index is used from this section; every other section in
                ' it is skipped.
                If sectionId = StreamSectionId.IdentitiesIndexSection Then
                    Me.readDataSectionIndex(sectionReader)
                Else
                    sectionReader.skipSection()
                End If
            End While


            ' ----------------------------------------
            ' Process Reference Geometry section, preset parts.
            ' ----------------------------------------
            ' Before going Over, we create the lookup arrays within the empty cube.
            Me._ReferenceGeometryMergeIndicies = New Dictionary(Of Integer, Integer)
            ' Fresh dictionaries on every merge keep stream-to-cube mappings from an earlier
            ' merge from being applied to this stream.
            Me._ReferenceGeometryLevelMergeIndicies = New Dictionary(Of Integer, Integer)
            Me._ReferenceGeometryBlockIndexMergeIndicies = New Dictionary(Of Integer, Integer)
            Me._ReferenceGeometryBlockMergeIndicies = New Dictionary(Of Integer, Integer)
            Me._ReferenceGeometryElementMergeIndicies = New Dictionary(Of Integer, Integer)
            Me._ReferenceGeometryMeasurablePartMergeIndicies = New Dictionary(Of Integer, Integer)

            Me._IdentityDynamicMergedRelatedTriangleReferences = New Dictionary(Of Long, DataModel.Row)

            ' Before going Over, we create the lookup arrays within the empty cube.
            Me._ModelMergeIndicies = New Dictionary(Of Integer, Integer)

            Me._Model3DMergeIndicies = New Dictionary(Of Integer, Integer)
            Me._Model2DMergeIndicies = New Dictionary(Of Integer, Integer)

            ' Read section start.
            sectionReader.readSectionStart()


            ' Here, we need to distinguish between the two types of cubes here.
            If Me.tryGetMultiModelMessage(metadata, exceptionMessage) Then

                ' ============================================================================================
                ' In case we have a cube with multimodel architechture, get exceptions from there.
                ' ============================================================================================

                ' Process all sections until end of ref geometry section.
                While Me.assertSectionStartAndBodyNotEmpty(sectionReader, sectionId)
                    Select Case sectionId

                        Case StreamSectionId.ReferenceGeometryIdentificationSourcesSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryIdentificationSourcesSection.ToString)
                            ' This dictionary is passed to the identification and
                            ' classification readers below. So in the stream, the sources
                            ' section must come before those sections.
                            Me._ReferenceGeometryIdentityDictionaryIdentities = IdentificationSources.readDictionaryOfIdentities(sectionReader)

                        Case StreamSectionId.ReferenceGeometryIdentificationSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryIdentificationSection.ToString)
                            ' The result maps stream identity indices to cube indices.
                            ' readIdentity and getReferenceGeometryIdentityIndex read it
                            ' later, when merge indices are in use.
                            Me._ReferenceGeometryIdentitiesIndicies = Identities.readDictionaryOfIdentifiers(sectionReader, Me._ReferenceGeometryIdentityDictionaryIdentities)

                        Case StreamSectionId.ReferenceGeometryClassificationSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryClassificationSection.ToString)
                            Me._ReferenceGeometryClassificationIndicies = Classifications.readCollectionOfClassificationIdentifiers(sectionReader, Me._ReferenceGeometryIdentityDictionaryIdentities)

                        Case StreamSectionId.ReferenceGeometryAppearance3DCollection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryAppearance3DCollection.ToString)
                            Me.Appearances3D.read(sectionReader)

                        Case StreamSectionId.ReferenceGeometryPartNetworkCollection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryPartNetworkCollection.ToString)
                            Me._ReferenceGeometryIndicies = ReferenceGeometries.readCollectionOfReferenceGeometryPartBase(sectionReader, Me._ReferenceGeometryMergeIndicies)

                        Case StreamSectionId.ModelCollectionSection
                            sectionReader.setCurrentSection(StreamSectionId.ModelCollectionSection.ToString)

                            ' Here, there is a little different action at the multimodel cube than in the prevoius situations.
                            Me.Models.readCollectionOfModels(sectionReader,
                                    validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, exceptionMessage)

                        Case StreamSectionId.ModelViewCollectionSection
                            sectionReader.setCurrentSection(StreamSectionId.ModelViewCollectionSection.ToString)

                            ' Structures for monitoring model view collections.
                            Dim modelViewCount As Integer
                            Dim operationIndex As Integer

                            ' Read view collection & levels of details.
                            modelViewCount = sectionReader.readVariableInteger

                            ' A count of zero or less reads no model entries.
                            For operationIndex = 1 To modelViewCount
                                ' Read model index.
                                modelID = sectionReader.readVariableInteger
                                ' The stored model index is translated through
                                ' _Model3DMergeIndicies, which was created empty above. A
                                ' stream model index missing from it raises
                                ' KeyNotFoundException, which the general handler turns into a
                                ' CubeStreamParseException.
                                modelID = Me._Model3DMergeIndicies(modelID)

                                ' Get model and read whole data section into the model including the views.
                                Me.Models(modelID).readMergeSectionBody(sectionReader, False)

                            Next operationIndex

                        Case Else
                            sectionReader.skipSection()

                    End Select

                End While

            Else
                ' In case we don not have multimodel cube, handle stream differently.

                ' We need some IDs to handle the disctionaries within the parts of the reference geometry.
                Dim IDs As New HashSet(Of Integer)

                ' Process all sections until end of ref geometry section.
                While Me.assertSectionStartAndBodyNotEmpty(sectionReader, sectionId)
                    Select Case sectionId

                        Case StreamSectionId.ReferenceGeometryIdentificationSourcesSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryIdentificationSourcesSection.ToString)
                            Me._ReferenceGeometryIdentityDictionaryIdentities = IdentificationSources.readMergeDictionaryOfIdentities(sectionReader)

                        Case StreamSectionId.ReferenceGeometryIdentificationSchemasSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryIdentificationSchemasSection.ToString)
                            ' In case of normal versions, we read the second schemes section part as well.
                            Me._ReferenceGeometryIdentityDictionarySchemes = IdentificationSchemas.readDictionaryOfSchemes(sectionReader)

                        Case StreamSectionId.ReferenceGeometryIdentificationSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryIdentificationSection.ToString)
                            ' Both the sources and the schemes dictionaries must already have
                            ' been read, so their sections have to come earlier in the stream.
                            Me._ReferenceGeometryIdentitiesIndicies = Identities.readDictionaryOfIdentifiers(sectionReader, Me._ReferenceGeometryIdentityDictionaryIdentities, Me._ReferenceGeometryIdentityDictionarySchemes)

                        Case StreamSectionId.ReferenceGeometryClassificationSection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryClassificationSection.ToString)
                            Me._ReferenceGeometryClassificationIndicies = Classifications.readCollectionOfClassificationIdentifiers(sectionReader, Me._ReferenceGeometryIdentityDictionaryIdentities, Me._ReferenceGeometryIdentityDictionarySchemes)

                        Case StreamSectionId.ReferenceGeometryAppearance2DCollection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryAppearance2DCollection.ToString)
                            Me.Appearances2D.readMergeSectionBody(sectionReader)

                        Case StreamSectionId.ReferenceGeometryAppearance3DCollection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryAppearance3DCollection.ToString)
                            Me.Appearances3D.readMergeSection(sectionReader, StreamSectionId.ReferenceGeometryAppearance3DCollection)

                        Case StreamSectionId.ReferenceGeometryFloatAppearance3DCollection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryFloatAppearance3DCollection.ToString)
                            Me.Appearances3D.readMergeSection(sectionReader, StreamSectionId.ReferenceGeometryFloatAppearance3DCollection)

                        Case StreamSectionId.ReferenceGeometryPartNetworkCollection
                            sectionReader.setCurrentSection(StreamSectionId.ReferenceGeometryPartNetworkCollection.ToString)
                            Me._ReferenceGeometryIndicies = ReferenceGeometries.readCollectionOfReferenceGeometryPartBase(sectionReader, Me._ReferenceGeometryMergeIndicies, Me._ReferenceGeometryLevelMergeIndicies, IDs)

                        ' The 3D and 2D model collections share one reader. sectionId tells it
                        ' which kind it is reading.
                        Case StreamSectionId.ModelCollectionSection, StreamSectionId.Models2DCollectionSection
                            sectionReader.setCurrentSection(sectionId.ToString)
                            Me.Models.readMergeCollectionOfModels(sectionReader, sectionId,
                                    validateReferencesInStream, dropInvalidReferencesInStream, cubeModelLayer, IDs)

                        Case Else
                            sectionReader.skipSection()

                    End Select

                End While

            End If


            ' ============================================================================================
            ' Common part form both types of cubes here.
            ' ============================================================================================

            ' Delete merge indicies data source. Models section was the last.
            Me.deleteDataSectionIndiciesData()
            ' Lookups are cleared only after the whole reference geometry section, including
            ' the models, has been read, because the model readers translate indices through
            ' them.
            Me.deleteReferenceGeometryIndiciesData()

            ' All structure is merged and verified. Optimize the capacity of all arrays.
            Me.Optimize()

            changeModelCollectionStates()

            ' A handler that throws while handling this Complete notification lands in the
            ' general Catch. StreamMerged is then raised a second time, with the failure.
            RaiseEvent StreamMerged(Me, New OperationResultEventArgs(New OperationResultInfo(OperationResult.Complete)))


        Catch versionex As CubeStreamVersionException
            ' Raise OperationFailed event.
            RaiseEvent StreamMerged(Me, New OperationResultEventArgs(New OperationResultInfo(versionex)))

            ' A version mismatch is passed on as the same exception rather than wrapped in
            ' CubeStreamParseException, so callers can catch it separately.
            Throw versionex


        Catch ex As Exception
            ' Delete data source fields in case of an exception. No structure structure loaded at the moment.
            Me.deleteDataSectionIndiciesData()
            ' Clearing here as well means a failed merge leaves no stream-to-cube lookups
            ' behind for later reads.
            Me.deleteReferenceGeometryIndiciesData()

            ' Raise OperationFailed event.
            RaiseEvent StreamMerged(Me, New OperationResultEventArgs(New OperationResultInfo(ex)))

            ' Rethrow exception with the information on the structural problem.
            Throw New Serialization.CubeStreamParseException(ex)
        End Try

        ' This is reached only after a successful merge, since both Catch blocks rethrow.
        Me._IsChanged = False

    End Sub

    ''' <summary>
    ''' _IDs must be created before getIdentitiesID is called, and lives until
    ''' deleteDataSectionIndiciesData.
    ''' </summary>
    Private Sub prepareDataSectionIndiciesData()

        ' Create data store for monitoring dublicate identities.
        Me._IDs = New Dictionary(Of String, Integer)

    End Sub

    Private Sub readDataSectionIndex(ByVal sectionReader As StreamSectionReader)

        ' Declaration of variables read from the stream.
        Dim identitiesCount As Integer
        Dim identitiesIndex As Integer
        Dim identityID As Integer
        Dim identitiesGuid As String

        ' A new dictionary per call means a second IdentitiesIndexSection replaces the first
        ' rather than adding to it.
        Me._IdentityIndexGuids = New Dictionary(Of Integer, String)

        sectionReader.setCurrentSection(StreamSectionId.IdentitiesIndexSection.ToString)

        ' Read number of Identities.
        identitiesCount = sectionReader.readVariableInteger

        ' Read Identities.
        For identitiesIndex = 1 To identitiesCount
            ' Read identity index.
            identityID = sectionReader.readVariableInteger
            identitiesGuid = sectionReader.readVariableUnicodeString

            ' Add identity to Identities index
            Me._IdentityIndexGuids.Add(identityID, identitiesGuid)

        Next

    End Sub


    Private Sub deleteDataSectionIndiciesData()

        ' Delete data source fields. No structure loaded at the moment.
        Me._IDs = Nothing
        Me._IdentityIndexGuids = Nothing

    End Sub


    Friend Function getIdentitiesID(ByVal guid As String) As Integer

        ' Variables
        Dim identityIndex As Integer


        ' Execute function body.
        ' --------------

        ' Set index to the default value if the component is set by reference.
        identityIndex = -1

        ' Identities get sequential indices in the order their strings are first seen. For
        ' example, "a", "b", "a" yields 0, 1, 0. Nothing or empty input returns -1 and adds no
        ' entry. _IDs must exist at this point; deleteDataSectionIndiciesData sets it to
        ' Nothing.
        If Not StringPrivates.IsNothingOrEmpty(guid) Then

            ' ----------------------------------------
            ' Search the identities index.
            ' ----------------------------------------
            ' Use TryGetValue and out parameter instead of ContainKey and direct dictionary index call
            ' because this method runs two times quicker.
            If Me._IDs.TryGetValue(guid, identityIndex) Then
                ' TryGetValue sets the position index value.
            Else
                ' Add new Identity.
                Me._IDs.Add(guid, Me._IDs.Count)

                ' The new key was stored with the count taken before the Add, so Count - 1
                ' after the Add is exactly that value.
                identityIndex = Me._IDs.Count - 1
            End If
        End If

        Return identityIndex

        ' End function body.
        ' --------------

    End Function

    ''' <summary>
    ''' This is the inverse convention of getIdentitiesID: -1 maps back to String.Empty. Any
    ''' other index must be an identity ID loaded by readDataSectionIndex, and is valid only
    ''' until deleteDataSectionIndiciesData clears _IdentityIndexGuids.
    ''' </summary>
    Friend Function getIdentities(ByVal index As Integer) As String

        ' Return values
        Dim guid As String

        ' Execute function body.
        ' --------------

        If index = -1 Then
            ' For negative id return empty string.
            guid = String.Empty

        Else

            ' Return identity group guid.
            guid = Me._IdentityIndexGuids(index)

        End If

        Return guid
        ' End function body.
        ' --------------

    End Function

#End Region

#Region "Reference Geometry Serialization"

    Friend Function getReferenceGeometryIdentityIndex(ByVal index As Integer) As Integer

        ' index is a stream-side identity index; the result is the matching index in this
        ' cube.
        Return Me._ReferenceGeometryIdentitiesIndicies(index)

    End Function

    Friend Function readIdentity(ByVal sectionReader As StreamSectionReader, ByVal useMergeIndicies As Boolean) As IdentityBase

        Dim identityIndex As Integer
        Dim identity As IdentityBase

        ' Read identity index.
        identityIndex = sectionReader.readVariableInteger

        ' -1 in the stream means no identity. When useMergeIndicies is set, the stream index
        ' is translated to the cube's own index before the lookup.
        If identityIndex <> -1 Then

            If useMergeIndicies Then
                identityIndex = Me._ReferenceGeometryIdentitiesIndicies(identityIndex)
            End If

            ' Set identity to equipment identifier object type.
            identity = Me.Identities.Item(identityIndex)

        Else
            ' Initialize identity.
            identity = Nothing
        End If

        Return identity

    End Function

    Friend Function getReferenceGeometryClassificationIndex(ByVal index As Integer) As Integer

        ' index is a stream-side classification index; the result is the cube-side one.
        Return Me._ReferenceGeometryClassificationIndicies(index)

    End Function

    Friend Function readClassification(ByVal sectionReader As StreamSectionReader, ByVal useMergeIndicies As Boolean) As ClassificationBase

        Dim classification As ClassificationBase
        Dim classificationIndex As Integer

        ' Read classification object index.
        classificationIndex = sectionReader.readVariableInteger

        ' -1 in the stream means no classification. Otherwise the index is translated to the
        ' cube's index when merging.
        If classificationIndex <> -1 Then

            If useMergeIndicies Then
                classificationIndex = Me._ReferenceGeometryClassificationIndicies(classificationIndex)
            End If

            ' Set classification object.
            classification = Me.Classifications.Item(classificationIndex)

        Else
            ' Initialize classification object.
            classification = Nothing
        End If

        Return classification
    End Function

    Friend Function getReferenceGeometryIndex(ByVal index As Integer) As Integer

        Return Me._ReferenceGeometryIndicies(index)

    End Function

    Friend Function getReferenceGeometryMergeIndex(ByVal index As Integer) As Integer

        ' index is a stream reference geometry index. It is mapped to this cube through the
        ' lookup the part network reader fills.
        Return Me._ReferenceGeometryMergeIndicies(index)

    End Function

    Friend Function readReferenceGeometryIndex(ByVal sectionReader As StreamSectionReader, ByVal useMergeIndicies As Boolean) As Integer
        Dim referenceGeometryIndex As Integer
        Dim streamIndex As Integer

        ' Read reference geometry index.
        streamIndex = sectionReader.readVariableInteger

        ' -1 is passed through untranslated. Without useMergeIndicies, the stream index is
        ' returned as stored.
        If useMergeIndicies AndAlso streamIndex <> -1 Then
            referenceGeometryIndex = Me._ReferenceGeometryMergeIndicies(streamIndex)
        Else
            referenceGeometryIndex = streamIndex
        End If

        Return referenceGeometryIndex
    End Function

    Friend Function getReferenceGeometryLevelMergeIndex(ByVal index As Integer) As Integer

        ' Maps a stream level index to the cube's level index, using the lookup filled while
        ' reading the part network.
        Return Me._ReferenceGeometryLevelMergeIndicies(index)

    End Function

    Friend Function readReferenceGeometryLevelIndex(ByVal sectionReader As StreamSectionReader, ByVal useMergeIndicies As Boolean) As Integer
        Dim levelIndex As Integer
        Dim streamIndex As Integer

        ' Read level index.
        streamIndex = sectionReader.readVariableInteger

        ' Same rule as for reference geometry indices: -1 and non-merge reads return the
        ' stream value unchanged.
        If useMergeIndicies AndAlso streamIndex <> -1 Then
            levelIndex = Me._ReferenceGeometryLevelMergeIndicies(streamIndex)
        Else
            levelIndex = streamIndex
        End If

        Return levelIndex
    End Function

    Friend Function getReferenceGeometryElementMergeIndex(ByVal index As Integer) As Integer

        ' Maps a stream element index to the cube's element index.
        Return Me._ReferenceGeometryElementMergeIndicies(index)

    End Function

    ''' <summary>
    ''' This reverse lookup scans every pair, so it costs time linear in the number of merged
    ''' elements. If several source indices map to the same merge index, the first one in
    ''' dictionary enumeration order wins. -1 means no source maps to mergeIndex.
    ''' </summary>
    Friend Function getReferenceGeometryElementSourceIndex(ByVal mergeIndex As Integer) As Integer

        For Each indexPair As KeyValuePair(Of Integer, Integer) In Me._ReferenceGeometryElementMergeIndicies
            If indexPair.Value = mergeIndex Then
                Return indexPair.Key
            End If
        Next

        Return -1

    End Function

    Friend Function tryGetReferenceGeometryElementMergeIndex(ByVal index As Integer, ByRef mergeIndex As Integer) As Boolean

        ' On a miss, TryGetValue returns False and sets mergeIndex to 0. Callers must test the
        ' result, because 0 is also a valid index.
        Return Me._ReferenceGeometryElementMergeIndicies.TryGetValue(index, mergeIndex)

    End Function


#End Region


#End Region


End Class
