' Keeps a cube's classifications, indexed both by an integer key value and by a case-insensitive
' string key, and reads and writes them to a sectioned binary stream. The Add overloads lead into
' AddSemantic or AddNamed. These return the existing entry for a known key, or build a new
' semantic or named classification (plain, system, or under a parent) and register it through
' AddItem. AddItem assigns the key value and keeps the item store and key map in step; Remove and
' Dispose clear those maps together. WriteClassifications writes one tagged section per item
' through WriteInfo, and FillClassifications reads them back with ReadInfo, merging into this
' collection.
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Identification
    Public NotInheritable Class CubeClassificationCollection
        Implements IEnumerable(Of ClassificationBase)


        ''' <summary>
        ''' The key map ignores case, so keys that differ only in letter case name the same
        ''' classification. The system map is filled only by the system branches of AddSemantic and
        ''' AddNamed.
        ''' </summary>
        Friend Sub New(cube As Cube)

            Me.CubeX = cube
            Me.m_Classifications = New ClassificationItemCollection
            Me.m_KeyMap = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Me.m_SystemClassifications = New Dictionary(Of Integer, ClassificationBase)
        End Sub

        ''' <summary>
        ''' Reads a count, then that many tagged entries, and merges them into this collection. An
        ''' entry whose key already exists reuses that item and keeps its metadata; otherwise a new
        ''' item gets a fresh key value. sourceMap translates stored identification source keys into
        ''' key values in this cube's IdentificationSources. The returned map sends each resolved
        ''' stored key value to its value here, so callers can remap references. For example, stored
        ''' 5 becomes 13 when the counter stood at 12.
        ''' </summary>
        Friend Function FillClassifications(a As StreamSectionReader, sourceMap As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

            ' parentKeyMap holds stored child to stored parent key values for newly created
            ' non-system items. existingItems holds the stored key values of entries that matched
            ' items already present.
            Dim parentKeyMap As Dictionary(Of Integer, Integer), existingItems As Dictionary(Of Integer, ClassificationBase)
            Dim count As Integer, i As Integer, child As ClassificationBase, parent As ClassificationBase, item As ClassificationBase, wasAdded As Boolean
            Dim tag As Byte, sourceKey As Integer, source As IdentificationSource, definitionReference As String, metadata As Dictionary(Of String, String), id As Integer


            Dim key As String = Nothing, name As String = Nothing, description As String = Nothing
            Dim keyValue As Integer, parentKeyValue As Integer
            Dim keyValueMap As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

            count = a.ReadInt32()

            parentKeyMap = New Dictionary(Of Integer, Integer)
            existingItems = New Dictionary(Of Integer, ClassificationBase)

            For i = 1 To count

                ' Reset for each entry, so a skipped entry shows up below as item still being
                ' Nothing.
                wasAdded = False
                item = Nothing

                tag = a.ReadByte()

                ' A new dictionary for each entry keeps metadata from one entry out of the next;
                ' ReadInfo fills it.
                metadata = New Dictionary(Of String, String)

                Select Case tag
                    ' Tag 16 is written for non-system semantic classifications, 17 for non-system
                    ' named ones, 18 for semantic systems and 19 for named systems. Each case
                    ' mirrors the matching branch of WriteClassifications.
                    Case 16
                        a.CheckPosition()

                        ReadInfo(a, keyValue, key, name, description, parentKeyValue, metadata)

                        ' The source key and definition reference are read even when the source
                        ' turns out unknown, so the stream stays positioned at the next entry.
                        sourceKey = a.ReadInt32()
                        definitionReference = a.ReadString()

                        ' An unknown source key skips the entry. It is neither added nor placed in
                        ' keyValueMap, and the warning below is reported.
                        If sourceMap.ContainsKey(sourceKey) = True Then
                            id = sourceMap(sourceKey)
                            source = Me.CubeX.IdentificationSources.ItemByKeyValue(id)

                            If Me.Contains(key) = True Then
                                item = Me(key)
                                existingItems.Add(keyValue, item)
                            Else
                                ' -1 marks a root. Parent links wait until every entry is read,
                                ' because a parent may appear later in the stream than its child.
                                If parentKeyValue <> -1 Then
                                    parentKeyMap.Add(keyValue, parentKeyValue)
                                End If
                                ' False creates a non-system item; its parent is attached after
                                ' the loop, not here.
                                item = Me.Add(key, name, description, source, definitionReference, False)
                                wasAdded = True
                            End If

                            ' Reused items are mapped too, so a child whose stored parent key
                            ' points at a reused item still resolves. Dictionary.Add throws if the
                            ' stream repeats a stored key value.
                            keyValueMap.Add(keyValue, item.KeyValue())
                        End If


                    Case 17
                        a.CheckPosition()

                        ReadInfo(a, keyValue, key, name, description, parentKeyValue, metadata)

                        If Me.Contains(key) = True Then
                            item = Me(key)
                            existingItems.Add(keyValue, item)
                        Else
                            If parentKeyValue <> -1 Then
                                parentKeyMap.Add(keyValue, parentKeyValue)
                            End If
                            item = Me.Add(key, name, description, False)
                            wasAdded = True
                        End If

                        keyValueMap.Add(keyValue, item.KeyValue())

                    Case 18
                        a.CheckPosition()

                        ReadInfo(a, keyValue, key, name, description, parentKeyValue, metadata)

                        sourceKey = a.ReadInt32()
                        definitionReference = a.ReadString()

                        If sourceMap.ContainsKey(sourceKey) = True Then
                            id = sourceMap(sourceKey)
                            source = Me.CubeX.IdentificationSources.ItemByKeyValue(id)

                            If Me.Contains(key) = True Then
                                item = Me(key)
                                existingItems.Add(keyValue, item)
                            Else
                                ' System entries read the stored parent value but record no parent
                                ' link, unlike tags 16 and 17.
                                item = Me.Add(key, name, description, source, definitionReference, True)
                                wasAdded = True
                            End If

                            keyValueMap.Add(keyValue, item.KeyValue())
                        End If

                    Case 19
                        a.CheckPosition()

                        ReadInfo(a, keyValue, key, name, description, parentKeyValue, metadata)

                        If Me.Contains(key) = True Then
                            item = Me(key)
                            existingItems.Add(keyValue, item)
                        Else
                            item = Me.Add(key, name, description, True)
                            wasAdded = True
                        End If

                        keyValueMap.Add(keyValue, item.KeyValue())

                    Case Else
                        ' Any other tag stops the read through the reader's error path, since no
                        ' layout is known for such an entry.
                        a.ThrowError((My.Resources.InvalidClassificationTagReceived & tag.ToString()))

                End Select

                ' item is Nothing here only when a semantic entry's source key was not in
                ' sourceMap.
                If item Is Nothing Then
                    Application.ReportWarning(My.Resources.InvalidParentWasGiven)
                Else
                    ' Metadata is applied only to items created in this call; a reused item keeps
                    ' its current metadata.
                    If wasAdded = True Then
                        For Each metadataItem As KeyValuePair(Of String, String) In metadata
                            item.Metadata.SetItem(metadataItem.Key, metadataItem.Value)
                        Next
                    End If
                End If
            Next

            ' Runs after every entry is registered, so both ends of each link already have a key
            ' value in keyValueMap.
            For Each parentEntry As KeyValuePair(Of Integer, Integer) In parentKeyMap
                keyValue = parentEntry.Key
                parentKeyValue = parentEntry.Value

                ' Stored key values go through keyValueMap because new items received fresh key
                ' values when created.
                child = Me.ItemByKeyValue(keyValueMap(keyValue))
                If existingItems.ContainsKey(parentKeyValue) = True Then
                    parent = existingItems(parentKeyValue)
                Else
                    parent = Me.ItemByKeyValue(keyValueMap(parentKeyValue))
                End If

                child.SetParent(parent)
            Next

            Return keyValueMap
        End Function

        ''' <summary>
        ''' Writes the item count, then one section per item. Each section's tag records both the
        ''' item's kind and whether it is a system classification.
        ''' </summary>
        Friend Sub WriteClassifications(a As StreamSectionWriter, ByVal b As Belritro.simplebim.Developer.Core.DataCube.DataModel.ModelCollection)

            Dim owner As SemanticClassification, ownerSource As IdentificationSourceKey
            Dim includedItems As Dictionary(Of Integer, ClassificationBase)
            Dim writer As StreamSectionWriter
            Dim item As ClassificationBase

            includedItems = New Dictionary(Of Integer, ClassificationBase)

            If b IsNot Nothing Then
                For Each classification As ClassificationBase In Me.m_Classifications
                    includedItems.Add(classification.KeyValue(), classification)
                Next
            Else
                For Each classification As ClassificationBase In Me.m_Classifications
                    includedItems.Add(classification.KeyValue(), classification)
                Next
            End If

            ' FillClassifications reads exactly this many entries, so the count must match the
            ' sections that follow.
            a.WriteInt32(includedItems.Count)

            For Each includedItem As KeyValuePair(Of Integer, ClassificationBase) In includedItems
                item = includedItem.Value

                ' Select Case True takes the first matching case, and the system types derive from
                ' the plain ones. The system checks must therefore come first, or systems would be
                ' written with the non-system tags 16 and 17.
                Select Case True
                    Case TypeOf item Is SemanticClassificationSystem

                        owner = DirectCast(item, SemanticClassification)
                        writer = New StreamSectionWriter(18, a)

                        Me.WriteInfo(item, writer)
                        ' The identification source is written by its key value; the reader
                        ' resolves it through the sourceMap it is given.
                        writer.WriteInt32(owner.Source.Key.Value)
                        writer.WriteString(owner.GetDefinitionReference())
                        ' Each section is closed before the next is opened, which keeps entries
                        ' sequential in the enclosing stream.
                        writer.Close()

                    Case TypeOf item Is NamedClassificationSystem

                        writer = New StreamSectionWriter(19, a)

                        Me.WriteInfo(item, writer)
                        writer.Close()

                    Case TypeOf item Is SemanticClassification

                        owner = DirectCast(item, SemanticClassification)
                        writer = New StreamSectionWriter(16, a)

                        Me.WriteInfo(item, writer)
                        ownerSource = owner.Source.Key
                        writer.WriteInt32(ownerSource.Value)
                        writer.WriteString(owner.GetDefinitionReference())
                        writer.Close()

                    Case TypeOf item Is NamedClassification

                        writer = New StreamSectionWriter(17, a)

                        Me.WriteInfo(item, writer)
                        writer.Close()
                End Select
            Next
        End Sub

        Private Sub AddParents(a As ClassificationBase, includedItems As Dictionary(Of Integer, ClassificationBase))

            If a.HasParent Then
                Dim parent As ClassificationBase = a.Parent

                If Not includedItems.ContainsKey(parent.KeyValue()) Then
                    includedItems.Add(parent.KeyValue(), parent)
                    AddParents(parent, includedItems)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the fields in the exact order ReadInfo reads them: key value, string key, name,
        ''' description, parent key value, then a metadata subsection tagged 3. Changing only one
        ''' side breaks loading.
        ''' </summary>
        Private Sub WriteInfo(a As ClassificationBase, b As StreamSectionWriter)

            Dim metadataSection As StreamSectionWriter

            b.WriteInt32(a.Key.Value)
            b.WriteKey(a.SourceKey)
            b.WriteString(a.Name)
            b.WriteString(a.Description)

            ' Roots are written as -1, which FillClassifications reads as having no parent.
            If a.HasParent = True Then
                b.WriteInt32(a.Parent.Key.Value)
            Else
                b.WriteInt32(-1)
            End If

            metadataSection = New StreamSectionWriter(3, b)
            ' Metadata goes in its own nested section, so ReadInfo can check tag 3 before reading
            ' the pairs.
            a.Metadata.WriteTo(metadataSection, True)
            metadataSection.Close()
        End Sub

        ''' <summary>
        ''' Returns the fields through ByRef parameters and adds pairs to the caller's metadata
        ''' dictionary. The caller passes a fresh dictionary for each entry.
        ''' </summary>
        Private Sub ReadInfo(a As StreamSectionReader, ByRef keyValue As Integer, ByRef key As String, ByRef name As String, ByRef description As String,
            ByRef parentKeyValue As Integer, metadata As Dictionary(Of String, String))

            Dim tag As Byte, metadataKey As String, metadataValue As String, i As Integer

            keyValue = a.ReadInt32()
            key = a.ReadKey()
            name = a.ReadString()
            description = a.ReadString()
            parentKeyValue = a.ReadInt32()

            ' The byte after the parent key value must be 3, the metadata tag; any other value
            ' stops the read.
            tag = a.ReadByte()

            If tag = 3 Then

                a.CheckPosition()

                ' The pair count is read once as the loop bound, so a count of zero reads no
                ' pairs. Duplicate metadata keys within one entry make Dictionary.Add throw.
                For i = 1 To a.ReadInt32()

                    metadataKey = a.ReadString()
                    metadataValue = a.ReadString()

                    metadata.Add(metadataKey, metadataValue)
                Next
            Else
                a.ThrowError(My.Resources.ErrorInvalidClassificationMetadataTagKey & tag.ToString())
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Me.m_Classifications.Count
            End Get
        End Property

        ''' <summary>
        ''' Looks up the key value case-insensitively through m_KeyMap and returns Nothing for an
        ''' unknown key instead of throwing.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As ClassificationBase

            Get
                Dim classificationKeyValue As Integer

                If Me.m_KeyMap.TryGetValue(key, classificationKeyValue) = False Then
                    Return Nothing
                Else
                    Return Me.ItemByKeyValue(classificationKeyValue)
                End If
            End Get
        End Property

        Default Public ReadOnly Property Item(key As ClassificationKey) As ClassificationBase

            Get
                Return Me.ItemByKeyValue(key.Value)
            End Get
        End Property

        Friend ReadOnly Property ItemByKeyValue(classificationKeyValue As Integer) As ClassificationBase

            Get
                Return Me.m_Classifications.Item(classificationKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' The public Add overloads pass -1 as the key value, so AddItem draws the next value from
        ''' the shared counter.
        ''' </summary>
        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, system As Boolean) As SemanticClassification

            Return Me.AddSemantic(key, name, description, source, String.Empty, system, -1)
        End Function

        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, definitionReference As String,
            system As Boolean) As SemanticClassification

            Return Me.AddSemantic(key, name, description, source, definitionReference, system, -1)
        End Function

        ''' <summary>
        ''' Overloads that take a parent always create non-system items; only the Boolean overloads
        ''' can create systems.
        ''' </summary>
        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, parent As ClassificationBase) As SemanticClassification

            Return Me.Add(key, name, description, source, String.Empty, parent)
        End Function

        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, definitionReference As String,
            parent As ClassificationBase) As SemanticClassification

            Return Me.AddSemantic(key, name, description, source, definitionReference, parent, -1)
        End Function

        Public Function Add(key As String, name As String, description As String, system As Boolean) As NamedClassification

            Return Me.AddNamed(key, name, description, system, -1)
        End Function

        Public Function Add(key As String, name As String, description As String, parent As ClassificationBase) As NamedClassification

            Return Me.AddNamed(key, name, description, parent, -1)
        End Function

        Friend Function AddSemantic(key As String, name As String, description As String, source As IdentificationSource, system As Boolean, sourceKeyValue As Integer) As SemanticClassification

            Return Me.AddSemantic(key, name, description, source, String.Empty, system, sourceKeyValue)
        End Function

        Friend Function AddSemantic(key As String, name As String, description As String, source As IdentificationSource, parent As ClassificationBase, sourceKeyValue As Integer) As SemanticClassification

            Return Me.AddSemantic(key, name, description, source, String.Empty, parent, sourceKeyValue)
        End Function

        ''' <summary>
        ''' An existing key returns the stored item, and the DirectCast throws InvalidCastException
        ''' if that item is not semantic. A new item is built with its parent, registered, and then
        ''' linked through SetParent.
        ''' </summary>
        Friend Function AddSemantic(key As String, name As String, description As String, source As IdentificationSource, definitionReference As String,
            parent As ClassificationBase, sourceKeyValue As Integer) As SemanticClassification

            If Me.Contains(key) = True Then
                Return DirectCast(Me(key), SemanticClassification)

            Else
                Dim classification As ClassificationBase

                classification = New SemanticClassification(key, name, description, source, definitionReference, parent, CubeX)
                Me.AddItem(classification, sourceKeyValue)

                classification.SetParent(parent)

                Return DirectCast(classification, SemanticClassification)
            End If
        End Function

        ''' <summary>
        ''' Same pattern for named items. The system branch also records the item in
        ''' m_SystemClassifications under its key value.
        ''' </summary>
        Friend Function AddNamed(key As String, name As String, description As String, system As Boolean, sourceKeyValue As Integer) As NamedClassification

            Dim classification As NamedClassification

            If Me.Contains(key) = True Then
                Return DirectCast(Me(key), NamedClassification)
            End If

            If system = True Then
                classification = New NamedClassificationSystem(key, name, description, CubeX)
            Else
                classification = New NamedClassification(key, name, description, CubeX)
            End If

            Me.AddItem(classification, sourceKeyValue)

            ' This runs after AddItem, because only then does the item hold its assigned key
            ' value.
            If system = True Then
                Me.m_SystemClassifications.Add(classification.KeyValue(), classification)
            End If

            Return classification
        End Function

        Friend Function AddNamed(key As String, name As String, description As String, parent As ClassificationBase, sourceKeyValue As Integer) As NamedClassification

            Dim classification As NamedClassification

            If Me.Contains(key) = True Then
                Return DirectCast(Me(key), NamedClassification)
            Else
                classification = New NamedClassification(key, name, description, parent, CubeX)

                Me.AddItem(classification, sourceKeyValue)
                classification.SetParent(parent)

                Return classification
            End If
        End Function

        Private Function AddSemantic(key As String, name As String, description As String, source As IdentificationSource,
            definitionReference As String, system As Boolean, sourceKeyValue As Integer) As SemanticClassification

            Dim classification As SemanticClassification

            If Me.Contains(key) = True Then
                Return DirectCast(Me(key), SemanticClassification)
            End If

            If system = True Then
                classification = New SemanticClassificationSystem(key, name, description, source, definitionReference, CubeX)
            Else
                classification = New SemanticClassification(key, name, description, source, definitionReference, CubeX)
            End If

            Me.AddItem(classification, sourceKeyValue)

            If system = True Then
                Me.m_SystemClassifications.Add(classification.KeyValue(), classification)
            End If

            Return classification
        End Function

        ''' <summary>
        ''' Registers an item under its string key and its key value. It returns the item's key, or
        ''' key -1 without registering when the string key is already present. A b other than -1 is
        ''' used as given and raises the counter when larger. With the counter at 7, b = 10 sets it
        ''' to 10 and the next automatic value is 11; b = 4 then leaves it at 10.
        ''' </summary>
        Private Function AddItem(a As ClassificationBase, b As Integer) As ClassificationKey

            If Me.m_KeyMap.ContainsKey(a.SourceKey) = True Then
                Return New ClassificationKey(-1)
            End If

            If b <> -1 Then
                a.SetKeyValue(b)

                If b > m_LastKeyValue Then
                    m_LastKeyValue = b
                End If
            Else
                ' m_LastKeyValue is Shared, so automatic key values are unique across all
                ' instances in the process, not per cube.
                m_LastKeyValue = m_LastKeyValue + 1
                a.SetKeyValue(m_LastKeyValue)
            End If

            Me.m_Classifications.Add(a)
            ' Both maps are updated together, and Remove undoes both, keeping string keys and key
            ' values paired one to one.
            Me.m_KeyMap.Add(a.SourceKey, a.KeyValue())

            Return a.Key
        End Function

        ''' <summary>
        ''' Case-insensitive like m_KeyMap's comparer, so "Wall" and "WALL" count as the same key.
        ''' </summary>
        Public ReadOnly Property Contains(key As String) As Boolean
            Get
                Return Me.m_KeyMap.ContainsKey(key)
            End Get
        End Property

        Public ReadOnly Property Contains(key As ClassificationKey) As Boolean
            Get
                Return Me.ContainsKeyValue(key.Value)
            End Get
        End Property

        Friend ReadOnly Property ContainsKeyValue(classificationKeyValue As Integer) As Boolean
            Get
                Return Me.m_Classifications.Contains(classificationKeyValue)
            End Get
        End Property

        ''' <summary>
        ''' Returns False for an unknown string key; otherwise it defers to the item store by key
        ''' value.
        ''' </summary>
        Public Function TryGetValue(key As String, ByRef item As ClassificationBase) As Boolean

            Dim classificationKeyValue As Integer

            If Me.m_KeyMap.TryGetValue(key, classificationKeyValue) = False Then
                Return False
            Else
                Return Me.TryGetByKeyValue(classificationKeyValue, item)
            End If
        End Function

        Public Function TryGetValue(key As ClassificationKey, ByRef item As ClassificationBase) As Boolean

            Return Me.TryGetByKeyValue(key.Value, item)
        End Function

        Friend Function TryGetByKeyValue(a As Integer, ByRef b As ClassificationBase) As Boolean

            Return Me.m_Classifications.TryGetValue(a, b)
        End Function

        Friend Function TryGetKeyValue(a As String, ByRef b As Integer) As Boolean

            Return Me.m_KeyMap.TryGetValue(a, b)
        End Function

        ''' <summary>
        ''' Takes a key value and ignores unknown ones. The item is fetched first because its string
        ''' key is needed to clear m_KeyMap.
        ''' </summary>
        Friend Sub Remove(a As Integer)

            Dim item As ClassificationBase = Nothing

            If Me.TryGetByKeyValue(a, item) = True Then

                Me.m_Classifications.Remove(a)
                Me.m_KeyMap.Remove(item.SourceKey)
                Me.m_SystemClassifications.Remove(a)
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ClassificationBase) Implements IEnumerable(Of ClassificationBase).GetEnumerator
            Return Me.m_Classifications.GetEnumerator()
        End Function

        ''' <summary>
        ''' The non-generic enumerator reuses the generic one.
        ''' </summary>
        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.m_IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' A second call returns at once. Items are disposed before the store is cleared.
        ''' Afterwards the key map and system map are Nothing, so lookups by string key no longer
        ''' work.
        ''' </summary>
        Friend Sub Dispose()

            If Me.IsDisposed = True Then
                Return
            End If

            For Each item As ClassificationBase In Me.m_Classifications
                item.Dispose()
            Next

            Me.m_Classifications.Clear()

            Me.m_KeyMap.Clear()
            Me.m_KeyMap = Nothing

            Me.m_SystemClassifications.Clear()
            Me.m_SystemClassifications = Nothing

            Me.CubeX = Nothing
            Me.m_IsDisposed = True
        End Sub

        Private Sub CheckDisposed()

            If Me.IsDisposed = True Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

        ''' <summary>
        ''' The item store, keyed by key value; enumeration reads it directly.
        ''' </summary>
        Private m_Classifications As ClassificationItemCollection

        ''' <summary>
        ''' Maps each string key, ignoring case, to the key value of its item.
        ''' </summary>
        Private m_KeyMap As Dictionary(Of String, Integer)
        Private CubeX As Cube
        ''' <summary>
        ''' Shared counter behind automatic key values; explicit key values above it raise it.
        ''' </summary>
        Private Shared m_LastKeyValue As Integer
        ''' <summary>
        ''' System classifications, keyed by their key value.
        ''' </summary>
        Private m_SystemClassifications As Dictionary(Of Integer, ClassificationBase)
        Private m_IsDisposed As Boolean
    End Class
End Namespace
