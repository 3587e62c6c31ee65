' Keeps the identification sources of a Cube, each findable either by an integer key or by its
' source-key string. Every add goes through one private method. That method gives out integer keys
' from a counter shared by all instances, and it records each source key in a string-to-key
' dictionary kept alongside the base keyed storage. Serialization writes each source as a fixed
' sequence of fields. Deserialization reads the same sequence back and merges it with the sources
' already present. It returns a map from the keys stored in the stream to the keys used now, so
' callers can remap any stored references.
Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Collections
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.Decimator.Geometry

Namespace Identification

    ''' <summary>
    ''' The integer key taken from each item is the primary index. A second dictionary maps
    ''' SourceKey strings to those integers, and every add and dispose must keep the two in step.
    ''' </summary>
    Public NotInheritable Class CubeIdentificationSourceCollection
        Inherits ChainedKeyedCollectionBase(Of Integer, IdentificationSource)

#Region "Constructors"

        ''' <summary>
        ''' The parent is held only as a reference and is released on dispose.
        ''' </summary>
        Friend Sub New(parent As Cube)
            _parent = parent
            _sourceKeyDictionary = New Dictionary(Of String, Integer)
        End Sub

#End Region

#Region "Serialization"

#Region "Deserialization"

        ''' <summary>
        ''' The base keyed collection calls this to index items by the integer value of their
        ''' assigned key, so a key must be set before AddBase runs.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(item As IdentificationSource) As Integer
            Return item.Key.Value
        End Function

        ''' <summary>
        ''' Deserializes from stream.
        ''' </summary>
        ''' <param name="input">The input.</param>
        ''' <returns>Dictionary(Of System.Int32, System.Int32).</returns>
        Friend Function DeserializeFromStream(input As StreamSectionReader) _
                As Dictionary(Of Integer, Integer)
            ' Maps each key read from the stream to the key of the matching item in memory,
            ' whether that item already existed or was just created.
            Dim result = New Dictionary(Of Integer, Integer)()
            Dim count = input.ReadInt32
            For i = 1 To count
                ' read data
                Dim storedKey = input.ReadInt32
                Dim sourceKey = input.ReadString
                Dim sourceName = input.ReadString
                Dim levelValue = input.ReadInt32
                Dim sourceReference = input.ReadUri
                Dim definitionReferenceBase = input.ReadUri
                ' find existing items with equal sourceKey
                Dim isNew As Boolean = True
                ' A source whose SourceKey is already present is reused instead of added, so
                ' loading the same data twice creates no duplicates and never reaches the
                ' exception in Add.
                For Each o As IdentificationSource In Me
                    If o.SourceKey = sourceKey Then
                        ' return key to existing item
                        result.Add(storedKey, o.Key.Value)
                        isNew = False
                        Exit For
                    End If
                Next
                ' add as new item
                If isNew Then
                    Dim o As New IdentificationSource(sourceKey, sourceName,
                                                      CType(levelValue, SemanticLevel),
                                                      sourceReference, definitionReferenceBase)
                    ' The new item gets the next counter value, not the stored key. With the
                    ' counter at 5, stored key 2 becomes key 6, and the map records 2 to 6.
                    _currentKeyValue += 1
                    Add(o, _currentKeyValue)
                    result.Add(storedKey, o.Key.Value)
                End If
            Next
            Return result
        End Function

#End Region

#Region "Serialization"

        ''' <summary>
        ''' Serializes to stream.
        ''' </summary>
        ''' <param name="output">The output.</param>
        Friend Sub SerializeToStream(output As StreamSectionWriter,
                                     modelCollection As ModelCollection)
            ' The items are copied into a list first so the count can be written before the
            ' records.
            Dim items As New List(Of IdentificationSource)
            If modelCollection IsNot Nothing Then
                For Each o In Me
                    items.Add(o)
                Next
            Else
                For Each o In Me
                    items.Add(o)
                Next
            End If
            ' save
            output.WriteInt32(items.Count)
            ' Field order must match DeserializeFromStream exactly: key, source key, name, level
            ' as Int32, source reference, definition reference base.
            For Each o In items
                output.WriteInt32(o.Key.Value)
                output.WriteString(o.SourceKey)
                output.WriteString(o.Name)
                output.WriteInt32(o.SemanticLevel)
                output.WriteUri(o.SourceReference)
                output.WriteUri(o.DefinitionReferenceBase)
            Next
        End Sub

#End Region

#End Region

#Region "Item Access"

        ''' <summary>
        ''' Filled only by the private Add and emptied on dispose, so it always mirrors the base
        ''' collection's contents.
        ''' </summary>
        Private _sourceKeyDictionary As Dictionary(Of String, Integer)

        ''' <summary>
        ''' An unknown source key gives a key with value -1 rather than an error. Callers can pass
        ''' that key to Contains to test it.
        ''' </summary>
        Default Public Shadows ReadOnly Property Key(sourceKey As String) _
                As IdentificationSourceKey
            Get
                If _sourceKeyDictionary.ContainsKey(sourceKey) Then
                    Return New IdentificationSourceKey(_sourceKeyDictionary(sourceKey))
                Else
                    Return New IdentificationSourceKey(-1)
                End If
            End Get
        End Property

#Region "Add"

        ''' <summary>
        ''' Current key maximum
        ''' </summary>
        Private Shared _currentKeyValue As Integer

        ''' <summary>
        ''' A keyValue of -1 asks for the next value of the shared counter. Any other value is used
        ''' as given, and the counter is raised to it if larger. With the counter at 9, key 3 leaves
        ''' it at 9, while key 12 raises it to 12.
        ''' </summary>
        Private Function Add(item As IdentificationSource, keyValue As Integer) _
                As IdentificationSourceKey
            ' Source keys must be unique across the collection, and the check runs before any key
            ' is assigned.
            If _sourceKeyDictionary.ContainsKey(item.SourceKey) Then
                Throw New Exception()
            ElseIf keyValue = -1 Then
                _currentKeyValue += 1
                item.SetKeyValue(_currentKeyValue)
            Else
                item.SetKeyValue(keyValue)
                If keyValue > _currentKeyValue Then
                    _currentKeyValue = keyValue
                End If
            End If
            AddBase(item)
            ' This runs after AddBase succeeds, so a failure in the base add leaves the dictionary
            ' unchanged.
            _sourceKeyDictionary.Add(item.SourceKey, item.Key.Value)
            Return item.Key
        End Function

        Public Function Add(sourceKey As String, name As String,
                            semanticLevel As SemanticLevel,
                            sourceReference As Uri) As IdentificationSource
            Return Add(sourceKey, name, semanticLevel, sourceReference, Nothing)
        End Function

        ''' <summary>
        ''' Always takes a freshly allocated key, and throws if the source key is already present.
        ''' </summary>
        Public Function Add(sourceKey As String, name As String,
                            semanticLevel As SemanticLevel,
                            sourceReference As Uri,
                            definitionReferenceBase As Uri) _
                As IdentificationSource
            ' create new source
            Dim s As New IdentificationSource(sourceKey, name,
                                              semanticLevel, sourceReference, definitionReferenceBase)
            ' add
            Add(s, -1)
            ' return
            Return s
        End Function

#End Region

#Region "Contains"

        ''' <summary>
        ''' Looks up by the integer value in the base collection only.
        ''' </summary>
        Public Overloads ReadOnly Property Contains(key As IdentificationSourceKey) _
                As Boolean
            Get
                Return MyBase.Contains(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Checks the item's assigned key, not its SourceKey, so a different instance with the same
        ''' key counts as contained.
        ''' </summary>
        Public Overloads ReadOnly Property Contains(item As IdentificationSource) _
                As Boolean
            Get
                Return Me.Contains(item.Key)
            End Get
        End Property

        Public Overloads ReadOnly Property Contains(key As String) As Boolean
            Get
                Return _sourceKeyDictionary.ContainsKey(key)
            End Get
        End Property

#End Region

#Region "Accessors"

        Public Overloads ReadOnly Property Item(
            key As IdentificationSourceKey) _
                As IdentificationSource
            Get
                Return Me.Item(key.Value)
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for an unknown key instead of throwing, which the other accessors rely
        ''' on.
        ''' </summary>
        Friend Overloads ReadOnly Property Item(keyValue As Integer) _
                As IdentificationSource
            Get
                Dim source As IdentificationSource = Nothing
                If TryGetItem(keyValue, source) Then
                    Return source
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Resolves the string to an integer key first, then uses the integer lookup.
        ''' </summary>
        Public Overloads ReadOnly Property Item(key As String) _
                As IdentificationSource
            Get
                If _sourceKeyDictionary.ContainsKey(key) Then
                    Return Me.Item(_sourceKeyDictionary(key))
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tries to get the value associated with the specified key.
        ''' </summary>
        ''' <param name="key">The key of the value to get.</param>
        ''' <param name="item">When this method returns, contains the object from
        ''' the System.Collections.ObjectModel.KeyedCollection`2 with the specified
        ''' key, if the key is found; otherwise, the default value for the type of
        ''' the value parameter. This parameter is passed uninitialized.</param>
        ''' <returns>True if the object that implements System.Collections.ObjectModel.KeyedCollection`2
        ''' contains an value with the specified key; otherwise, false.</returns>
        Public Function TryGetValue(key As String,
                                    ByRef item As IdentificationSource) _
                As Boolean
            ' True exactly when the string lookup found an item. On a miss, item is set to
            ' Nothing.
            item = Me.Item(key)
            Return item IsNot Nothing
        End Function

#End Region

#End Region

#Region "Disposal"

        Public ReadOnly Property IsDisposed() As Boolean

        ''' <summary>
        ''' Disposes this instance.
        ''' </summary>
        Friend Sub Dispose()
            ' Repeated calls do nothing. Otherwise each contained source is disposed before both
            ' indexes are cleared.
            If IsDisposed Then Return
            For Each o In Me
                o.Dispose()
            Next
            ClearBase()
            _sourceKeyDictionary.Clear()
            ' The dictionary is released, so the string-based members cannot be used after
            ' disposal.
            _sourceKeyDictionary = Nothing
            _parent = Nothing
            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Raises ObjectDisposedException, naming the runtime type, once Dispose has run.
        ''' </summary>
        Private Sub CheckDisposed()
            If IsDisposed Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
        End Sub

#End Region

#Region "Contained"

        ''' <summary>
        '''     Reference to parent class instance of type Cube.
        ''' </summary>
        Private _parent As Cube

#End Region
    End Class
End Namespace
