' Keeps the properties of one row group, combining definitions declared on the group itself with
' definitions inherited through its classification chain and with the values that have been set.
' Local definitions and stored values live in two dictionaries keyed by identity key. Every read
' (indexer, Contains, Count, First, enumeration) rebuilds a merged dictionary in which local
' definitions override inherited ones and stored values override both. TrySetValue needs a
' definition, local or inherited, before it will store a value. WriteToStream persists only local
' definitions and values that report HasValue.
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.simplebim.Developer.Core.Units

Namespace DataModel

    Public Class RowGroupPropertyCollection
        Implements IEnumerable(Of RowGroupProperty)
        ''' <summary>
        ''' Owning row group, which supplies the model for identity and category lookups and the
        ''' classification used for inheritance. Dispose clears it.
        ''' </summary>
        Private _parent As RowGroupBase

        ''' <summary>
        ''' Definitions declared directly on this group. Add refuses a key already present here, but
        ''' a key here may also exist on a category, and the local definition then overrides it.
        ''' </summary>
        Private _definitions As Dictionary(Of IdentityKey, RowGroupPropertyDefinition)
        ''' <summary>
        ''' Stored values. A key can be present here without a local definition when its definition
        ''' was found through inheritance.
        ''' </summary>
        Private _values As Dictionary(Of IdentityKey, RowGroupProperty)

        Private _isDisposed As Boolean

        Friend Sub New(parent As RowGroupBase)
            _parent = parent
            Me._values = New Dictionary(Of IdentityKey, RowGroupProperty)()
            Me._definitions = New Dictionary(Of IdentityKey, RowGroupPropertyDefinition)()
        End Sub

        ''' <summary>
        ''' Writes two optional sections, each a boolean presence flag followed by a count and the
        ''' entries: first every local definition, then each stored value with HasValue true,
        ''' written as its identity's integer form and the value. With two local definitions and
        ''' three stored values of which one is empty, the stream carries True, 2, two definitions,
        ''' True, 2, two values.
        ''' </summary>
        Friend Sub WriteToStream(writer As StreamSectionWriter)
            Dim propertiesWithValue As List(Of RowGroupProperty)

            If Me._definitions.Count <> 0 Then
                writer.WriteBoolean(True)
                writer.WriteInt32(Me._definitions.Count)
                For Each def As RowGroupPropertyDefinition In Me._definitions.Values
                    def.ibgF1rUVH(writer)
                Next
            Else
                writer.WriteBoolean(False)
            End If

            propertiesWithValue = New List(Of RowGroupProperty)(Me._values.Count)
            For Each item As RowGroupProperty In Me._values.Values
                If Not item.HasValue Then Continue For
                propertiesWithValue.Add(item)
            Next

            ' An empty value section is only a False flag, so a reader must check the flag before
            ' reading a count.
            If propertiesWithValue.Count = 0 Then
                writer.WriteBoolean(False)
                Return
            End If

            writer.WriteBoolean(True)
            writer.WriteInt32(propertiesWithValue.Count)

            For Each item As RowGroupProperty In propertiesWithValue
                writer.WriteInt32(item.Definition.Identity.CZtFAl1hf())
                item.Value.AppendToStreamSection(writer, False)
            Next
        End Sub

        ''' <summary>
        ''' Resolves the string through the cube's identity table and returns False without touching
        ''' any value when the key is unknown.
        ''' </summary>
        Public Function TrySetValue(identityKey As String, value As CellValueBase) As Boolean
            Dim identity As IdentityBase = Nothing
            If Not Me._parent.Model.Cube.Identities.TryGetValue(identityKey, identity) Then Return False
            Return TrySetValue(identity, value)
        End Function

        ''' <summary>
        ''' Finds the definition that governs the identity and stores or replaces the value under
        ''' it, returning False when none is found. A local definition takes precedence; a non-null
        ''' value must then match both its DataType and AggregationType, while Nothing is accepted
        ''' and stored. Without a local definition the classification chain is searched, and that
        ''' path does not compare the value's types. With no local definition and no classification
        ''' the result is False.
        ''' </summary>
        Public Function TrySetValue(identity As IdentityBase, value As CellValueBase) As Boolean
            Dim def As RowGroupPropertyDefinition = Nothing

            If Me._definitions.TryGetValue(identity.Key, def) Then
                If value IsNot Nothing Then
                    If Not (def.DataType = value.DataType And def.AggregationType = value.AggregationType) Then
                        def = Nothing
                    End If
                End If
            ElseIf Me._parent.HasClassification Then
                def = FindInheritedDefinition(Me._parent.Classification, identity)
            End If

            If def Is Nothing Then Return False

            ' An existing entry keeps its RowGroupProperty instance and only has its Value
            ' replaced.
            If Not Me._values.ContainsKey(def.Identity.Key) Then
                Me._values.Add(identity.Key, New RowGroupProperty(def, value))
            Else
                Me._values(identity.Key).Value = value
            End If
            Return True
        End Function

        ''' <summary>
        ''' Declares a local definition from a column data type. Returns False and leaves the
        ''' existing definition unchanged when the key is already defined locally. Inherited
        ''' definitions are not checked, so a local definition may shadow a category definition.
        ''' </summary>
        Public Function Add(identity As IdentityBase, dataType As ColumnType, aggregrationType As AggregationType) As Boolean
            Dim def As RowGroupPropertyDefinition = Nothing


            def = Nothing
            If Not Me._definitions.TryGetValue(identity.Key, def) Then
                def = New RowGroupPropertyDefinition(identity, dataType, aggregrationType)
            Else
                Return False
            End If

            Me._definitions.Add(identity.Key, def)

            Return True
        End Function

        ''' <summary>
        ''' Same as the data type overload, but builds the definition from a unit type.
        ''' </summary>
        Public Function Add(identity As IdentityBase, unitType As UnitType, aggregrationType As AggregationType) As Boolean
            Dim def As RowGroupPropertyDefinition = Nothing


            def = Nothing
            If Not Me._definitions.TryGetValue(identity.Key, def) Then
                def = New RowGroupPropertyDefinition(identity, unitType, aggregrationType)
            Else
                Return False
            End If

            Me._definitions.Add(identity.Key, def)

            Return True
        End Function

        ''' <summary>
        ''' Same again, building the definition from a specific unit definition.
        ''' </summary>
        Public Function Add(identity As IdentityBase, unitOverride As UnitDefinitionBase, aggregrationType As AggregationType) As Boolean
            Dim def As RowGroupPropertyDefinition = Nothing


            def = Nothing
            If Not Me._definitions.TryGetValue(identity.Key, def) Then
                def = New RowGroupPropertyDefinition(identity, unitOverride, aggregrationType)
            Else
                Return False
            End If

            Me._definitions.Add(identity.Key, def)

            Return True
        End Function

        ''' <summary>
        ''' Registers an already built definition under its own identity key and fails on a
        ''' duplicate local key.
        ''' </summary>
        Public Function Add(definition As RowGroupPropertyDefinition) As Boolean
            Dim existing As RowGroupPropertyDefinition = Nothing


            existing = Nothing

            If Me._definitions.TryGetValue(definition.Identity.Key, existing) Then Return False

            Me._definitions.Add(definition.Identity.Key, definition)

            Return True
        End Function

        ''' <summary>
        ''' Moves a stored value from one identity to another. Returns False for null identities,
        ''' when the old identity holds no value, when the new one already holds a value, or when
        ''' both already have local definitions. The moved value gets a new definition that copies
        ''' only the old DataType and AggregationType. The local definition moves only when the old
        ''' key had one; otherwise the new definition exists only inside the moved value, and
        ''' IsInherited then reports True for it.
        ''' </summary>
        Public Function UpdateIdentityForPropertyValue(oldIdentity As IdentityBase, newIdentity As IdentityBase) As Boolean
            Dim newValue As RowGroupProperty
            Dim oldValue As RowGroupProperty
            Dim newDefinition As RowGroupPropertyDefinition

            If oldIdentity Is Nothing Then
                Return False
            End If
            If newIdentity Is Nothing Then
                Return False
            End If
            If Not Me._values.ContainsKey(oldIdentity.Key) Then
                Return False
            End If
            If Me._values.ContainsKey(newIdentity.Key) Then
                Return False
            End If
            ' A local definition cannot move onto an identity that already has one.
            If Me._definitions.ContainsKey(oldIdentity.Key) AndAlso Me._definitions.ContainsKey(newIdentity.Key) Then
                Return False
            End If

            oldValue = Me._values(oldIdentity.Key)

            newDefinition = New RowGroupPropertyDefinition(newIdentity, oldValue.Definition.DataType, oldValue.Definition.AggregationType)
            newValue = New RowGroupProperty(newDefinition, oldValue.Value)

            ' The new key was checked absent above, so this Add cannot hit a duplicate.
            Me._values.Add(newIdentity.Key, newValue)
            Me._values.Remove(oldIdentity.Key)

            If Me._definitions.ContainsKey(oldIdentity.Key) Then
                Me._definitions.Remove(oldIdentity.Key)
                Me._definitions.Add(newIdentity.Key, newDefinition)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Drops only the stored value and leaves any local or inherited definition in place. The
        ''' indexer therefore still returns a property for the identity, built from the definition
        ''' without a value.
        ''' </summary>
        Public Function RemoveValue(identity As IdentityBase) As Boolean

            If Me._values.Remove(identity.Key) Then

                Return True
            End If
            Return False
        End Function

        Default Public ReadOnly Property Item(identity As IdentityBase) As RowGroupProperty
            Get

                Return Me.Item(identity.Key)
            End Get
        End Property

        ''' <summary>
        ''' Builds the full merged set on every access and returns Nothing, not an exception, for an
        ''' unknown key.
        ''' </summary>
        Default Public ReadOnly Property Item(key As IdentityKey) As RowGroupProperty
            Get

                Dim val As RowGroupProperty = Nothing

                If Not Me.GetAllProperties().TryGetValue(key, val) Then
                    Return Nothing
                End If
                Return val
            End Get
        End Property

        ''' <summary>
        ''' Sees inherited, local and value-only entries, unlike ContainsLocal, which sees only
        ''' local definitions.
        ''' </summary>
        Public ReadOnly Property Contains(item As IdentityKey) As Boolean
            Get

                Return Me.GetAllProperties().ContainsKey(item)
            End Get
        End Property

        Public ReadOnly Property ContainsLocal(item As IdentityKey) As Boolean
            Get

                Return Me._definitions.ContainsKey(item)
            End Get
        End Property

        ''' <summary>
        ''' Number of distinct keys across inherited definitions, local definitions and stored
        ''' values, computed by a full merge on each call.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Me.GetAllProperties().Count
            End Get

        End Property

        ''' <summary>
        ''' Takes the first entry of the merged dictionary in its enumeration order. LINQ First
        ''' throws InvalidOperationException when the merge is empty.
        ''' </summary>
        Public ReadOnly Property First As RowGroupProperty
            Get
                Return Me.GetAllProperties().First().Value
            End Get
        End Property


        ''' <summary>
        ''' True whenever the item's identity key has no local definition, which includes values
        ''' stored under an inherited definition.
        ''' </summary>
        Public ReadOnly Property IsInherited(item As RowGroupProperty) As Boolean
            Get

                Return Not Me._definitions.ContainsKey(item.Definition.Identity.Key)
            End Get
        End Property

        ''' <summary>
        ''' Walks from the given classification toward the root and returns the first category
        ''' definition found for the identity, so the nearest classification wins. A classification
        ''' without a category is skipped, and Nothing is returned once the root is passed.
        ''' </summary>
        Private Function FindInheritedDefinition(classification As ClassificationBase, identity As IdentityBase) As RowGroupPropertyDefinition
            Dim cat As RowGroupCategory = Nothing
            If Not Me._parent.Model.GroupCategories.TryGetCategory(classification, cat) Then
                If classification.HasParent Then
                    Return FindInheritedDefinition(classification.Parent, identity)
                Else
                    Return Nothing
                End If
            End If
            If cat.Properties.Contains(identity.Key) Then Return cat.Properties(identity.Key)

            If classification.HasParent Then
                Return FindInheritedDefinition(classification.Parent, identity)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Recurses to the parent before adding its own category's definitions, so the root is
        ''' applied first and each nearer classification overwrites it. If a parent category defines
        ''' key K as A and the child defines K as B, the dictionary ends with a property for B, the
        ''' same choice FindInheritedDefinition makes.
        ''' </summary>
        Private Sub CollectInheritedProperties(classification As ClassificationBase, values As Dictionary(Of IdentityKey, RowGroupProperty))
            Dim cat As RowGroupCategory

            cat = Nothing
            If classification.HasParent Then

                Call CollectInheritedProperties(classification.Parent, values)
            End If

            If Me._parent.Model.GroupCategories.TryGetCategory(classification, cat) Then
                For Each def As RowGroupPropertyDefinition In cat.Properties
                    Dim item As New RowGroupProperty(def)
                    If values.ContainsKey(def.Identity.Key) Then
                        values(def.Identity.Key) = item
                    Else
                        values.Add(def.Identity.Key, item)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Layers three sources into a new dictionary: inherited definitions, then local
        ''' definitions replacing them, then stored values replacing both. Entries built from
        ''' definitions are new RowGroupProperty instances without a value on each call; only
        ''' entries from stored values are instances this collection keeps.
        ''' </summary>
        Private Function GetAllProperties() As Dictionary(Of IdentityKey, RowGroupProperty)
            Dim def As RowGroupPropertyDefinition
            Dim item As RowGroupProperty

            Dim result As New Dictionary(Of IdentityKey, RowGroupProperty)()

            If Me._parent.HasClassification Then
                Call CollectInheritedProperties(Me._parent.Classification, result)
            End If

            For Each kvp In Me._definitions
                def = kvp.Value
                item = New RowGroupProperty(def)

                If result.ContainsKey(def.Identity.Key) Then

                    result(def.Identity.Key) = item
                Else
                    result.Add(def.Identity.Key, item)
                End If

            Next

            For Each kvp In Me._values
                Dim value = kvp.Value
                result(kvp.Key) = value
            Next

            Return result
        End Function

        ''' <summary>
        ''' Enumerates a freshly built merged dictionary, so changes to this collection during
        ''' iteration do not affect the running loop.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of RowGroupProperty) Implements IEnumerable(Of RowGroupProperty).GetEnumerator
            Return (Me.GetAllProperties().Values.GetEnumerator)
        End Function

        Public Function GetEnumerator1() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator
        End Function

        ''' <summary>
        ''' Clears the parent and the stored values and marks the collection disposed; a second call
        ''' returns early. Local definitions are left in place.
        ''' </summary>
        Friend Sub Dispose()

            If Me.IsDisposed Then Return

            Me._values = Nothing
            Me._parent = Nothing
            Me._isDisposed = True

        End Sub

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Me._isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Throws ObjectDisposedException naming the runtime type once Dispose has run, and returns
        ''' otherwise.
        ''' </summary>
        Private Sub ThrowIfDisposed()


            If Not Me.IsDisposed Then Return
            Throw New ObjectDisposedException(Me.[GetType]().FullName)
        End Sub
    End Class
End Namespace
