' Keeps a cube's named and semantic identities, reachable both by a case-insensitive source key
' and by an integer key value, and reads and writes them as tagged stream sections. Every addition
' passes through AddToIndex, which assigns key values from a counter shared by all instances and
' keeps the identity collection and the source-key index in step; removal undoes both and disposes
' the identity. Serialize writes each identity in the layout WriteIdentityProperties produces, and
' Deserialize reads that layout back, merging with identities already present by source key.
' Deserialize returns a map from stream key values to in-memory key values. The parent cube
' supplies identification sources while reading, and its models decide which identities are
' written and which may be removed.
Namespace Identification

    Public NotInheritable Class CubeIdentityCollection
        Implements IEnumerable(Of IdentityBase)

        ''' <summary>
        ''' Holds the identities themselves, looked up by their integer key value; _KeyIndex must
        ''' always hold exactly one entry per identity stored here.
        ''' </summary>
        Private _Identities As Global.IdentityCollections.DirectAccessCollection

        ''' <summary>Tags of the identity sections (the numbers the other copy of this class, Cube.Identity.vb, writes).</summary>
        Private Enum StreamSectionTypes As Byte
            ''' <summary>
            ''' These byte values are the tags written before each section, so Serialize and both
            ''' Deserialize overloads depend on them staying unchanged.
            ''' </summary>
            MetadataProperties = 3
            SemanticIdentity = 13
            NamedIdentity = 15
        End Enum

        ''' <summary>
        ''' Maps a source key to the identity's key value, not to a list position; built with
        ''' OrdinalIgnoreCase, so "Abc" and "ABC" count as the same source key.
        ''' </summary>
        Private _KeyIndex As Dictionary(Of String, Integer)
        ''' <summary>
        ''' The owning cube, used for its identification sources when reading and for its models
        ''' when deciding what can be removed; cleared by Dispose.
        ''' </summary>
        Private _Parent As Cube

        ''' <summary>
        ''' Shared, so key values handed out automatically are unique across every collection in the
        ''' process, not just this one.
        ''' </summary>
        Private Shared _KeyCounter As Integer
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Deserializes the specified input stream 
        ''' </summary>
        ''' <returns>
        ''' A <see cref="Dictionary(Of Integer, Integer)">mapping between the 
        ''' document format and the code version of the identity keys</see>.
        ''' </returns>
        Friend Function Deserialize(input As Serialization.StreamSectionReader,
                              sourceMapping As Dictionary(Of Integer, Integer),
                              identifierMappings As Dictionary(Of Integer, Integer)) _
                              As Dictionary(Of Integer, Integer)

            ' Collects stream key value to in-memory key value pairs; for example, a stream
            ' identity with key 7 that matches an existing source key whose key value is 12 adds
            ' the entry 7 to 12.
            Dim keyDictionary As New Dictionary(Of Integer, Integer)
            Dim identificationSoureKey As Integer
            Dim identityKey As Integer

            Dim sourceKey As String = Nothing
            Dim name As String = Nothing
            Dim description As String = Nothing
            Dim parentKey As Integer

            ' Deserialize identities
            Dim identityCount As Integer = input.ReadInt32
            ' Each pass consumes one whole identity section, so any read that gets out of step
            ' shifts every later identity.
            For i As Integer = 1 To identityCount

                Dim newIdentity As IdentityBase = Nothing
                ' Set only when a new identity is created, so metadata from the stream is never
                ' copied onto an identity that already existed.
                Dim hasOldKeys As Boolean = False

                ' Declared with an initializer inside the loop, so these reset to Nothing on each
                ' pass and a section without old keys or names cannot inherit the previous
                ' identity's lists.
                Dim oldKeys As List(Of String) = Nothing
                Dim oldNames As List(Of String) = Nothing
                Dim metadata As New Dictionary(Of String, String)

                ' Get the identity type
                Dim sectionType As Byte = input.ReadByte

                ' Check the type
                Select Case sectionType
                    Case StreamSectionTypes.SemanticIdentity

                        ' Skip the section header
                        input.SkipCommentBlock()

                        ' Reads key, source key, name, description, parent key, old keys, old
                        ' names and the metadata section, in the same order
                        ' WriteIdentityProperties wrote them.
                        DeserializeIdenityProperties(input, identityKey, sourceKey, name, description, parentKey, oldKeys, oldNames, metadata)

                        ' The source key stored in the stream must first be translated through
                        ' sourceMapping; a stream key that has no entry makes the lookup throw
                        ' KeyNotFoundException.
                        identificationSoureKey = input.ReadInt32
                        Dim finalSourceKey = sourceMapping(identificationSoureKey)

                        Dim identificationSource As IdentificationSource =
                            _Parent.IdentificationSources.Item(finalSourceKey)

                        ' The reference is read even when the identity already exists, because
                        ' skipping it would leave the reader in the wrong place for the next
                        ' section.
                        Dim externalDefinitionReference As String = input.ReadString
                        ' An identity whose source key already exists is reused unchanged, with no
                        ' update to name, description, parent or old keys.
                        If Contains(sourceKey) Then
                            newIdentity = Me(sourceKey)
                        Else
                            newIdentity = Add(sourceKey, name, description,
                                                identificationSource, externalDefinitionReference)

                            ' A parent key of -1 means no schema; any other value is translated
                            ' through identifierMappings and throws if that map has no entry for
                            ' it.
                            If parentKey <> -1 Then
                                Dim finalParentKey As Integer = identifierMappings(parentKey)
                                newIdentity.SchemaKey = New IdentificationSchemaKey(finalParentKey)
                            End If

                            If oldKeys IsNot Nothing Then
                                For Each s As String In oldKeys
                                    newIdentity.AddOldKey(s)
                                Next

                            End If

                            If oldNames IsNot Nothing Then
                                For Each s As String In oldNames
                                    newIdentity.AddOldName(s)
                                Next

                            End If
                            hasOldKeys = True

                        End If

                        ' Throws ArgumentException if two sections in the stream carry the same
                        ' identity key.
                        keyDictionary.Add(identityKey, newIdentity.KeyValue)

                    ' Named identities use the same property layout as semantic ones but have no
                    ' identification source or definition reference after it.
                    Case StreamSectionTypes.NamedIdentity

                        ' Skip the section header
                        input.SkipCommentBlock()

                        DeserializeIdenityProperties(input, identityKey, sourceKey, name, description, parentKey, oldKeys, oldNames, metadata)

                        If Contains(sourceKey) Then
                            newIdentity = Me(sourceKey)
                        Else
                            newIdentity = Add(sourceKey, name, description, IdentityType.Named)
                            If parentKey <> -1 Then
                                Dim finalParentKey As Integer = identifierMappings(parentKey)
                                newIdentity.SchemaKey = New IdentificationSchemaKey(finalParentKey)
                            End If

                            If oldKeys IsNot Nothing Then
                                For Each s As String In oldKeys
                                    newIdentity.AddOldKey(s)
                                Next

                            End If

                            If oldNames IsNot Nothing Then
                                For Each s As String In oldNames
                                    newIdentity.AddOldName(s)
                                Next

                            End If
                            hasOldKeys = True

                        End If

                        keyDictionary.Add(identityKey, newIdentity.KeyValue)

                    Case Else
                        ' An unknown tag is handed to the reader to skip; nothing is added to the
                        ' key map and newIdentity stays Nothing, so no metadata is copied for it.
                        input.SkipMisinterpretedStreamId(HiddenStrings.IdentityTexts.GetString(28536) & sectionType.ToString)

                End Select

                ' Both operands are plain booleans, so using And rather than AndAlso evaluates
                ' both but yields the same result.
                If newIdentity IsNot Nothing And hasOldKeys Then
                    For Each entry In metadata
                        ' Copy the metadata to the new identity
                        newIdentity.Metadata.SetItem(entry.Key, entry.Value)
                    Next

                End If

            Next

            Return keyDictionary

        End Function

        Friend Sub Serialize(output As Serialization.StreamSectionWriter,
                             models As DataModel.ModelCollection)

            Dim identityList As List(Of IdentityBase)
            identityList = New List(Of IdentityBase)

            ' When a model collection is given, only identities that at least one of those models
            ' refers to are written; with Nothing, every identity is written.
            If models IsNot Nothing Then
                ' Keep only the identities that the models use
                For Each i In Me._Identities
                    For Each item As DataModel.Model In models
                        If item.Identities.ContainsKeyValue(i.KeyValue) Then
                            identityList.Add(i)
                            ' Leaves the model loop at the first match so an identity used by
                            ' several models is added to the list only once.
                            Exit For
                        End If
                    Next
                Next
            Else
                For Each i In Me._Identities
                    identityList.Add(i)
                Next
            End If

            ' Write identity descriptors
            output.WriteInt32(identityList.Count)

            For Each i As IdentityBase In identityList

                ' Write the type and the identity properties
                Dim output2 As Serialization.StreamSectionWriter
                ' Select Case True runs the first branch whose TypeOf test holds, choosing the
                ' section tag from the identity's runtime type.
                Select Case True
                    Case TypeOf i Is SemanticIdentity
                        Dim i2 = DirectCast(i, SemanticIdentity)
                        output2 = New Serialization.StreamSectionWriter(StreamSectionTypes.SemanticIdentity, output)
                        WriteIdentityProperties(i, output2)

                        ' Write the identification source and the definition reference
                        output2.WriteInt32(i2.Source.Key.Value)
                        output2.WriteString(i2.MachineInterpretableReference)

                        ' Close the section
                        output2.Close()

                    Case TypeOf i Is NamedIdentity
                        output2 = New Serialization.StreamSectionWriter(StreamSectionTypes.NamedIdentity, output)
                        WriteIdentityProperties(i, output2)

                        ' Close the section
                        output2.Close()

                End Select

            Next

        End Sub

        ''' <summary>
        ''' Writes the common identity layout that the longer DeserializeIdenityProperties overload
        ''' reads field for field, so any change here has to be made there too.
        ''' </summary>
        Private Sub WriteIdentityProperties(identity As IdentityBase,
                                            output As Serialization.StreamSectionWriter)

            output.WriteInt32(identity.Key.Value)
            output.WriteString(identity.SourceKey)
            output.WriteString(identity.Name)
            output.WriteString(identity.Description)
            ' Written unconditionally, so SchemaKey is expected to be set on every identity;
            ' Deserialize treats -1 in this place as no parent.
            output.WriteInt32(identity.SchemaKey.Value)

            ' Write the old keys
            If identity.HasOldKeys Then
                Dim oldKeys = identity.OldKeys
                output.WriteBoolean(True)
                output.WriteInt32(oldKeys.Count)
                For Each key As String In oldKeys
                    output.WriteString(key)
                Next
            Else
                output.WriteBoolean(False)
            End If

            ' Write the old names
            If identity.HasOldNames Then
                Dim oldNames = identity.OldNames
                output.WriteBoolean(True)
                output.WriteInt32(oldNames.Count)
                For Each key As String In oldNames
                    output.WriteString(key)
                Next
            Else
                output.WriteBoolean(False)
            End If

            ' Write the metadata
            Dim metadataOutput As New Serialization.StreamSectionWriter(StreamSectionTypes.MetadataProperties, output)
            identity.Metadata.Serialize(metadataOutput, True)
            metadataOutput.Close()

        End Sub

        ''' <summary>
        ''' Fills its ByRef arguments in stream order; oldKeys and oldNames are replaced only when
        ''' their flag is true and otherwise keep what the caller passed in.
        ''' </summary>
        Private Sub DeserializeIdenityProperties(input As Serialization.StreamSectionReader,
                                                 ByRef identityKey As Integer,
                                                 ByRef sourceKey As String,
                                                 ByRef name As String,
                                                 ByRef description As String,
                                                 ByRef parentKey As Integer,
                                                 ByRef oldKeys As List(Of String),
                                                 ByRef oldNames As List(Of String),
                                                 ByVal metadata As Dictionary(Of String, String))

            identityKey = input.ReadInt32
            sourceKey = input.ReadString
            name = input.ReadString
            description = input.ReadString
            ' Read as a raw stream value; the caller translates it and treats -1 as no parent.
            parentKey = input.ReadInt32

            If input.ReadBoolean Then
                oldKeys = New List(Of String)
                Dim oldKeyCount As Integer = input.ReadInt32
                For i As Integer = 1 To oldKeyCount
                    Dim oldKey As String = input.ReadString
                    oldKeys.Add(oldKey)
                Next

            End If

            If input.ReadBoolean Then
                oldNames = New List(Of String)
                Dim oldNamesCount As Integer = input.ReadInt32
                For i As Integer = 1 To oldNamesCount
                    Dim oldName As String = input.ReadString
                    oldNames.Add(oldName)
                Next

            End If

            ' After the properties the reader expects a metadata section; any other tag is skipped
            ' and the metadata dictionary stays empty.
            Dim sectionType As Byte = input.ReadByte
            If sectionType = StreamSectionTypes.MetadataProperties Then

                ' Skip the metadata property header.
                input.SkipCommentBlock()

                ' Read the metadata.
                Dim metadataCount As Integer = input.ReadInt32
                For j = 1 To metadataCount
                    ' Visual Basic evaluates arguments left to right, so the first string read is
                    ' the key and the second its value; a repeated key throws ArgumentException.
                    metadata.Add(input.ReadString, input.ReadString)
                Next

            Else
                input.SkipMisinterpretedStreamId(HiddenStrings.IdentityTexts.GetString(28642) & sectionType.ToString)

            End If


        End Sub

        ''' <summary>
        ''' Reads the shorter layout with no parent key, old keys or old names, otherwise following
        ''' the same merge and mapping rules as the longer overload.
        ''' </summary>
        Friend Function Deserialize(input As Serialization.StreamSectionReader, sourceMapping As Dictionary(Of Integer, Integer)) _
                              As Dictionary(Of Integer, Integer)

            Dim keyDictionary As New Dictionary(Of Integer, Integer)
            Dim identificationSoureKey As Integer

            Dim sourceKey As String = Nothing
            Dim name As String = Nothing
            Dim description As String = Nothing

            ' Deserialize identities
            Dim identityCount As Integer = input.ReadInt32
            For i As Integer = 1 To identityCount

                Dim newIdentity As IdentityBase = Nothing
                ' True only when Add created the identity, so stream metadata is applied only to
                ' new identities, as in the longer overload.
                Dim newIdentityCreated As Boolean = False

                ' Get the identity type
                Dim sectionType As Byte = input.ReadByte
                Dim metadata As New Dictionary(Of String, String)

                Select Case sectionType

                    Case StreamSectionTypes.SemanticIdentity

                        ' Skip the section header
                        input.SkipCommentBlock()

                        ' Declared inside each Case, so each branch has its own variable;
                        ' DeserializeIdenityProperties always sets it before it is used.
                        Dim identityKey As Integer
                        DeserializeIdenityProperties(input, identityKey, sourceKey, name, description, metadata)

                        identificationSoureKey = input.ReadInt32
                        ' Throws KeyNotFoundException when the stream's source key has no entry in
                        ' sourceMapping.
                        Dim finalSourceKey = sourceMapping(identificationSoureKey)

                        Dim identificationSource As IdentificationSource =
                            _Parent.IdentificationSources.Item(finalSourceKey)

                        Dim externalDefinitionReference As String = input.ReadString
                        If Contains(sourceKey) Then
                            newIdentity = Me(sourceKey)
                        Else
                            newIdentity = Add(sourceKey, name, description,
                                                identificationSource,
                                                externalDefinitionReference)
                            newIdentityCreated = True
                        End If

                        ' A duplicate identity key in the stream makes this Add throw, ending the
                        ' whole read.
                        keyDictionary.Add(identityKey, newIdentity.KeyValue)

                    Case StreamSectionTypes.NamedIdentity

                        ' Skip the section header
                        input.SkipCommentBlock()

                        Dim identityKey As Integer
                        DeserializeIdenityProperties(input, identityKey, sourceKey, name, description, metadata)

                        If Contains(sourceKey) Then
                            newIdentity = Me(sourceKey)
                        Else
                            newIdentity = Add(sourceKey, name, description, IdentityType.Named)
                            newIdentityCreated = True
                        End If

                        keyDictionary.Add(identityKey, newIdentity.KeyValue)

                    Case Else
                        input.SkipMisinterpretedStreamId(HiddenStrings.IdentityTexts.GetString(28536) & sectionType.ToString)

                End Select

                If newIdentity IsNot Nothing And newIdentityCreated Then
                    For Each entry In metadata
                        ' Copy the metadata to the new identity
                        newIdentity.Metadata.SetItem(entry.Key, entry.Value)
                    Next

                End If

            Next

            Return keyDictionary


        End Function

        ''' <summary>
        ''' Reads key, source key, name, description and then the metadata section, with no parent
        ''' key or old key and name lists between them.
        ''' </summary>
        Private Sub DeserializeIdenityProperties(input As Serialization.StreamSectionReader,
                                                 ByRef identityKey As Integer,
                                                 ByRef sourceKey As String,
                                                 ByRef name As String,
                                                 ByRef description As String,
                                                 ByVal metadata As Dictionary(Of String, String))

            identityKey = input.ReadInt32
            sourceKey = input.ReadString
            name = input.ReadString
            description = input.ReadString

            Dim sectionType As Byte = input.ReadByte
            If sectionType = StreamSectionTypes.MetadataProperties Then

                ' Skip the metadata property header.
                input.SkipCommentBlock()

                ' Read the metadata.
                Dim metadataCount As Integer = input.ReadInt32
                For j = 1 To metadataCount
                    ' Key is read before value because arguments are evaluated left to right; a
                    ' duplicate metadata key throws.
                    metadata.Add(input.ReadString, input.ReadString)
                Next

            Else
                input.SkipMisinterpretedStreamId(HiddenStrings.IdentityTexts.GetString(28642) & sectionType.ToString)

            End If


        End Sub


        Friend Sub New(parent As Cube)
            _Parent = parent
            _Identities = New Global.IdentityCollections.DirectAccessCollection
            ' Case-insensitive ordinal comparison means source keys differing only in letter case
            ' are treated as duplicates by AddToIndex.
            _KeyIndex = New Dictionary(Of String, Integer)(System.StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>Reads the identities of a cube stream (Cube's stream constructor); the cube keeps the map of their stream keys.</summary>
        Friend Sub New(parent As Cube, reader As Serialization.StreamSectionReader)
            ' Runs the plain constructor first so the collections exist before Deserialize begins
            ' adding to them.
            Me.New(parent)
            ' A cube without schema mappings gets an empty map, so reading then succeeds only when
            ' every parent key in the stream is -1.
            parent._streamIdentities = Deserialize(reader, parent._streamIdentificationSources,
                                                   If(parent._streamIdentificationSchemas, New Dictionary(Of Integer, Integer)))
        End Sub

        Friend Sub New(parent As Cube, reader As Serialization.StreamSectionReader, streamVersion As String)
            ' The stream version is not used; reading is the same as in the two-argument
            ' constructor.
            Me.New(parent, reader)
        End Sub

        ''' <summary>
        ''' Adds an identity to both the collection and the source-key index; a keyValue of -1 asks
        ''' for the next counter value, and any other value is used as given.
        ''' </summary>
        Private Function AddToIndex(ByVal identity As IdentityBase, ByVal keyValue As Integer) As IdentityKey
            ' Throws before anything is changed, so a rejected identity leaves the collection and
            ' index untouched.
            If _KeyIndex.ContainsKey(identity.SourceKey) Then
                Throw New Exception(HiddenStrings.IdentityTexts.GetString(28768))
            End If

            If keyValue <> -1 Then
                identity.Update_Key(keyValue)
                ' Moves the shared counter up to the largest supplied value; for example, with the
                ' counter at 5, supplying 9 sets it to 9 and the next automatic key is 10, while
                ' supplying 3 leaves it at 9.
                If keyValue > _KeyCounter Then
                    ' The provided key value is higher, increase the counter.
                    ' This may happen when we are loading entries from a permanent database.
                    _KeyCounter = keyValue
                End If
            Else
                ' Get the next available number.
                _KeyCounter += 1
                identity.Update_Key(_KeyCounter)

            End If

            ' The identity goes into the collection before its source key is indexed, so both
            ' structures hold the same set once this returns.
            _Identities.Add(identity)
            _KeyIndex.Add(identity.SourceKey, identity.KeyValue)

            Return identity.Key

        End Function

        ''' <summary>
        ''' Add a new semantic identity to the collection
        ''' </summary>
        Public Function Add(ByVal sourceKey As String, ByVal name As String, ByVal description As String,
                                ByVal source As IdentificationSource) As SemanticIdentity
            Return AddSemantic(sourceKey, name, description, source, Nothing, -1)
        End Function

        Friend Function AddSemantic(ByVal sourceKey As String, ByVal name As String, ByVal description As String,
                                ByVal source As IdentificationSource, keyValue As Integer) As SemanticIdentity
            Return AddSemantic(sourceKey, name, description, source, Nothing, keyValue)
        End Function


        ''' <summary>
        ''' Add a new semantic identity to the collection
        ''' </summary>
        Public Function Add(sourceKey As String, name As String, description As String, source As IdentificationSource,
                            definitionReference As String) As SemanticIdentity
            Return AddSemantic(sourceKey, name, description, source, definitionReference, -1)
        End Function

        ''' <summary>
        ''' Creates and indexes a semantic identity when the source key is new; if the key exists
        ''' the supplied keyValue is ignored.
        ''' </summary>
        Friend Function AddSemantic(sourceKey As String, name As String, description As String, source As IdentificationSource,
                            definitionReference As String, keyValue As Integer) As SemanticIdentity
            Dim i As IdentityBase = Nothing
            If Not TryGetValue(sourceKey, i) Then
                i = New SemanticIdentity(sourceKey, name, description, source, definitionReference)
                AddToIndex(i, keyValue)
                Return DirectCast(i, SemanticIdentity)
            End If

            ' An existing semantic identity is updated in place and returned; if the source key
            ' belongs to a named identity, Nothing is returned and nothing changes.
            If TypeOf i Is SemanticIdentity Then
                DirectCast(i, SemanticIdentity).Update(name, description, definitionReference)
                Return DirectCast(i, SemanticIdentity)
            End If
            Return Nothing
        End Function


        Public Function Add(sourceKey As String, name As String, description As String, type As IdentityType) As IdentityBase
            Return Add(sourceKey, name, description, type, -1)
        End Function

        Public Function Add(sourceKey As String, name As String, description As String) As NamedIdentity
            ' The DirectCast passes Nothing through, so this returns Nothing when the source key
            ' already belongs to a semantic identity.
            Return DirectCast(Add(sourceKey, name, description, IdentityType.Named, -1), NamedIdentity)
        End Function

        Public Function Add(sourceKey As String, name As String) As NamedIdentity
            Return DirectCast(Add(sourceKey, name, String.Empty, IdentityType.Named, -1), NamedIdentity)
        End Function


        ''' <summary>
        ''' Creates only named identities; asking for a semantic one returns Nothing because a
        ''' semantic identity needs an identification source, which the AddSemantic overloads take.
        ''' </summary>
        Friend Function Add(sourceKey As String, name As String, description As String, type As IdentityType, keyValue As Integer) As IdentityBase
            Dim i As IdentityBase = Nothing

            If Not TryGetValue(sourceKey, i) Then
                Select Case type
                    Case IdentityType.Named
                        i = New NamedIdentity(sourceKey, name, description)

                    Case IdentityType.Semantic
                        Return Nothing

                End Select

                AddToIndex(i, keyValue)
                Return i

            Else
                ' An existing identity is updated only when both it and the requested type are
                ' named; every other combination returns Nothing without changing anything.
                If TypeOf i Is NamedIdentity And type = IdentityType.Named Then
                    DirectCast(i, NamedIdentity).Update(name, description)
                    Return DirectCast(i, NamedIdentity)

                End If
                Return Nothing

            End If

        End Function

        Default Public ReadOnly Property [Item](key As String) As IdentityBase
            Get
                Dim index As Integer
                ' Returns Nothing for an unknown source key; the found value is a key value, which
                ' the integer indexer then looks up.
                If Not _KeyIndex.TryGetValue(key, index) Then Return Nothing
                Return [Item](index)
            End Get
        End Property

        Default Public ReadOnly Property [Item](key As IdentityKey) As IdentityBase
            Get
                Return [Item](key.Value)
            End Get
        End Property

        Default Friend ReadOnly Property [Item](identityKeyValue As Integer) As IdentityBase
            Get
                ' Looks up by key value, not by position in the collection.
                Return _Identities.Item(identityKeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Checks the source-key index, so matching ignores letter case.
        ''' </summary>
        Public ReadOnly Property Contains(key As String) As Boolean
            Get
                Return _KeyIndex.ContainsKey(key)
            End Get
        End Property

        Public ReadOnly Property Contains(key As IdentityKey) As Boolean
            Get
                Return Me.Contains(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Checks the identity collection by key value rather than the source-key index.
        ''' </summary>
        Friend ReadOnly Property Contains(identityKeyValue As Integer) As Boolean
            Get
                Return _Identities.ContainsKey(identityKeyValue)
            End Get
        End Property


        ''' <summary>
        ''' Resolves the source key to a key value first, then fetches the identity; value is left
        ''' untouched when either step fails.
        ''' </summary>
        Public Function TryGetValue(key As String,
                                    ByRef value As IdentityBase) As Boolean
            Dim index As Integer
            If _KeyIndex.TryGetValue(key, index) Then
                Return TryGetValue(index, value)
            End If
            Return False
        End Function

        Public Function TryGetValue(ByVal key As IdentityKey, ByRef value As IdentityBase) As Boolean
            Return TryGetValue(key.Value, value)
        End Function

        Friend Function TryGetValue(identityKeyValue As Integer,
                                    ByRef value As IdentityBase) As Boolean

            Dim identity As IdentityBase = Nothing
            ' value is assigned only on success, so callers should not rely on it being reset when
            ' this returns False.
            If _Identities.TryGetRow(identityKeyValue, identity) Then
                value = identity
                Return True
            End If
            Return False

        End Function

        Friend Function TryGetKeyValue(sourceKey As String,
                                    ByRef value As Integer) As Boolean
            ' Gives the key value without fetching the identity; value becomes 0 when the source
            ' key is unknown.
            Return _KeyIndex.TryGetValue(sourceKey, value)


        End Function


        ''' <summary>
        ''' Remove an element from the collection.
        ''' </summary>
        ''' <returns>True if the element was successfully removed; otherwise False.</returns>
        Public Function Remove(key As String) As Boolean
            Dim keyValue As Integer
            If _KeyIndex.TryGetValue(key, keyValue) Then
                Return Remove(New IdentityKey(keyValue))

            End If
            Return False
        End Function

        Public Function Remove(key As IdentityKey) As Boolean
            ' Sets the default result to False, so an identity that is missing or still in use is
            ' reported as not removed.
            Remove = False
            If CanRemove(key.Value) Then

                RemoveIndex(key.Value)

                ' Successfully removed the key
                Return True
            End If
        End Function


        ''' <summary>
        ''' Removes without checking CanRemove, so callers that need the model-use rule must check
        ''' it first, as Remove(IdentityKey) does.
        ''' </summary>
        Friend Sub RemoveIndex(identityKeyValue As Integer)

            ' Get the identity
            Dim identity = Me(identityKeyValue)

            ' Remove the identity
            _Identities.Remove(identityKeyValue)

            ' Remove the key index
            _KeyIndex.Remove(identity.SourceKey)

            ' Release the identity.
            identity.Dispose()

        End Sub

        ''' <summary>
        ''' Returns False when the key value is unknown or when any model of the parent cube still
        ''' lists the identity.
        ''' </summary>
        Friend Function CanRemove(identityKeyValue As Integer) As Boolean
            Dim identity As IdentityBase = Nothing
            If _Identities.TryGetRow(identityKeyValue, identity) Then

                ' An identity that a model uses cannot be removed.
                For Each model In _Parent.Models
                    If model.Identities.ContainsKeyValue(identityKeyValue) Then
                        Return False

                    End If
                Next

                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Returns a key of -1 for an unknown source key, the same value that elsewhere means no
        ''' parent or assign the next key.
        ''' </summary>
        Public ReadOnly Property Key(sourceKey As String) As IdentityKey
            Get
                Dim keyValue As Integer
                If _KeyIndex.TryGetValue(sourceKey, keyValue) Then
                    Return New IdentityKey(keyValue)
                End If
                Return New IdentityKey(-1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _Identities.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of IdentityBase) Implements IEnumerable(Of IdentityBase).GetEnumerator
            ' Enumerates in whatever order the identity collection yields.
            Return _Identities.GetEnumerator
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' The flag makes a second call do nothing; after the first call the source-key index and
        ''' parent are Nothing, so members that use them fail, while Count still works and returns
        ''' 0.
        ''' </summary>
        Friend Sub Dispose()

            ' Release the resources held by the object
            If Not IsDisposed Then
                ' Each identity is disposed before the collection is cleared, since clearing drops
                ' the only references this class holds to them.
                For Each i In _Identities
                    i.Dispose()

                Next
                _Identities.Clear()
                _KeyIndex.Clear()
                _KeyIndex = Nothing
                _Parent = Nothing

                ' Set a flag so that we know whether
                ' or not this object has been called before.
                _IsDisposed = True

            End If

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _IsDisposed
            End Get
        End Property

        Private Sub ThrowIfDisposed()
            ' Reports the runtime type's full name in the exception.
            If IsDisposed Then Throw New ObjectDisposedException(Me.GetType.FullName)
        End Sub

    End Class


End Namespace
