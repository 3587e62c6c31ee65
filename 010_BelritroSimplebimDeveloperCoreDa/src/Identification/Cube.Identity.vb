Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Identification

    ''' <summary>
    ''' Represents a collection of object identifiers.
    ''' </summary>
    Public NotInheritable Class CubeIdentityCollection
        Implements IEnumerable(Of IdentityBase)

#Region " Class declarations "

        ''' <summary>
        ''' Holds the identities keyed by internal key. _lookup maps each source key to that
        ''' internal key.
        ''' </summary>
        Private _e As ChainedKeyedCollectionBase(Of IdentityKey, IdentityBase)
        Private _lookup As Dictionary(Of String, Integer)

        Private _parent As Cube

        ''' <summary>
        ''' Shared by every collection in the process, not per cube, so internal keys never repeat
        ''' across cubes. It starts at 0 and is incremented before use, so the first automatic key
        ''' is 1.
        ''' </summary>
        Private Shared g_IdentityKey As Integer
        Private _disposed As Boolean = False

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CubeIdentityCollection"/> class.
        ''' </summary>
        ''' <param name="parent">The parent Cube.</param>
        Friend Sub New(parent As Cube)

            _e = New ChainedKeyedCollectionBase(Of IdentityKey, IdentityBase)
            ' Source keys that differ only in letter case refer to the same identity.
            _lookup = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            _parent = parent

        End Sub

#End Region

#Region " Serialization methods "

        ''' <summary>
        ''' Deserializes the identities from the specified <see cref="StreamSectionReader"/>.
        ''' </summary>
        ''' <param name="reader">The <see cref="StreamSectionReader"/> to deserialize from.</param>
        ''' <param name="sourceMap">The map for converting the source index to the actual index of the source.</param>
        ''' <returns>The map of the "old" row index (the one on the stream, within the section) and actual index.</returns>
        Friend Function Deserialize(reader As StreamSectionReader, sourceMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

            Dim identity As IdentityBase = Nothing
            Dim identityCount As Integer

            Dim rowKey As Integer
            Dim flag As Boolean

            Dim sourceKey As Integer
            Dim source As IdentificationSource
            Dim definitionReference As String

            Dim streamKey As String

            Dim rowIndexMap As Dictionary(Of Integer, Integer)

            Dim name As String
            Dim description As String

            streamKey = Nothing
            name = Nothing
            description = Nothing

            rowIndexMap = New Dictionary(Of Integer, Integer)
            identityCount = reader.ReadInt32

            ' Each record is a type byte, a section header, the base data read by
            ' ReadStreamReferenceIdentity, and for semantic identities a source index and a
            ' definition reference.
            For n As Integer = 1 To identityCount

                ' Reset on every pass. Only identities created by this pass receive the metadata
                ' read from the stream.
                flag = False
                identity = Nothing

                Dim metadata As Dictionary(Of String, String)
                Dim type = reader.ReadByte

                metadata = New Dictionary(Of String, String)

                ' The codes 13 and 15 are the section codes that Serialize writes for semantic and
                ' named identities.
                Select Case type
                    Case 13 ' semantic identity
                        ' read stream section header
                        reader.SkipSectionHeader()

                        ReadStreamReferenceIdentity(reader, rowKey, streamKey, name, description, metadata)

                        ' get the source
                        sourceKey = reader.ReadInt32
                        ' The stream stores the source index from when the file was written.
                        ' sourceMap translates it to the current index, and a missing entry makes
                        ' the dictionary lookup throw.
                        source = _parent.IdentificationSources.GetByIndex(sourceMap(sourceKey))

                        definitionReference = reader.ReadString

                        ' An identity that already has this source key is reused as it is. Its
                        ' name, description and metadata are left unchanged.
                        If Contains(streamKey) Then
                            identity = Me(streamKey)
                        Else
                            ' The new identity gets a fresh internal key, not the key from the
                            ' stream. That is why rowIndexMap is needed to translate stored row
                            ' keys.
                            identity = Add(streamKey, name, description, source, definitionReference)
                            flag = True
                        End If

                        ' Maps the stored row key to the current internal key. A row key that
                        ' appears twice in the stream makes Dictionary.Add throw.
                        rowIndexMap.Add(rowKey, identity.GetInternalKey)

                    Case 15 ' named identity

                        ' read stream section header
                        reader.SkipSectionHeader()

                        ReadStreamReferenceIdentity(reader, rowKey, streamKey, name, description, metadata)

                        If Contains(streamKey) Then
                            identity = Me(streamKey)
                        Else
                            identity = Add(streamKey, name, description, IdentityType.Named)
                            flag = True
                        End If

                        rowIndexMap.Add(rowKey, identity.GetInternalKey)

                    Case Else
                        reader.RaiseError(Res.DeserializeErrorInvalidIdType & type.ToString)

                End Select

                ' set metadata
                If identity IsNot Nothing And flag = True Then

                    ' Metadata for reused identities has still been read from the stream, so the
                    ' reader stays positioned, but here it is discarded.
                    For Each entry In metadata
                        identity.Metadata.SetItem(entry.Key, entry.Value)
                    Next

                End If

            Next

            Return rowIndexMap

        End Function

        ''' <summary>
        ''' Reads the fields in exactly the order WriteBaseData writes them: key, source key, name,
        ''' description, then a metadata section with code 3.
        ''' </summary>
        Private Sub ReadStreamReferenceIdentity(reader As StreamSectionReader, ByRef rowKey As Integer,
                                                ByRef streamKey As String, ByRef name As String,
                                                ByRef description As String, metadata As Dictionary(Of String, String))

            rowKey = reader.ReadInt32
            streamKey = reader.ReadNameString

            name = reader.ReadString
            description = reader.ReadString

            Dim sectionType = reader.ReadByte

            Select Case sectionType

                Case 3 ' variable metadata section
                    ' read stream section header
                    reader.SkipSectionHeader()

                    Dim metadataCount As Integer

                    metadataCount = reader.ReadInt32

                    For n As Integer = 1 To metadataCount
                        ' The arguments are evaluated left to right, so the key is read before the
                        ' value. A duplicate metadata key throws.
                        metadata.Add(reader.ReadString, reader.ReadString)
                    Next

                Case Else
                    reader.RaiseError(Res.DeserializeErrorInvalidSectionIdType & sectionType.ToString)

            End Select

        End Sub

        ''' <summary>
        ''' Serializes the identities to the specified <see cref="StreamSectionWriter"/>.
        ''' </summary>
        ''' <param name="writer">The <see cref="StreamSectionWriter"/> to serialize into.</param>
        ''' <param name="models">The models whose identities are serialized; if Nothing, all identities are serialized.</param>
        Friend Sub Serialize(writer As StreamSectionWriter, models As ModelCollection)

            Dim items As List(Of IdentityBase)

            ' first, we'll make a list of the identities to serialize
            Dim identity As IdentityBase

            items = New List(Of IdentityBase)

            ' An identity is written if at least one of the given models uses it. The order
            ' follows the collection's own enumeration.
            If models IsNot Nothing Then

                ' only the identities used by any of the models
                For Each identity In _e
                    For Each modelItem In models
                        If modelItem.Identities.Contains(identity.GetInternalKey) Then
                            items.Add(identity)
                            ' Stops at the first matching model so an identity is listed only
                            ' once.
                            Exit For
                        End If
                    Next
                Next

            Else

                For Each identity In _e
                    items.Add(identity)
                Next

            End If

            Dim writer2 As StreamSectionWriter

            ' The count comes before the records because Deserialize reads it to know how many
            ' records follow.
            writer.WriteInt32(items.Count)

            For Each identity In items

                If TypeOf (identity) Is SemanticIdentity Then
                    ' After the base data come the source key and the definition reference.
                    ' Deserialize reads them in that order and maps the source key through
                    ' sourceMap.
                    Dim o As SemanticIdentity = identity

                    ' create writer
                    writer2 = New StreamSectionWriter(13, writer)

                    ' write the generic identity data
                    WriteBaseData(identity, writer2)

                    ' write the source and the definition reference
                    writer2.WriteInt32(o.Source.Key.Value)
                    writer2.WriteString(o.GetDefinitionReference)

                    ' close stream section
                    writer2.Close()

                ElseIf TypeOf (identity) Is NamedIdentity Then

                    ' create writer
                    writer2 = New StreamSectionWriter(15, writer)

                    ' write the generic identity data
                    WriteBaseData(identity, writer2)

                    ' close stream section
                    writer2.Close()

                End If
            Next
        End Sub

        Private Sub WriteBaseData(identity As IdentityBase, writer As StreamSectionWriter)

            Dim metadataWriter As StreamSectionWriter

            ' write the key (internalKey)
            writer.WriteInt32(identity.Key.Value)

            ' write stream key
            writer.WriteNameString(identity.SourceKey)

            ' write name 
            writer.WriteString(identity.Name)

            ' write description 
            writer.WriteString(identity.Description)

            ' write metadata stream section
            metadataWriter = New StreamSectionWriter(3, writer)
            identity.Metadata.Serialize(metadataWriter, True)
            metadataWriter.Close()

        End Sub

#End Region

#Region " Management methods"

        ''' <summary>
        ''' Registers an identity under both maps. A forcedInternalKeyValue of -1 means "assign the
        ''' next automatic key". Any other value is used as given and raises the shared counter, so
        ''' later automatic keys cannot collide with it. Example: counter 5, forced 9 gives key 9
        ''' and the next automatic key is 10; forced 3 gives key 3 and leaves the counter at 5.
        ''' </summary>
        Private Function Store(identity As IdentityBase, forcedInternalKeyValue As Integer) As IdentityKey

            ' The duplicate check runs before a key is assigned or either map changes, so a
            ' rejected identity leaves the collection untouched. Source keys are compared ignoring
            ' case.
            If _lookup.ContainsKey(identity.SourceKey) Then
                Throw New Exception("")
            End If

            If forcedInternalKeyValue <> -1 Then
                ' assign the forced internal key
                identity.SetInternalKey(forcedInternalKeyValue)

                If forcedInternalKeyValue > g_IdentityKey Then
                    g_IdentityKey = forcedInternalKeyValue
                End If
            Else
                ' increment index
                g_IdentityKey += 1
                ' assign internal key
                identity.SetInternalKey(g_IdentityKey)
            End If

            ' The identity goes into _e first, then its source key goes into _lookup. Every
            ' removal must undo both so the two maps keep the same set of identities.
            _e.Add(identity)
            ' store the identity type
            _lookup.Add(identity.SourceKey, identity.GetInternalKey)

            Return identity.Key

        End Function

#End Region

#Region " Add (typed) "

        ''' <summary>
        ''' Add semantic identity
        ''' </summary>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <param name="description"></param>
        ''' <param name="source"></param>
        ''' <returns></returns>
        Public Function Add(sourceKey As String, name As String, description As String, source As IdentificationSource) As SemanticIdentity
            Return Add(sourceKey, name, description, source, Nothing, -1)
        End Function

        ''' <summary>
        ''' Gets a semantic identity in the collection.
        ''' </summary>
        ''' <param name="sourceKey">The key.</param>
        ''' <param name="name">The name.</param>
        ''' <param name="description">The description.</param>
        ''' <param name="source">The source.</param>
        ''' <returns>The identity.</returns>
        Friend Function Add(sourceKey As String, name As String, description As String, source As IdentificationSource, internalKeyValue As Integer) As SemanticIdentity
            Return Add(sourceKey, name, description, source, Nothing, internalKeyValue)
        End Function

        ''' <summary>
        ''' Adds a semantic identity to the collection with the specified key.
        ''' </summary>
        ''' <param name="sourceKey">The key.</param>
        ''' <param name="name">The name.</param>
        ''' <param name="description">The description.</param>
        ''' <param name="source">The source.</param>
        ''' <param name="definitionReference">The definition reference.</param>
        ''' <returns>The identity.</returns>
        Public Function Add(sourceKey As String, name As String, description As String, source As IdentificationSource, definitionReference As String) As SemanticIdentity
            Return Add(sourceKey, name, description, source, definitionReference, -1)
        End Function

        ''' <summary>
        ''' An existing semantic identity has its name, description and definition reference
        ''' replaced. Its source and internal key stay as they are, and internalKeyValue is ignored.
        ''' If the source key belongs to a different identity type, the result is Nothing.
        ''' </summary>
        Friend Function Add(sourceKey As String, name As String, description As String, source As IdentificationSource, definitionReference As String, internalKeyValue As Integer) As SemanticIdentity
            ' if it doesn't exist, create it and register it at the end of the list
            Dim m As IdentityBase = Nothing

            If TryGetValue(sourceKey, m) Then
                ' if exists, return it
                ' preveri, da se m sklada z zahtevo
                If TypeOf m Is SemanticIdentity Then
                    ' change meanings and definitions of the semantic identity
                    CType(m, SemanticIdentity).SetValues(name, description, definitionReference)

                    Return m
                Else
                    Return Nothing
                End If
            Else

                m = New SemanticIdentity(sourceKey, name, description, source, definitionReference)

                ' With internalKeyValue -1 the next automatic key is assigned.
                Store(m, internalKeyValue)

                Return m

            End If
        End Function

#End Region

#Region " HYBRID "

        ''' <summary>
        ''' Adds a named identity to the collection.
        ''' </summary>
        ''' <param name="sourceKey">The key.</param>
        ''' <param name="name">The name.</param>
        ''' <param name="description">The description.</param>
        ''' <param name="type">The identity type.</param>
        ''' <returns>The identity.</returns>
        Public Function Add(sourceKey As String, name As String, description As String, type As IdentityType) As IdentityBase
            Return CreateNamedIdentity(sourceKey, name, description, type, -1)
        End Function

        ''' <summary>
        ''' Adds a named identity to the collection.
        ''' This identity doesn't have a source. That's possible only for named identities.
        ''' </summary>
        ''' <param name="sourceKey">The key.</param>
        ''' <param name="name">The name.</param>
        ''' <param name="description">The description.</param>
        ''' <returns>The identity.</returns>
        Public Function Add(sourceKey As String, name As String, description As String) As NamedIdentity
            Return CreateNamedIdentity(sourceKey, name, description, IdentityType.Named, -1)
        End Function

        ''' <summary>
        ''' Adds a named identity to the collection.
        ''' This identity doesn't have a source. That's possible only for named identities.
        ''' </summary>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <returns></returns>
        Public Function Add(sourceKey As String, name As String) As NamedIdentity
            Return CreateNamedIdentity(sourceKey, name, String.Empty, IdentityType.Named, -1)
        End Function

        ''' <summary>
        ''' Checks if the named identity exists. If yes, updates and returns that one, if not, creates it and returns it.
        ''' </summary>
        ''' <param name="sourceKey"></param>
        ''' <param name="name"></param>
        ''' <param name="description"></param>
        ''' <param name="type"></param>
        ''' <returns></returns>
        Friend Function CreateNamedIdentity(sourceKey As String, name As String, description As String, type As IdentityType, internalKeyValue As Integer) As IdentityBase

            Dim m As IdentityBase = Nothing

            If TryGetValue(sourceKey, m) Then

                ' An existing identity is only updated when it is a named identity and a named one
                ' was requested. Any other combination returns Nothing.
                If TypeOf (m) Is NamedIdentity And type = IdentityType.Named Then
                    ' change the name and description of the named identity
                    CType(m, NamedIdentity).SetValues(name, description)

                    Return m
                Else
                    Return Nothing
                End If
            Else

                ' A semantic identity needs a source, so it cannot be created here. The overloads
                ' that take an IdentificationSource create it instead.
                Select Case type
                    Case IdentityType.Named
                        m = New NamedIdentity(sourceKey, name, description)
                    Case IdentityType.Semantic
                        Return Nothing
                End Select

            End If

            Store(m, internalKeyValue)

            Return m

        End Function

        ''' <summary>
        ''' Returns Nothing for an unknown source key instead of throwing.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As IdentityBase
            Get
                Dim index As Integer
                If _lookup.TryGetValue(key, index) = False Then Return Nothing

                Return CType(Me(index), IdentityBase)
            End Get
        End Property

#End Region

#Region " By key (collection internal key) "

        Default Friend ReadOnly Property Item(identityKeyValue As Integer) As IdentityBase
            Get
                Return CType(_e(identityKeyValue), IdentityBase)
            End Get
        End Property

#End Region

#Region " By Key "

        Default Public ReadOnly Property Item(key As IdentityKey) As IdentityBase
            Get
                Return CType(Me(key.Value), IdentityBase)
            End Get
        End Property

#End Region

#Region " Contains (by key) "

        Public ReadOnly Property Contains(key As String) As Boolean
            Get
                Return _lookup.ContainsKey(key)
            End Get
        End Property

        Public ReadOnly Property Contains(key As IdentityKey) As Boolean
            Get
                Return Contains(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Checks if it contains the item with given identity key value.
        ''' </summary>
        ''' <param name="identityKeyValue"></param>
        ''' <returns></returns>
        Friend ReadOnly Property Contains(identityKeyValue As Integer) As Boolean
            Get
                Return _e.Contains(identityKeyValue)
            End Get
        End Property

#End Region

#Region " TryGetValue "

        Public Function TryGetValue(key As String, ByRef value As IdentityBase) As Boolean

            Dim cubeIdentityKey As Integer

            If _lookup.TryGetValue(key, cubeIdentityKey) = False Then Return False

            Return TryGetValue(cubeIdentityKey, value)

        End Function

        Public Function TryGetValue(key As IdentityKey, ByRef value As IdentityBase) As Boolean
            Return TryGetValue(key.Value, value)
        End Function

        Friend Function TryGetValue(identityKeyValue As Integer, ByRef value As IdentityBase) As Boolean

            Dim v As IdentityBase = Nothing

            If _e.TryGetValue(identityKeyValue, v) = False Then Return False

            value = v

            Return True

        End Function

#End Region

#Region " ContainsKey "

        ''' <summary>
        ''' On success cubeIdentityKey receives the internal key for the source key.
        ''' </summary>
        Friend Function ContainsKey(sourceKey As String, ByRef cubeIdentityKey As Integer) As Boolean
            Return _lookup.TryGetValue(sourceKey, cubeIdentityKey)
        End Function

#End Region

#Region " Remove (by key) "

        Public Function Remove(key As String) As Boolean

            Dim cubeIdentityKey As Integer

            If _lookup.TryGetValue(key, cubeIdentityKey) = False Then Return False

            Return Remove(New IdentityKey(cubeIdentityKey))

        End Function

        ''' <summary>
        ''' Returns False both when the key is unknown and when any model of the parent cube still
        ''' uses the identity.
        ''' </summary>
        Public Function Remove(key As IdentityKey) As Boolean

            ' an identity used by any of the models can't be removed
            If CanRemove(key.Value) = False Then Return False

            Remove(key.Value)

            Return True

        End Function

#End Region

#Region " Remove "

        ''' <summary>
        ''' No usage check is made here, so callers must have checked CanRemove or must know the
        ''' identity is unused. The identity must exist. The source key is read before the identity
        ''' is disposed, and disposal comes last.
        ''' </summary>
        Friend Sub Remove(identityKeyValue As Integer)
            Dim identity As IdentityBase = Me(identityKeyValue)
            _lookup.Remove(identity.SourceKey)
            _e.Remove(identityKeyValue)
            identity.Dispose()
        End Sub

#End Region

#Region " CanRemove "

        Friend Function CanRemove(identityKeyValue As Integer) As Boolean

            Dim identity As IdentityBase = Nothing
            If _e.TryGetValue(identityKeyValue, identity) = False Then Return False

            ' check if the item is present in any of the cube model collections
            Dim modelItem As Model

            For Each modelItem In CType(_parent.Models, ChainedKeyedCollectionBase(Of ModelKey, Model))
                If modelItem.Identities.Contains(identityKeyValue) = True Then
                    Return False
                End If
            Next

            Return True

        End Function

#End Region

#Region " Get -> key "

        ''' <summary>
        ''' An unknown source key yields a key with Value -1 rather than an exception, so callers
        ''' must test for it.
        ''' </summary>
        Public ReadOnly Property Key(sourceKey As String) As IdentityKey
            Get
                Dim internalKey As Integer

                ' find the cube's internal key by streams key
                If _lookup.TryGetValue(sourceKey, internalKey) = True Then
                    Return New IdentityKey(internalKey)
                Else
                    ' if not found, return a key with -1 value, representing invalid key
                    Return New IdentityKey(-1)
                End If
            End Get
        End Property

#End Region

#Region " Count "

        Public ReadOnly Property Count As Integer
            Get
                Return _e.Count
            End Get
        End Property

#End Region

#Region " GetEnumerator "

        ''' <summary>
        ''' Returns an enumerator that iterates through the collection.
        ''' </summary>
        ''' <returns>An enumerator for the collection.</returns>
        Public Function GetEnumerator() As IEnumerator(Of IdentityBase) Implements IEnumerable(Of IdentityBase).GetEnumerator
            Return _e.GetEnumerator
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

#End Region

#Region " IDisposable "

        ''' <summary>
        ''' Gets a value indicating whether this collection is disposed.
        ''' </summary>
        ''' <value>
        ''' The value indicating whether this collection is disposed.
        ''' </value>
        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes the object.
        ''' </summary>
        Friend Sub Dispose()

            ' Calling Dispose more than once has no further effect.
            If IsDisposed Then Exit Sub

            For Each identity In _e
                identity.Dispose()
            Next

            _e.Clear()
            _lookup.Clear()
            ' After disposal, any lookup by source key fails because _lookup is Nothing.
            _lookup = Nothing

            _parent = Nothing

            _disposed = True

        End Sub

        Private Sub ThrowIfDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(GetType(CubeIdentityCollection).FullName)
            End If
        End Sub

#End Region

    End Class

End Namespace
