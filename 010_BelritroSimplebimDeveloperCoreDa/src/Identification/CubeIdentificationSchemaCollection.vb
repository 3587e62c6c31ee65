' Holds one cube's identification schemas under two indexes, an integer ID and a string source
' key, and Register keeps the two in step. Schemas enter through Add, which draws a fresh ID from
' a counter shared by every instance. They also enter through LoadFromStream, which merges stream
' records by source key and returns a map from each stream ID to the ID now held. WriteToStream
' writes the record layout the loaders read back. After Dispose, every public member except
' IsDisposed throws ObjectDisposedException.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Identification

    ''' <summary>
    ''' A collection of <see cref="IdentificationSchema">IdentificationSchemas</see>, indexed by a unique ID.
    ''' </summary>
    Public NotInheritable Class CubeIdentificationSchemaCollection

        ''' <summary>
        ''' Schemas by numeric ID; each schema here also has its source key in _keyMap, and Register
        ''' updates both.
        ''' </summary>
        Private _identificationSchemas As Dictionary(Of Integer, IdentificationSchema)
        ''' <summary>
        ''' Source key to numeric ID; a source key can appear only once, since Register throws on a
        ''' repeat.
        ''' </summary>
        Private _keyMap As Dictionary(Of String, Integer)

        ''' <summary>
        ''' The scope of the collection.
        ''' </summary>
        Private _parent As Cube
        ''' <summary>
        ''' Shared, so one counter numbers schemas across every collection in the process; it starts
        ''' at zero and is incremented before use, so the IDs it hands out start at 1.
        ''' </summary>
        Private Shared _newId As Integer

        Friend Sub New(ByVal parent As Cube)
            _parent = parent
            _identificationSchemas = New Dictionary(Of Integer, IdentificationSchema)
            _keyMap = New Dictionary(Of String, Integer)
        End Sub

        ''' <summary>Reads the schemas of a cube stream (Cube's stream constructor); the cube keeps the map of their stream keys.</summary>
        Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader)
            Me.New(parent)
            ' Every record is new to this fresh collection, except a source key repeated within
            ' the stream, which maps onto its first occurrence; the cube keeps the resulting
            ' old-to-new ID map.
            parent._streamIdentificationSchemas = LoadFromStream(reader)
        End Sub

        ''' <summary>
        ''' An unknown source key gives a key of -1 rather than throwing; no assigned ID is -1, so
        ''' Contains and the Item overloads find nothing for it.
        ''' </summary>
        Default Public ReadOnly Property Key(ByVal sourceKey As String) As IdentificationSchemaKey
            Get
                EnsureNotDisposed()
                If _keyMap.ContainsKey(sourceKey) Then
                    Return New IdentificationSchemaKey(_keyMap(sourceKey))
                Else
                    Return New IdentificationSchemaKey(-1)
                End If
            End Get
        End Property

        Public Function Add(ByVal sourceKey As String, ByVal name As String, ByVal semanticLevel As SemanticLevel, ByVal sourceReference As Uri) As IdentificationSchema
            ' Same as the full overload with no definition reference base.
            Return Add(sourceKey, name, semanticLevel, sourceReference, Nothing)
        End Function

        Public Function Add(ByVal sourceKey As String, ByVal name As String, ByVal semanticLevel As SemanticLevel, ByVal sourceReference As Uri, ByVal definitionReferenceBase As Uri) As IdentificationSchema
            Dim schema As IdentificationSchema = Nothing
            EnsureNotDisposed()
            ' The schema is built before Register checks the source key, so a duplicate key throws
            ' and the new schema is never stored.
            schema = New IdentificationSchema(sourceKey, name, semanticLevel, sourceReference, definitionReferenceBase)
            Register(schema, -1)
            Return schema
        End Function

        Private Function Register(ByVal schema As IdentificationSchema, ByVal identityFromStream As Integer) As IdentificationSchemaKey
            ' A repeated source key throws, leaving both maps unchanged.
            If _keyMap.ContainsKey(schema.SourceKey) Then
                Throw New Exception("")
            End If
            ' A supplied ID is kept and raises the counter to at least that value, so later fresh
            ' IDs cannot collide: with the counter at 4 and an ID of 9, the counter becomes 9 and
            ' the next Add gets 10.
            If identityFromStream <> -1 Then
                schema.SetIds(identityFromStream)
                If identityFromStream > _newId Then
                    _newId = identityFromStream
                End If
            Else
                ' -1 means "allocate": the counter is advanced and its new value becomes the ID.
                _newId += 1
                schema.SetIds(_newId)
            End If
            _identificationSchemas.Add(schema.IdentificationSchemaId, schema)
            _keyMap.Add(schema.SourceKey, schema.IdentificationSchemaId)
            Return schema.Key
        End Function

        Public ReadOnly Property Contains(ByVal key As IdentificationSchemaKey) As Boolean
            Get
                EnsureNotDisposed()
                ' Looks up by numeric ID only; the -1 key from the default property never matches.
                Return _identificationSchemas.ContainsKey(key.Value)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal item As IdentificationSchema) As Boolean
            Get
                EnsureNotDisposed()
                ' Compares by the item's key, so a different schema object with the same ID also
                ' counts as contained.
                Return Contains(item.Key)
            End Get
        End Property

        Public ReadOnly Property Contains(ByVal key As String) As Boolean
            Get
                EnsureNotDisposed()
                ' Tests the source key, not the numeric ID.
                Return _keyMap.ContainsKey(key)
            End Get
        End Property

        Public ReadOnly Property Item(ByVal key As IdentificationSchemaKey) As IdentificationSchema
            Get
                EnsureNotDisposed()
                ' An unknown ID throws KeyNotFoundException from the dictionary, unlike the string
                ' and integer overloads, which return Nothing.
                Return _identificationSchemas(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Lookup by raw ID that returns Nothing when absent; the string overload relies on this.
        ''' </summary>
        Friend ReadOnly Property Item(ByVal keyValue As Integer) As IdentificationSchema
            Get
                Dim identificationSchema As IdentificationSchema = Nothing
                EnsureNotDisposed()
                If _identificationSchemas.TryGetValue(keyValue, identificationSchema) Then
                    Return identificationSchema
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property Item(ByVal key As String) As IdentificationSchema
            Get
                EnsureNotDisposed()
                ' An unknown source key returns Nothing; a known one is resolved to its ID and
                ' fetched through the integer overload.
                If _keyMap.ContainsKey(key) Then
                Else
                    Return Nothing
                End If

                Return Item(_keyMap(key))
            End Get
        End Property

        Public Function TryGetValue(ByVal key As String, ByRef item As IdentificationSchema) As Boolean
            EnsureNotDisposed()
            ' item is set to Nothing when the source key is unknown, so the caller always gets a
            ' defined value.
            item = Me.Item(key)
            Return item IsNot Nothing
        End Function

        Public ReadOnly Property Count As Integer
            Get
                EnsureNotDisposed()
                Return _identificationSchemas.Count
            End Get
        End Property

        Private _disposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Safe to call more than once. It disposes each contained schema, then drops both maps and
        ''' the cube reference.
        ''' </summary>
        Friend Sub Dispose()
            If IsDisposed Then
                Exit Sub
            End If

            If _identificationSchemas IsNot Nothing Then
                For Each item As IdentificationSchema In _identificationSchemas.Values
                    item.Dispose()
                Next
                _identificationSchemas = Nothing
            End If

            If _keyMap IsNot Nothing Then
                _keyMap.Clear()
                _keyMap = Nothing
            End If

            _parent = Nothing
            _disposed = True
        End Sub

        Private Sub EnsureNotDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

        ''' <summary>
        ''' Reads count records, each with ID, source key, name, semantic level, source reference
        ''' and definition base. A record whose source key is already present reuses that schema;
        ''' otherwise a schema is created with a fresh ID. The stream ID is never kept: it only
        ''' becomes a key of the returned map.
        ''' </summary>
        Friend Function LoadFromStream(ByVal streamReader As StreamSectionReader) As Dictionary(Of Integer, Integer)
            Dim id2IdMap = New Dictionary(Of Integer, Integer)()
            Dim count As Integer = streamReader.ReadInt32()
            For i = 1 To count
                Dim oldId As Integer = streamReader.ReadInt32()
                Dim sourceKey As String = streamReader.ReadString()
                Dim name As String = streamReader.ReadString()
                Dim semanticLevelValue As Integer = streamReader.ReadInt32()
                Dim sourceReference As Uri = streamReader.ReadUri()
                Dim definitionReferenceBase As Uri = streamReader.ReadUri()

                Dim alreadyExists As Boolean = False
                ' Matching is by source key. With an entry "A" holding ID 3, a stream record with
                ' ID 7 and key "A" adds 7→3 and creates nothing.
                For Each entry In _identificationSchemas.Values
                    'Bored dumb loop (no linq!)
                    If entry.SourceKey = sourceKey Then
                        id2IdMap.Add(oldId, entry.IdentificationSchemaId)
                        alreadyExists = True
                        Exit For
                    End If
                Next
                If alreadyExists Then
                Else
                    Dim idSchema = New IdentificationSchema(sourceKey, name, CType(semanticLevelValue, SemanticLevel), sourceReference, definitionReferenceBase)
                    ' With the counter at 5, a new record with stream ID 2 advances it to 6 and is
                    ' registered as 6, adding 2→6; Register sees 6 is not above the counter and
                    ' leaves it there.
                    _newId += 1
                    Register(idSchema, _newId)
                    id2IdMap.Add(oldId, idSchema.IdentificationSchemaId)
                End If
            Next
            Return id2IdMap
        End Function

        Friend Sub WriteToStream(ByVal streamWriter As StreamSectionWriter, ByVal modelCollection As ModelCollection)
            Dim entries As List(Of IdentificationSchema)
            If modelCollection IsNot Nothing Then
                entries = New List(Of IdentificationSchema)()
                For Each entry In _identificationSchemas.Values
                    entries.Add(entry)
                Next
            Else
                entries = New List(Of IdentificationSchema)()
                For Each entry In _identificationSchemas.Values
                    entries.Add(entry)
                Next
            End If
            ' The count comes first, then each record's fields in exactly the order LoadFromStream
            ' reads them; changing one side alone breaks reading.
            streamWriter.WriteInt32(entries.Count)
            For Each identificationSchema In entries
                ' The current ID is written; on load it becomes the stream ID that the returned
                ' map translates.
                streamWriter.WriteInt32(identificationSchema.Key.Value)
                streamWriter.WriteString(identificationSchema.SourceKey)
                streamWriter.WriteString(identificationSchema.Name)
                streamWriter.WriteInt32(CInt(identificationSchema.SemanticLevel))
                streamWriter.WriteUri(identificationSchema.SourceReference)
                streamWriter.WriteUri(identificationSchema.DefinitionReferenceBase)
            Next
        End Sub

        ''' <summary>
        ''' Reads the same record layout and applies the same source-key merge and renumbering as
        ''' LoadFromStream.
        ''' </summary>
        Friend Function LoadFromStreamOld(ByVal streamReader As StreamSectionReader) As Dictionary(Of Integer, Integer)
            Dim id2IdMap = New Dictionary(Of Integer, Integer)()
            Dim count As Integer = streamReader.ReadInt32()
            For i = 1 To count
                Dim oldId As Integer = streamReader.ReadInt32()
                Dim sourceKey As String = streamReader.ReadString()
                Dim name As String = streamReader.ReadString()
                Dim semanticLevelValue As Integer = streamReader.ReadInt32()
                Dim sourceReference As Uri = streamReader.ReadUri()
                Dim definitionReferenceBase As Uri = streamReader.ReadUri()

                Dim alreadyExists As Boolean = False
                For Each entry In _identificationSchemas.Values
                    'Bored dumb loop (no linq!)
                    If entry.SourceKey = sourceKey Then
                        id2IdMap.Add(oldId, entry.IdentificationSchemaId)
                        alreadyExists = True
                        Exit For
                    End If
                Next
                If alreadyExists Then
                Else
                    Dim idSchema = New IdentificationSchema(sourceKey, name, CType(semanticLevelValue, SemanticLevel), sourceReference, definitionReferenceBase)
                    _newId += 1
                    Register(idSchema, _newId)
                    id2IdMap.Add(oldId, idSchema.IdentificationSchemaId)
                End If
            Next
            Return id2IdMap
        End Function
    End Class
End Namespace
