' Keeps a cube's classifications indexed two ways: by an integer key value held in an internal
' collection, and by a case-insensitive string key that maps to that integer. The Add overloads
' create semantic classifications (bound to an identification source) or named ones, as system
' variants or as children. All of them go through CreateComposite, which assigns the integer key
' from a counter shared by every instance. Write emits a count followed by one tagged section per
' item, and ReadClassifications consumes the same layout, reusing classifications whose string key
' already exists and returning a map from the stream's key values to the in-memory ones. Parents
' are linked only after every record has been read, so a parent may follow its child in the
' stream.
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.Metadata
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace Identification

    ''' <summary>
    ''' Library of classifications through which model elements can be identified
    ''' </summary>
    Public NotInheritable Class CubeClassificationCollection
        Implements IEnumerable(Of ClassificationBase)

        'To make it faster to get an item by index
        Private _items As Global.Internals.ClassificationCollection

        'To make it faster to get an item by key
        Private _keyArray As Dictionary(Of String, Integer)

        ''' <summary>
        ''' The owning cube; the read code resolves identification sources through it, and every new
        ''' classification is constructed with it.
        ''' </summary>
        Private _cube As Cube

#Region " Identification "

        ''' <summary>
        ''' Last integer key handed out. It is Shared, so keys advance across every collection in
        ''' the process rather than per cube. CreateComposite increments it for appends and raises
        ''' it to any larger explicit insertion index.
        ''' </summary>
        Private Shared s_classificationKeyValue As Integer

        ' system classifications by their key value
        Private _nullKeyArray As Dictionary(Of Integer, ClassificationBase)

#End Region

        ''' <summary>
        ''' Set only at the end of Dispose, so a second Dispose call does nothing.
        ''' </summary>
        Private _isDisposed As Boolean

#Region " Constructor "

        Friend Sub New(cube As Cube)

            _cube = cube

            _items = New Global.Internals.ClassificationCollection

            ' Uses an ordinal ignore-case comparer, so "Wall" and "WALL" are one key: Contains,
            ' Item and every Add overload treat them as the same classification.
            _keyArray = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

            ' Holds only system classifications, keyed by their integer key value; Remove drops
            ' entries from it alongside the other two indexes.
            _nullKeyArray = New Dictionary(Of Integer, ClassificationBase)

        End Sub

        ''' <summary>Reads the classifications of a cube stream (Cube's stream constructor); the cube keeps the map of their stream keys.</summary>
        Friend Sub New(cube As Cube, reader As StreamSectionReader)
            Me.New(cube)
            ' The cube may hold no schema map; an empty one is passed instead. That works only
            ' while no record names a schema, because a schema id missing from the map throws
            ' KeyNotFoundException. The returned stream-key map is kept on the cube for
            ' translating later references.
            cube._streamClassifications = ReadClassifications(reader, cube._streamIdentificationSources,
                                                              If(cube._streamIdentificationSchemas, New Dictionary(Of Integer, Integer)))
        End Sub

        Friend Sub New(cube As Cube, reader As StreamSectionReader, streamVersion As String)
            ' Delegates to the two-argument stream constructor, so every stream version is read
            ' with the schema-aware record layout.
            Me.New(cube, reader)
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property Count As Integer
            Get
                ' Counts the integer-indexed collection, which Add, Remove and Dispose keep in
                ' step with the string index.
                Return _items.Count
            End Get
        End Property

        'Gets a classification by its key contained in a string
        Default Public ReadOnly Property Item(key As String) As ClassificationBase
            Get
                Dim result As ClassificationBase
                Dim index As Integer

                ' Two-step lookup: the string is translated to the integer key through _keyArray,
                ' then fetched from _items. An unknown key yields Nothing instead of throwing,
                ' while a Nothing key throws ArgumentNullException from the dictionary.
                If _keyArray.TryGetValue(key, index) Then
                    result = Me.Item(index)
                Else
                    result = Nothing
                End If

                Return result
            End Get
        End Property

        'Gets a classification by its key
        Default Public ReadOnly Property Item(key As ClassificationKey) As ClassificationBase
            Get
                ' key.Value binds to the Friend Integer overload, so this lookup skips the string
                ' index entirely.
                Return Me.Item(key.Value)
            End Get
        End Property

#Region " Identification "

        'Gets a classification by its key
        Default Friend ReadOnly Property Item(classificationKeyValue As Integer) As ClassificationBase
            Get
                Return Me._items.Item(classificationKeyValue)
            End Get
        End Property

#End Region

#End Region

#Region " Methods "

        ''' <summary>
        ''' Reads the section that Write produces: an Int32 count, then per record a section id, the
        ''' shared properties and, for semantic records, a source id and a definition reference.
        ''' sourceKeys translates stream source ids into in-memory source keys, and schemas does the
        ''' same for schema ids. Returns a map from each kept record's stream key value to its
        ''' in-memory key value.
        ''' </summary>
        Friend Function ReadClassifications(ByVal sr As StreamSectionReader, sourceKeys As Dictionary(Of Integer, Integer), schemas As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

            Dim classificationKeys As Dictionary(Of Integer, Integer)

            Dim classificationIndex As Integer
            Dim classificationKeyValue As Integer

            Dim classificationKey As String = Nothing

            Dim classificationName As String = Nothing
            Dim classificationDescription As String = Nothing

            classificationKeys = New Dictionary(Of Integer, Integer)

            Dim numberOfClassifications = sr.ReadInt32() ' For Each classification

            Dim classificationParentKeyValue As Integer
            Dim classificationSchemaKeyValue As Integer

            Dim clSectionId As Byte

            Dim mdTempDictionary As Dictionary(Of String, String)

            ' ClassificationID,ParentIndex
            Dim expectedParents As New Dictionary(Of Integer, Integer)

            ' deserialized classifications ID, Classification
            Dim compositeAllreadyExists As New Dictionary(Of Integer, ClassificationBase)

            ' Runs exactly count times; a count of zero or less reads nothing more and returns an
            ' empty map.
            For classificationIndex = 1 To numberOfClassifications ' For Each classification

                Dim isNewComposite = False
                Dim selectedClassification As ClassificationBase = Nothing

                ' The section ids match Write: 16 is semantic, 17 named, 18 semantic system, 19
                ' named system.
                clSectionId = sr.ReadByte()

                ' A fresh buffer per record keeps metadata pairs of one record from leaking into
                ' the next.
                mdTempDictionary = New Dictionary(Of String, String)

                Select Case clSectionId

                    Case 16

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, classificationSchemaKeyValue, mdTempDictionary)

                        ' convert sourceID to sourceKey
                        Dim sourceKeyReaded = sr.ReadInt32()
                        Dim definitionReference As String = sr.ReadString()

                        ' A source id missing from sourceKeys still lets the record be consumed
                        ' fully from the stream, but nothing is added. selectedClassification
                        ' stays Nothing, so the warning below is reported.
                        If sourceKeys.ContainsKey(sourceKeyReaded) Then

                            Dim sourceKeyValue = sourceKeys.Item(sourceKeyReaded)

                            Dim source As IdentificationSource = Me._cube.IdentificationSources.Item(sourceKeyValue)

                            ' Matches by string key, ignoring case. An existing classification is
                            ' reused unchanged: the stream's name, description, schema, parent and
                            ' metadata for it are ignored.
                            If Me.Contains(classificationKey) Then

                                ' serialized classification already exists
                                selectedClassification = Me.Item(classificationKey)
                                ' Dictionary.Add throws ArgumentException if two records in the
                                ' stream share a key value.
                                compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                            Else

                                ' The parent link is deferred to after the loop because the
                                ' parent's record may come later in the stream; -1 means no
                                ' parent.
                                If classificationParentKeyValue <> -1 Then
                                    expectedParents.Add(classificationKeyValue, classificationParentKeyValue)
                                End If

                                ' The final False selects a non-system SemanticClassification,
                                ' appended with the next counter key.
                                selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, source, definitionReference, False)

                                ' assign the schema
                                If classificationSchemaKeyValue <> -1 Then
                                    ' Translates the stream schema id. An id missing from schemas
                                    ' throws KeyNotFoundException and aborts the whole read.
                                    Dim schemaIndex As Integer = schemas.Item(classificationSchemaKeyValue)
                                    selectedClassification.SetSchemaKey(schemaIndex)
                                End If

                                ' Only newly created classifications receive the stream's metadata
                                ' below.
                                isNewComposite = True

                            End If

                            ' add to classifications readed collection
                            classificationKeys.Add(classificationKeyValue, selectedClassification.GetKey)
                        End If

                    ' Named records carry no source fields, so nothing more is read after the
                    ' shared properties.
                    Case 17

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, classificationSchemaKeyValue, mdTempDictionary)

                        If Me.Contains(classificationKey) Then

                            ' serialized classification already exists
                            selectedClassification = Me.Item(classificationKey)
                            compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                        Else

                            If classificationParentKeyValue <> -1 Then
                                expectedParents.Add(classificationKeyValue, classificationParentKeyValue)
                            End If

                            ' The Boolean fourth argument selects the named-classification Add
                            ' overload.
                            selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, False)

                            ' assign the schema
                            If classificationSchemaKeyValue <> -1 Then
                                Dim schemaIndex As Integer = schemas.Item(classificationSchemaKeyValue)
                                selectedClassification.SetSchemaKey(schemaIndex)
                            End If

                            isNewComposite = True

                        End If

                        ' add to classifications readed collection
                        classificationKeys.Add(classificationKeyValue, selectedClassification.GetKey)

                    ' For system records the parent field is read but never recorded, so this read
                    ' gives system classifications no parent.
                    Case 18

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, classificationSchemaKeyValue, mdTempDictionary)

                        ' convert sourceID to sourceKey
                        Dim sourceKeyReaded = sr.ReadInt32()
                        Dim definitionReference As String = sr.ReadString()

                        If sourceKeys.ContainsKey(sourceKeyReaded) Then

                            Dim sourceKeyValue = sourceKeys.Item(sourceKeyReaded)

                            Dim source As IdentificationSource = Me._cube.IdentificationSources.Item(sourceKeyValue)

                            If Me.Contains(classificationKey) Then

                                ' serialized classification already exists
                                selectedClassification = Me.Item(classificationKey)
                                compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                            Else

                                ' True creates a SemanticClassificationSystem and registers it in
                                ' _nullKeyArray.
                                selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, source, definitionReference, True)

                                ' assign the schema
                                If classificationSchemaKeyValue <> -1 Then
                                    Dim schemaIndex As Integer = schemas.Item(classificationSchemaKeyValue)
                                    selectedClassification.SetSchemaKey(schemaIndex)
                                End If

                                isNewComposite = True

                            End If

                            ' add to classifications readed collection
                            classificationKeys.Add(classificationKeyValue, selectedClassification.GetKey)
                        End If

                    Case 19

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, classificationSchemaKeyValue, mdTempDictionary)

                        If Me.Contains(classificationKey) Then

                            ' serialized classification already exists
                            selectedClassification = Me.Item(classificationKey)
                            compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                        Else

                            ' Creates a NamedClassificationSystem, which is also registered in
                            ' _nullKeyArray.
                            selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, True)

                            ' assign the schema
                            If classificationSchemaKeyValue <> -1 Then
                                Dim schemaIndex As Integer = schemas.Item(classificationSchemaKeyValue)
                                selectedClassification.SetSchemaKey(schemaIndex)
                            End If

                            isNewComposite = True

                        End If

                        ' add to classifications readed collection
                        classificationKeys.Add(classificationKeyValue, selectedClassification.GetKey)

                    Case Else

                        ' The reader receives a message naming the unexpected id. No
                        ' classification is created for this record, so the warning below follows.
                        sr.SkipMisinterpretedStreamId("CubeClassificationCollection::ReadClassifications: Found unexpected section id: " & clSectionId.ToString)

                End Select

                ' add metadata from collection to classification
                If selectedClassification Is Nothing Then
                    ' Reached for records skipped because of an unknown source or section id;
                    ' reading continues with the next record.
                    Application.ReportWarning("CubeClassificationCollection::ReadClassifications: structured informational object is null.")
                ElseIf isNewComposite Then
                    ' existing classifications will retain their old metadata key-value pairs
                    For Each ent As KeyValuePair(Of String, String) In mdTempDictionary
                        ' Metadata is copied pair by pair onto the new classification's own
                        ' metadata.
                        selectedClassification.Metadata.SetItem(ent.Key, ent.Value)
                    Next
                End If

            Next ' For Each classification

            ' assign parents
            For Each par As KeyValuePair(Of Integer, Integer) In expectedParents
                Dim parentKeyValue As Integer = par.Value
                ' Example: a child with stream key 5 names parent 2, and the parent's record comes
                ' later. If classificationKeys maps 5 to 41 and 2 to 42, the child is Item(41) and
                ' the parent Item(42). A parent id with no kept record throws
                ' KeyNotFoundException.
                Dim cl As ClassificationBase = Me.Item(classificationKeys.Item(par.Key))
                Dim parentCl As ClassificationBase

                ' Pre-existing parents are also present in classificationKeys, so both branches
                ' reach the same object.
                If compositeAllreadyExists.ContainsKey(parentKeyValue) Then
                    parentCl = compositeAllreadyExists.Item(parentKeyValue)
                Else
                    parentCl = Me.Item(classificationKeys.Item(parentKeyValue))
                End If

                cl.SetParent(parentCl)
            Next

            ' return classification Index relations
            Return classificationKeys
        End Function

        ''' <summary>
        ''' The field order mirrors WriteClassification: Int32 key value, key string, name,
        ''' description, Int32 parent (-1 for none), Int32 schema, then a metadata section with id
        ''' 3. Results come back through the ByRef parameters, overwriting the caller's loop
        ''' variables. Any change to the order must be made here and in the writer together.
        ''' </summary>
        Private Sub ReadClassificationProperties(ByVal sr As StreamSectionReader, ByRef classificationKeyValue As Integer, ByRef classificationKey As String, ByRef classificationName As String, ByRef classificationDescription As String, ByRef parentKeyValue As Integer, ByRef schemaKeyValue As Integer, tempDictionary As Dictionary(Of String, String))

            classificationKeyValue = sr.ReadInt32()
            classificationKey = sr.ReadString()
            classificationName = sr.ReadString()
            classificationDescription = sr.ReadString()

            parentKeyValue = sr.ReadInt32()
            schemaKeyValue = sr.ReadInt32()

            ' metadata
            Dim sectionId As Byte = sr.ReadByte()

            Select Case sectionId

                Case 3
                    ' ok. Continue reading
                    sr.SkipCommentBlock()
                    ' A zero or negative count reads no pairs. Pairs are added with
                    ' Dictionary.Add, so a repeated metadata name throws ArgumentException.
                    Dim metadataCount = sr.ReadInt32()
                    For i As Integer = 1 To metadataCount
                        tempDictionary.Add(sr.ReadString(), sr.ReadString())
                    Next

                Case Else

                    ' For any other id no pairs are read, and the caller goes on reading the
                    ' remaining record fields.
                    sr.SkipMisinterpretedStreamId("ClassificationBase::ReadProperties: Unrecognized section id: " + sectionId.ToString())

            End Select

        End Sub

        ''' <summary>
        ''' Same algorithm as the schema-aware overload, for records that carry no schema Int32.
        ''' Schemas are therefore never assigned. The returned map still maps stream classification
        ''' key values to in-memory key values.
        ''' </summary>
        Friend Function ReadClassifications(sr As StreamSectionReader, sourceKeys As Dictionary(Of Integer, Integer)) As Dictionary(Of Integer, Integer)

            Dim schemaClassification As Dictionary(Of Integer, Integer)

            Dim classificationIndex As Integer
            Dim classificationKeyValue As Integer

            Dim classificationKey As String = Nothing

            Dim classificationName As String = Nothing
            Dim classificationDescription As String = Nothing

            schemaClassification = New Dictionary(Of Integer, Integer)

            ' The count drives the loop below; zero or less leaves an empty result.
            Dim numberOfClassifications = sr.ReadInt32() ' For Each classification

            Dim classificationParentKeyValue As Integer

            Dim clSectionId As Byte

            Dim mdDictionary As Dictionary(Of String, String)

            ' ClassificationID,ParentIndex
            Dim compositeClassificationEnumerator As New Dictionary(Of Integer, Integer)

            ' deserialized classifications ID, Classification
            Dim compositeAllreadyExists As New Dictionary(Of Integer, ClassificationBase)

            For classificationIndex = 1 To numberOfClassifications ' For Each classification

                Dim isNewComposite = False
                Dim selectedClassification As ClassificationBase = Nothing

                clSectionId = sr.ReadByte()

                mdDictionary = New Dictionary(Of String, String)

                ' The section ids have the same meaning as in the schema-aware overload: 16/18
                ' semantic, 17/19 named, with 18/19 the system variants.
                Select Case clSectionId

                    Case 16

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, mdDictionary)

                        ' convert sourceID to sourceKey
                        Dim sourceKeyReaded = sr.ReadInt32()
                        Dim definitionReference As String = sr.ReadString()

                        ' Records whose source id is unknown are consumed but skipped, which
                        ' produces the warning after the Select.
                        If sourceKeys.ContainsKey(sourceKeyReaded) Then

                            Dim sourceKeyValue = sourceKeys.Item(sourceKeyReaded)

                            Dim source As IdentificationSource = Me._cube.IdentificationSources.Item(sourceKeyValue)

                            ' An existing string key means the classification is reused as is; the
                            ' stream's fields for it are dropped.
                            If Me.Contains(classificationKey) Then

                                ' serialized classification already exists
                                selectedClassification = Me.Item(classificationKey)
                                compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                            Else

                                ' The child-to-parent link is deferred until every record has been
                                ' read; -1 means no parent.
                                If classificationParentKeyValue <> -1 Then
                                    compositeClassificationEnumerator.Add(classificationKeyValue, classificationParentKeyValue)
                                End If

                                selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, source, definitionReference, False)

                                isNewComposite = True

                            End If

                            ' add to classifications readed collection
                            schemaClassification.Add(classificationKeyValue, selectedClassification.GetKey)
                        End If

                    Case 17

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, mdDictionary)

                        If Me.Contains(classificationKey) Then

                            ' serialized classification already exists
                            selectedClassification = Me.Item(classificationKey)
                            compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                        Else

                            If classificationParentKeyValue <> -1 Then
                                compositeClassificationEnumerator.Add(classificationKeyValue, classificationParentKeyValue)
                            End If

                            selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, False)

                            isNewComposite = True

                        End If

                        ' add to classifications readed collection
                        schemaClassification.Add(classificationKeyValue, selectedClassification.GetKey)

                    Case 18

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, mdDictionary)

                        ' convert sourceID to sourceKey
                        Dim sourceKeyReaded = sr.ReadInt32()
                        Dim definitionReference As String = sr.ReadString()

                        If sourceKeys.ContainsKey(sourceKeyReaded) Then

                            Dim sourceKeyValue = sourceKeys.Item(sourceKeyReaded)

                            Dim source As IdentificationSource = Me._cube.IdentificationSources.Item(sourceKeyValue)

                            If Me.Contains(classificationKey) Then

                                ' serialized classification already exists
                                selectedClassification = Me.Item(classificationKey)
                                compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                            Else

                                selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, source, definitionReference, True)

                                isNewComposite = True

                            End If

                            ' add to classifications readed collection
                            schemaClassification.Add(classificationKeyValue, selectedClassification.GetKey)
                        End If

                    Case 19

                        sr.SkipCommentBlock()

                        ' Read Classification properties
                        ReadClassificationProperties(sr, classificationKeyValue, classificationKey, classificationName, classificationDescription, classificationParentKeyValue, mdDictionary)

                        If Me.Contains(classificationKey) Then

                            ' serialized classification already exists
                            selectedClassification = Me.Item(classificationKey)
                            compositeAllreadyExists.Add(classificationKeyValue, selectedClassification)

                        Else

                            selectedClassification = Me.Add(classificationKey, classificationName, classificationDescription, True)

                            isNewComposite = True

                        End If

                        ' add to classifications readed collection
                        schemaClassification.Add(classificationKeyValue, selectedClassification.GetKey)

                    Case Else

                        ' The unexpected id is reported through the reader; this record adds
                        ' nothing.
                        sr.SkipMisinterpretedStreamId("CubeClassificationCollection::ReadClassifications: Found unexpected section id: " & clSectionId.ToString)

                End Select

                ' add metadata from collection to classification
                If selectedClassification Is Nothing Then
                    Application.ReportWarning("CubeClassificationCollection::ReadClassifications: structured informational object is null.")
                ElseIf isNewComposite Then
                    ' existing classifications will retain their old metadata key-value pairs
                    For Each ent As KeyValuePair(Of String, String) In mdDictionary
                        selectedClassification.Metadata.SetItem(ent.Key, ent.Value)
                    Next
                End If

            Next ' For Each classification

            ' assign parents
            For Each par As KeyValuePair(Of Integer, Integer) In compositeClassificationEnumerator
                Dim parentKeyValue As Integer = par.Value
                ' Resolved through the returned map, which holds both reused and newly created
                ' classifications.
                Dim cl As ClassificationBase = Me.Item(schemaClassification.Item(par.Key))
                Dim parentCl As ClassificationBase

                If compositeAllreadyExists.ContainsKey(parentKeyValue) Then
                    parentCl = compositeAllreadyExists.Item(parentKeyValue)
                Else
                    parentCl = Me.Item(schemaClassification.Item(parentKeyValue))
                End If

                cl.SetParent(parentCl)
            Next

            ' return classification Index relations
            Return schemaClassification
        End Function

        ''' <summary>
        ''' Like the other ReadClassificationProperties but without the schema field. Pairing this
        ''' reader with a stream that has the field would shift every later read by four bytes.
        ''' </summary>
        Private Sub ReadClassificationProperties(ByVal sr As StreamSectionReader, ByRef classificationKeyValue As Integer, ByRef classificationKey As String, ByRef classificationName As String, ByRef classificationDescription As String, ByRef parentKeyValue As Integer, tempDictionary As Dictionary(Of String, String))

            classificationKeyValue = sr.ReadInt32()
            classificationKey = sr.ReadString()
            classificationName = sr.ReadString()
            classificationDescription = sr.ReadString()

            parentKeyValue = sr.ReadInt32()

            ' metadata
            Dim sectionId As Byte = sr.ReadByte()

            Select Case sectionId

                Case 3
                    ' ok. Continue reading
                    sr.SkipCommentBlock()
                    Dim metadataCount = sr.ReadInt32()
                    For i As Integer = 1 To metadataCount
                        tempDictionary.Add(sr.ReadString(), sr.ReadString())
                    Next

                Case Else

                    sr.SkipMisinterpretedStreamId("ClassificationBase::ReadProperties: Unrecognized section id: " + sectionId.ToString())

            End Select

        End Sub

        ''' <summary>
        ''' Every item in _items is copied into a dictionary keyed by its in-memory key value,
        ''' whichever branch model selects. A repeated key value would make Dictionary.Add throw.
        ''' </summary>
        Friend Sub Write(ByVal sw As StreamSectionWriter, model As ModelCollection)
            Dim cl As ClassificationBase
            Dim compositeCl As SemanticClassification
            Dim clsw As StreamSectionWriter

            Dim classificationsDictionary As Dictionary(Of Integer, ClassificationBase)

            classificationsDictionary = New Dictionary(Of Integer, ClassificationBase)

            ' build a key-value dictionary out of an enumeration
            If model IsNot Nothing Then
                For Each item As ClassificationBase In Me._items
                    classificationsDictionary.Add(item.GetKey, item)
                Next
            Else
                For Each item As ClassificationBase In Me._items
                    classificationsDictionary.Add(item.GetKey, item)
                Next
            End If

            ' serialize
            sw.WriteInt32(classificationsDictionary.Count)

            ' Readers loop exactly as many times as the count written above, so each item must
            ' fall into one of the four branches below.
            For Each entry As KeyValuePair(Of Integer, ClassificationBase) In classificationsDictionary

                cl = entry.Value

                ' System types are tested before their base types, because a
                ' SemanticClassificationSystem is also a SemanticClassification and a
                ' NamedClassificationSystem is also a NamedClassification. With the tests
                ' reversed, system items would be written as 16 or 17 and read back as non-system.
                If TypeOf cl Is SemanticClassificationSystem Then

                    compositeCl = DirectCast(cl, SemanticClassification)

                    clsw = New StreamSectionWriter(18, sw)
                    Me.WriteClassification(cl, clsw)
                    ' Writes the source's in-memory key value; the reader maps it back through its
                    ' sourceKeys dictionary.
                    clsw.WriteInt32(compositeCl.Source.Key.Value)
                    clsw.WriteString(compositeCl.MachineInterpretableReference)
                    ' Each section writer is closed before the next section starts.
                    clsw.Close()

                ElseIf TypeOf cl Is NamedClassificationSystem Then

                    clsw = New StreamSectionWriter(19, sw)
                    Me.WriteClassification(cl, clsw)
                    clsw.Close()

                ElseIf TypeOf cl Is SemanticClassification Then

                    compositeCl = DirectCast(cl, SemanticClassification)

                    clsw = New StreamSectionWriter(16, sw)
                    Me.WriteClassification(cl, clsw)
                    clsw.WriteInt32(compositeCl.Source.Key.Value)
                    clsw.WriteString(compositeCl.MachineInterpretableReference)
                    clsw.Close()

                ElseIf TypeOf cl Is NamedClassification Then

                    clsw = New StreamSectionWriter(17, sw)
                    Me.WriteClassification(cl, clsw)
                    clsw.Close()

                End If

            Next
        End Sub

        ' write the properties shared by all classifications
        Private Sub WriteClassification(ByVal classification As ClassificationBase, ByVal sw As StreamSectionWriter)

            Dim clsw As StreamSectionWriter

            ' The field order must match the schema-aware ReadClassificationProperties; the
            ' schema-less reader cannot consume this layout.
            sw.WriteInt32(classification.Key.Value)
            sw.WriteString(classification.SourceKey)
            sw.WriteString(classification.Name)
            sw.WriteString(classification.Description)

            If classification.HasParent Then
                ' Writes the parent's in-memory key value, which the reader resolves through the
                ' map of the keys it has read; -1 marks no parent.
                sw.WriteInt32(classification.Parent.Key.Value)
            Else
                sw.WriteInt32(-1)
            End If

            ' The reader treats -1 as no schema. Any other value must be present in the schema map
            ' passed to ReadClassifications.
            sw.WriteInt32(classification.SchemaKey.Value)

            ' metadata
            clsw = New StreamSectionWriter(3, sw)
            ' Nested as section 3, which is the only metadata id the property readers accept.
            classification.Metadata.Serialize(clsw, True)
            clsw.Close()
        End Sub

#End Region

#Region "Add, Remove and Contains"

        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, system As Boolean) As SemanticClassification
            ' Appends (insertion index -1) with an empty definition reference and no parent.
            Return AddClassification(key, name, description, source, String.Empty, system, -1)
        End Function

        ''' <summary>A semantic classification of the source that is neither a system nor a child (011 Classifications calls this form).</summary>
        Public Function Add(key As String, name As String, description As String, source As IdentificationSource) As SemanticClassification
            ' Creates a plain, appended semantic classification with no parent and an empty
            ' definition reference.
            Return Add(key, name, description, source, False)
        End Function

        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, definitionReference As String, system As Boolean) As SemanticClassification
            Return AddClassification(key, name, description, source, definitionReference, system, -1)
        End Function

        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, parent As ClassificationBase) As SemanticClassification
            ' The parent forms always create non-system classifications.
            Return Add(key, name, description, source, String.Empty, parent)
        End Function

        Public Function Add(key As String, name As String, description As String, source As IdentificationSource, definitionReference As String, parent As ClassificationBase) As SemanticClassification
            Return AddClassification(key, name, description, source, definitionReference, parent, -1)
        End Function

        Public Function Add(key As String, name As String, description As String, system As Boolean) As NamedClassification
            Return AddNamedClassification(key, name, description, system, -1)
        End Function

        Public Function Add(key As String, name As String, description As String, parent As ClassificationBase) As NamedClassification
            ' A named child is always non-system and is appended at the end.
            Return AddNamedClassification(key, name, description, parent, -1)
        End Function

        Friend Function AddClassification(key As String, name As String, description As String, source As IdentificationSource, system As Boolean, classificationInsertionIndex As Integer) As SemanticClassification
            ' Same as the public forms, but the caller chooses the integer key through
            ' classificationInsertionIndex.
            Return AddClassification(key, name, description, source, String.Empty, system, classificationInsertionIndex)
        End Function

        Friend Function AddClassification(key As String, name As String, description As String, source As IdentificationSource, parent As ClassificationBase, classificationInsertionIndex As Integer) As SemanticClassification
            Return AddClassification(key, name, description, source, String.Empty, parent, classificationInsertionIndex)
        End Function

        ''' <summary>
        ''' An existing string key returns the existing item and ignores the other arguments.
        ''' DirectCast throws InvalidCastException if that item is a NamedClassification. A new item
        ''' is registered before SetParent, so it already has a key when the parent is linked.
        ''' </summary>
        Friend Function AddClassification(ByVal key As String, ByVal name As String, ByVal description As String, ByVal source As IdentificationSource, ByVal definitionReference As String, ByVal parent As ClassificationBase, ByVal classificationInsertionIndex As Integer) As SemanticClassification
            Dim newComposite As SemanticClassification
            Dim newClassification As ClassificationBase

            If Me.Contains(key) Then
                newComposite = DirectCast(Me.Item(key), SemanticClassification)
            Else
                newClassification = New SemanticClassification(key, name, description, source, definitionReference, Me._cube)

                Me.CreateComposite(newClassification, classificationInsertionIndex)

                newClassification.SetParent(parent)

                newComposite = DirectCast(newClassification, SemanticClassification)
            End If

            Return newComposite
        End Function

        ''' <summary>
        ''' An existing key is returned as is, and DirectCast throws InvalidCastException if it is a
        ''' semantic classification. New system items are also indexed in _nullKeyArray.
        ''' </summary>
        Friend Function AddNamedClassification(key As String, name As String, description As String, system As Boolean, classificationInsertionIndex As Integer) As NamedClassification

            Dim newSemiClassification As NamedClassification
            Dim newNamedClassification As NamedClassification

            If Me.Contains(key) Then
                newSemiClassification = DirectCast(Me.Item(key), NamedClassification)
            Else
                If system Then
                    newNamedClassification = New NamedClassificationSystem(key, name, description, Me._cube)
                Else
                    newNamedClassification = New NamedClassification(key, name, description, Me._cube)
                End If

                Me.CreateComposite(newNamedClassification, classificationInsertionIndex)

                If system Then
                    ' Registers the system item by its key value so Remove can drop it from this
                    ' index.
                    Me._nullKeyArray.Add(newNamedClassification.GetKey, newNamedClassification)
                End If

                newSemiClassification = newNamedClassification

            End If
            Return newSemiClassification
        End Function

        Friend Function AddNamedClassification(key As String, name As String, description As String, parent As ClassificationBase, classificationInsertionIndex As Integer) As NamedClassification

            Dim newSemiClassification As NamedClassification
            Dim newNamedClassification As NamedClassification

            If Me.Contains(key) Then
                newSemiClassification = DirectCast(Me.Item(key), NamedClassification)
            Else
                ' Child forms never create system variants, so nothing is added to _nullKeyArray
                ' here.
                newNamedClassification = New NamedClassification(key, name, description, Me._cube)

                Me.CreateComposite(newNamedClassification, classificationInsertionIndex)

                newNamedClassification.SetParent(parent)

                newSemiClassification = newNamedClassification

            End If

            Return newSemiClassification
        End Function

        ''' <summary>
        ''' The flag-driven counterpart of the parent form: system items become
        ''' SemanticClassificationSystem and are indexed in _nullKeyArray.
        ''' </summary>
        Private Function AddClassification(key As String, name As String, description As String, source As IdentificationSource, ByVal definitionReference As String, system As Boolean, classificationInsertionIndex As Integer) As SemanticClassification

            Dim newComposite As SemanticClassification
            Dim newClassification As SemanticClassification

            If Me.Contains(key) Then
                newComposite = DirectCast(Me.Item(key), SemanticClassification)
            Else
                If system Then
                    newClassification = New SemanticClassificationSystem(key, name, description, source, definitionReference, Me._cube)
                Else
                    newClassification = New SemanticClassification(key, name, description, source, definitionReference, Me._cube)
                End If

                Me.CreateComposite(newClassification, classificationInsertionIndex)

                If system Then
                    Me._nullKeyArray.Add(newClassification.GetKey, newClassification)
                End If

                newComposite = newClassification

            End If

            Return newComposite
        End Function

        ''' <summary>
        ''' Assigns the integer key and indexes the item. Example: with the counter at 10, an append
        ''' gets key 11. An insertion index of 15 gets key 15 and raises the counter to 15, so the
        ''' next append gets 16. An index of 7 gets key 7 and leaves the counter at 10.
        ''' </summary>
        Private Function CreateComposite(ByVal classification As ClassificationBase, classificationInsertionIndex As Integer) As ClassificationKey
            Dim result As ClassificationKey

            ' A SourceKey that is already indexed returns key -1 without assigning a key or adding
            ' the item; the Add methods do not inspect this result.
            If Me._keyArray.ContainsKey(classification.SourceKey) Then

                result = New ClassificationKey(-1)

            Else

                ' if classificationInsertionIndex = -1 then put it at the end of the collection
                If classificationInsertionIndex = -1 Then
                    ' add to the end
                    s_classificationKeyValue = s_classificationKeyValue + 1
                    classification.SetKey(s_classificationKeyValue)
                Else
                    ' put it where it should be
                    classification.SetKey(classificationInsertionIndex)

                    If classificationInsertionIndex > s_classificationKeyValue Then
                        s_classificationKeyValue = classificationInsertionIndex
                    End If
                End If

                ' _items and _keyArray are updated together, and Remove undoes both.
                Me._items.Add(classification)

                Me._keyArray.Add(classification.SourceKey, classification.GetKey)

                result = classification.Key

            End If

            Return result
        End Function

        'Asserts if an item exists by key
        Public ReadOnly Property Contains(key As String) As Boolean
            Get
                ' Checks the string index only, ignoring case.
                Return Me._keyArray.ContainsKey(key)
            End Get
        End Property

        'Asserts if an item exists by its key
        Public ReadOnly Property Contains(key As ClassificationKey) As Boolean
            Get
                ' Checks by integer key value in _items, not by string key.
                Return Me.Contains(key.Value)
            End Get
        End Property

#Region " Identification "
        Friend ReadOnly Property Contains(classificationKeyValue As Integer) As Boolean
            Get
                Return Me._items.Contains(classificationKeyValue)
            End Get
        End Property
#End Region

        'Gets the item by its key 
        Public Function TryGetValue(key As String, ByRef item As ClassificationBase) As Boolean
            Dim wasFound As Boolean
            Dim index As Integer

            ' Nothing, empty and whitespace-only keys return False before any lookup, so no
            ' ArgumentNullException can come from the dictionary.
            If Not (String.IsNullOrWhiteSpace(key)) Then
                If Me._keyArray.TryGetValue(key, index) Then
                    wasFound = Me.TryGetValue(index, item)
                Else
                    wasFound = False
                End If
            Else
                wasFound = False
            End If
            Return wasFound
        End Function

        'Gets the item by its key
        Public Function TryGetValue(key As ClassificationKey, ByRef item As ClassificationBase) As Boolean
            Return Me.TryGetValue(key.Value, item)
        End Function

#Region " Identification "

        'Gets the item by its key
        Friend Function TryGetValue(classificationKeyValue As Integer, ByRef item As ClassificationBase) As Boolean
            ' The integer-key lookup shared by the public TryGetValue overloads.
            Return Me._items.TryGetValue(classificationKeyValue, item)
        End Function

#End Region

        ' Tries to get a Classification key by looking up its value in the key dictionary
        Friend Function TryGetKeyValue(key As String, ByRef found As Integer) As Boolean
            ' Returns only the integer key value, without fetching the classification.
            Return Me._keyArray.TryGetValue(key, found)
        End Function

        ''' <summary>
        ''' An unknown key value does nothing. Otherwise the item is dropped from all three indexes,
        ''' and for non-system items _nullKeyArray.Remove is a no-op. The item itself is not
        ''' disposed here.
        ''' </summary>
        Friend Sub Remove(classificationKeyValue As Integer)
            Dim cc As ClassificationBase = Nothing

            If Me.TryGetValue(classificationKeyValue, cc) Then

                ' remove item from collection by index
                Me._items.Remove(classificationKeyValue)

                Me._keyArray.Remove(cc.SourceKey)

                Me._nullKeyArray.Remove(classificationKeyValue)
            End If
        End Sub

#End Region

#Region "Enumerators and Dispose"

        Public Function GetEnumerator() _
           As System.Collections.Generic.IEnumerator(Of ClassificationBase) _
           Implements System.Collections.Generic.IEnumerable(Of ClassificationBase).GetEnumerator

            ' The enumeration order is whatever the internal collection yields.
            Return Me._items.GetEnumerator
        End Function

        Public Function GetEnumerator1() _
           As System.Collections.IEnumerator _
           Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property

        'Dispose all contained items
        Friend Sub Dispose()

            'Dispose all elements
            If Not Me.IsDisposed Then

                For Each item As ClassificationBase In Me._items
                    ' Each item is disposed before the collection releases it.
                    item.Dispose()
                Next
                Me._items.Clear()

                'Clear
                Me._keyArray.Clear()
                Me._keyArray = Nothing

                Me._nullKeyArray.Clear()
                Me._nullKeyArray = Nothing

                Me._cube = Nothing

                Me._isDisposed = True
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Tests Disposed state and throws an exception if it is
        ''' </summary>
        Private Sub ThrowIfDisposed()
            If Me.IsDisposed Then
                ' The exception names the runtime type of this collection.
                Throw New ObjectDisposedException(Me.GetType.FullName)
            End If
        End Sub

    End Class

End Namespace
