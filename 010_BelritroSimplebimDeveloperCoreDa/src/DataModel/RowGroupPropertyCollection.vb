' Keeps the property definitions and explicitly set values of one row group, and adds definitions
' inherited from the row group categories along its classification chain. Lookups check local
' definitions first and then walk from the row group's classification up through its parents, so
' the nearest definition wins. GetProperties builds a new merged map on every call, and the
' indexers, Count, First and enumeration all read from it. TrySetValue accepts only values whose
' data type and aggregation type match the resolved definition. When the parent is connected, it
' reports the change to the model. Write stores local definitions and stored values as two
' separate blocks.
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace DataModel
Public Class RowGroupPropertyCollection
  Implements IEnumerable(Of RowGroupProperty)
  
  ''' <summary>
  ''' Owning row group; supplies the model, the classification chain and the connection state used
  ''' by lookups and change events.
  ''' </summary>
  Private _parent As RowGroupBase
  
  ''' <summary>
  ''' Only definitions added directly to this row group; inherited definitions are resolved on
  ''' demand and never copied here.
  ''' </summary>
  Private _propertyDefinitions As Dictionary(Of IdentityKey, RowGroupPropertyDefinition)
  
  ''' <summary>
  ''' Explicitly set values only; a key here may belong to a local or an inherited definition.
  ''' </summary>
  Private _propertyValues As Dictionary(Of IdentityKey, RowGroupProperty)
  
  Private _isDisposed As Boolean
  
  Friend Sub New(parent As RowGroupBase)
    
    Me._parent = parent
    Me._propertyValues = New Dictionary(Of IdentityKey, RowGroupProperty)
    
    Me._propertyDefinitions = New Dictionary(Of IdentityKey, RowGroupPropertyDefinition)
    
  End Sub
  
  ''' <summary>
  ''' Writes two blocks in fixed order, definitions then values, each opened with WriteBoolean(False)
  ''' when empty or WriteBoolean(True) followed by its count. A reader must expect both blocks.
  ''' </summary>
  Friend Sub Write(writer As StreamSectionWriter)
    
    Dim q As List(Of RowGroupProperty) = Nothing
    
    If Me._propertyDefinitions.Count = 0 Then
      
      writer.WriteBoolean(False)
      
    Else
      
      writer.WriteBoolean(True)
      writer.Write(Me._propertyDefinitions.Count)
      For Each item As RowGroupPropertyDefinition In Me._propertyDefinitions.Values
        item.Serialize(writer)
      Next
    End If
    
    ' Values are filtered first because the block header needs the final count before any entry is
    ' written.
    q = New List(Of RowGroupProperty)(Me._propertyValues.Count)
    
    For Each item As RowGroupProperty In Me._propertyValues.Values
      ' A value is dropped when it is empty or when its key is no longer defined locally or
      ' through the classification chain. For example, with three stored values where one has no
      ' value, the block is True, 2, then two entries.
      If item.HasValue AndAlso Me.Contains(item.Definition.Identity.Key) Then
        q.Add(item)
      End If
    Next
    
    If q.Count = 0 Then
      
      writer.WriteBoolean(False)
      
    Else
      
      writer.WriteBoolean(True)
      writer.Write(q.Count)
      For Each item As RowGroupProperty In q
        
        ' The identity key value is written before each value so that a reader can resolve the
        ' definition before it reads the value.
        writer.Write(item.Definition.Identity.KeyValue)
        
        item.Value.AppendToStreamSection(writer, False)
      Next
    End If
  End Sub
  
  ''' <summary>
  ''' Resolves the string through the cube's identity table; an unknown key returns False without
  ''' throwing.
  ''' </summary>
  Public Function TrySetValue(identityKey As String, value As CellValueBase) As Boolean
    
    Dim identity As IdentityBase = Nothing
    If Me._parent.Model.Cube.Identities.TryGetValue(identityKey, identity) Then
      Return Me.TrySetValue(identity, value)
    End If
    Return False
  End Function
  
  ''' <summary>
  ''' Setzt den Wert einer Eigenschaft. Wird ein expliziter Wert geliefert, so wird NICHT der von oberen Hierarchiestufen geerbte Wert betrachtet!
  ''' </summary>
  Public Function TrySetValue(identity As IdentityBase, value As CellValueBase) As Boolean
    
    Dim definition As RowGroupPropertyDefinition = Nothing
    Dim [property] As RowGroupProperty = Nothing
    Dim originalValue As CellValueBase = Nothing
    
    ' Passing Nothing clears the value, and the result is then whether a stored value existed.
    If value Is Nothing Then
      Return Me.RemoveValue(identity)
    End If
    
    ' A local definition takes precedence; the classification chain is searched only when none
    ' exists.
    If Not Me._propertyDefinitions.TryGetValue(identity.Key, definition) Then
      If Me._parent.HasClassification Then
        definition = GetInheritedDefinition(Me._parent.Classification, identity)
      End If
    End If
    
    ' Returns False only when no definition exists anywhere; type conflicts throw below instead.
    If definition Is Nothing Then
      Return False
    End If
    
    If Not (definition.DataType = value.DataType) Then
      Throw New ArgumentException("Identity of type " + definition.DataType.ToString() + " cannot be set to value of type " + value.DataType.ToString(), "value")
    End If
    
    If Not (definition.AggregationType = value.AggregationType) Then
      Throw New ArgumentException("Identity with aggregation type " + definition.AggregationType.ToString() + " cannot be set to value of type " + value.AggregationType.ToString(), "value")
    End If
    
    ' An existing property object is updated in place, so references already handed out see the
    ' new value.
    If Me._propertyValues.TryGetValue(definition.Identity.Key, [property]) Then
      
      originalValue = [property].Value
      [property].Value = value
      
    Else
      
      originalValue = Nothing
      [property] = New RowGroupProperty(definition, value)
      Me._propertyValues.Add(identity.Key, [property])
      
    End If
    
    ' No event is raised for a detached row group; for a newly created entry the reported original
    ' value is Nothing.
    If Me._parent.IsConnected Then
      Me._parent.Model.OnRowGroupPropertyValueChanged(New RowGroupPropertyValueChangeEventArgs(Me._parent, [property], originalValue))
    End If
    Return True
  End Function
  
  ''' <summary>
  ''' Hinzufügen einer PropertyDefinition aus Identity und weiteren Daten
  ''' </summary>
  ''' <returns>Falls die PropertyDefinition schon bekannt ist, so wird "false" zurückgeliefert. Andernfalls "true".</returns>
  Public Function Add(identity As IdentityBase, dataType As Columns.ColumnType, aggregrationType As AggregationType) As Boolean
    
    Dim definition As RowGroupPropertyDefinition = Nothing
    
    ' An existing definition under the same key is kept unchanged, and the new arguments are
    ' discarded.
    If Me._propertyDefinitions.TryGetValue(identity.Key, definition) Then
      
      Return False
    Else
      
      definition = New RowGroupPropertyDefinition(identity, dataType, aggregrationType)
      
      Me._propertyDefinitions.Add(identity.Key, definition)
      Return True
    End If
  End Function
  
  ''' <summary>
  ''' Gleiches wie <see cref="Add(IdentityBase, Columns.ColumnType, AggregationType)"/> für Identities mit <paramref name="unitType"/>
  ''' </summary>
  Public Function Add(identity As IdentityBase, unitType As Units.UnitType, aggregrationType As AggregationType) As Boolean
    
    Dim definition As RowGroupPropertyDefinition = Nothing
    
    If Me._propertyDefinitions.TryGetValue(identity.Key, definition) Then
      Return False
    Else
      
      definition = New RowGroupPropertyDefinition(identity, unitType, aggregrationType)
      Me._propertyDefinitions.Add(identity.Key, definition)
      Return True
    End If
  End Function
  
  ''' <summary>
  ''' Gleiches wie <see cref="Add(IdentityBase, Columns.ColumnType, AggregationType)"/> für Identities mit individueller Einheit <paramref name="unitOverride"/>
  ''' </summary>
  Public Function Add(identity As IdentityBase, unitOverride As Units.UnitDefinitionBase, aggregrationType As AggregationType) As Boolean
    
    Dim definition As RowGroupPropertyDefinition = Nothing
    
    If Me._propertyDefinitions.TryGetValue(identity.Key, definition) Then
      Return False
    Else
      
      definition = New RowGroupPropertyDefinition(identity, unitOverride, aggregrationType)
      Me._propertyDefinitions.Add(identity.Key, definition)
      Return True
    End If
  End Function
  
  ''' <summary>
  ''' Gleiches wie <see cref="Add(IdentityBase, Columns.ColumnType, AggregationType)"/> mittels fertiger Definition
  ''' </summary>
  Public Function Add(definition As RowGroupPropertyDefinition) As Boolean
    
    Dim existing As RowGroupPropertyDefinition = Nothing
    
    ' As with the other overloads, a key already defined locally is never overwritten.
    If Me._propertyDefinitions.TryGetValue(definition.Identity.Key, existing) Then
      Return False
    Else
      Me._propertyDefinitions.Add(definition.Identity.Key, definition)
      Return True
    End If
  End Function
  
  Public Function UpdateIdentityForPropertyValue(oldIdentity As IdentityBase, newIdentity As IdentityBase) As Boolean
    
    Dim value As RowGroupProperty
    Dim newValue As RowGroupProperty
    Dim definition As RowGroupPropertyDefinition
    
    ' Returns False without changes if either identity is Nothing, the old key has no value, the
    ' new key already has one, or both keys have a local definition.
    If oldIdentity Is Nothing Then
      Return False
    ElseIf newIdentity Is Nothing Then
      Return False
    ElseIf Not Me._propertyValues.ContainsKey(oldIdentity.Key) Then
      Return False
    ElseIf Me._propertyValues.ContainsKey(newIdentity.Key) Then
      Return False
    ElseIf Me._propertyDefinitions.ContainsKey(oldIdentity.Key) AndAlso Me._propertyDefinitions.ContainsKey(newIdentity.Key) Then
      Return False
    Else
      
      value = Me._propertyValues(oldIdentity.Key)
      
      ' The rebuilt definition takes only the data type and aggregation type from the old one.
      definition = New RowGroupPropertyDefinition(newIdentity, value.Definition.DataType, value.Definition.AggregationType)
      
      newValue = New RowGroupProperty(definition, value.Value)
      
      ' The new key is added before the old one is removed; the earlier check guarantees that this
      ' Add cannot hit a duplicate.
      Me._propertyValues.Add(newIdentity.Key, newValue)
      
      Me._propertyValues.Remove(oldIdentity.Key)
      ' A local definition moves to the new key only if the old key had one. Otherwise Write keeps
      ' the value only when the new key is defined through the classification chain.
      If Me._propertyDefinitions.ContainsKey(oldIdentity.Key) Then
        Me._propertyDefinitions.Remove(oldIdentity.Key)
        Me._propertyDefinitions.Add(newIdentity.Key, definition)
      End If
      Return True
    End If
  End Function
  
  Public Function RemoveValue(identity As IdentityBase) As Boolean
    
    ' Only the stored value is removed; the definition remains, so the property still appears in
    ' enumeration without a value.
    If Me._propertyValues.Remove(identity.Key) Then
      Return True
    Else
      Return False
    End If
  End Function
  
  Default Public ReadOnly Property Item(identity As IdentityBase) As RowGroupProperty
    Get
      ' Delegates to the key-based indexer; returns Nothing when the key is neither defined nor
      ' set.
      Return Me.Item(identity.Key)
    End Get
  End Property
  
  Default Public ReadOnly Property Item(key As IdentityKey) As RowGroupProperty
    Get
      
      Dim p As RowGroupProperty = Nothing
      ' Rebuilds the full merged map for every lookup, so each call costs a walk of the whole
      ' classification chain.
      If Me.GetProperties().TryGetValue(key, p) Then
        Return p
      Else
        
        Return Nothing
      End If
    End Get
  End Property
  
  Public ReadOnly Property Contains(key As IdentityKey) As Boolean
    Get
      ' Checks definitions only, local first and then inherited; a stored value alone does not
      ' count.
      If Me._propertyDefinitions.ContainsKey(key) Then
        Return True
      ElseIf Not Me._parent.HasClassification Then
        Return False
      Else
        Return Me.ContainsInherited(Me._parent.Classification, key)
      End If
    End Get
  End Property
  
  Public ReadOnly Property ContainsLocal(item As IdentityKey) As Boolean
    Get
      Return Me._propertyDefinitions.ContainsKey(item)
    End Get
  End Property
  
  Public ReadOnly Property Count As Integer
    Get
      ' Counts merged entries, including definitions that have no value. With local definition C,
      ' inherited A and B, and a value set for A, the count is 3.
      Return Me.GetProperties().Count
    End Get
  End Property
  
  Public ReadOnly Property First As RowGroupProperty
    Get
      
      ' Returns the first entry in the rebuilt map's enumeration order, or Nothing when no
      ' property is defined or set.
      Dim p As Dictionary(Of IdentityKey, RowGroupProperty) = Me.GetProperties()
      If p Is Nothing Then
        
        Return Nothing
      Else
        If p.Count = 0 Then
          
          Return Nothing
        Else
          
          Dim pair As KeyValuePair(Of IdentityKey, RowGroupProperty) = CType(p, IEnumerable(Of KeyValuePair(Of IdentityKey, RowGroupProperty))).First()
          
          Return pair.Value
        End If
      End If
    End Get
  End Property

    Public ReadOnly Property IsInherited(item As RowGroupProperty) As Boolean
      Get
        
        ' True whenever no local definition exists, even if no inherited definition exists either.
        Return Not Me._propertyDefinitions.ContainsKey(item.Definition.Identity.Key)
      End Get
    End Property
  
  ''' <summary>
  ''' Holt die Definition einer Eigenschaft. Hierbei werden auch Definition geholt, die durch die Klasseneigenschaftne bekannt sind.
  ''' </summary>
  Public Function TryGetPropertyDefinition(identityKey As String, ByRef definition As RowGroupPropertyDefinition) As Boolean
    
    Dim identity As IdentityBase = Nothing
    If Not Me._parent.Model.Cube.Identities.TryGetValue(identityKey, identity) Then
      
      Return False
    Else
      ' When False is returned, the ByRef argument is left as the caller passed it.
      Return Me.TryGetPropertyDefinition(identity, definition)
    End If
  End Function
  
  ''' <summary>
  ''' Holt die Definition einer Eigenschaft. Hierbei werden auch Definition geholt, die durch die Klasseneigenschaftne bekannt sind.
  ''' </summary>
  Public Function TryGetPropertyDefinition(identity As IdentityBase, ByRef definition As RowGroupPropertyDefinition) As Boolean
    
    Dim result As Boolean
    Dim _definition As RowGroupPropertyDefinition
    
    _definition = Nothing
    
    ' Follows the same local-then-inherited order as TrySetValue, so both resolve the same
    ' definition for a key.
    If Not Me._propertyDefinitions.TryGetValue(identity.Key, _definition) Then
      
      If Me._parent.HasClassification Then
        
        _definition = GetInheritedDefinition(Me._parent.Classification, identity)
        If _definition IsNot Nothing Then
          
          definition = _definition
          
          result = True
          
        Else
          result = False
        End If
      Else
        result = False
      End If
    Else
      definition = _definition
      result = True
    End If
    Return result
  End Function
  
  ''' <summary>
  ''' Prüft, ob eine Eigenschaft beim Klassifizierungselement <paramref name="classification"/> selbst oder beim übergeordneten Element definiert ist.
  ''' </summary>
  Private Function ContainsInherited(classification As ClassificationBase, key As IdentityKey) As Boolean
    
    Dim category As RowGroupCategory
    
    category = Nothing
    ' Checks the given classification's category first and recurses to the parent only on a miss,
    ' so the nearest match is found first.
    If Me._parent.Model.GroupCategories.TryGetCategory(classification, category) AndAlso category.Properties.Contains(key) Then
      
      Return True
    ElseIf Not classification.HasParent Then
      
      Return False
    Else
      Return Me.ContainsInherited(classification.Parent, key)
    End If
  End Function
  
  ''' <summary>
  ''' Holt die Definition einer Eigenschaft vom Klassifizierungselement <paramref name="classification"/> selbst oder vom übergeordneten Element.
  ''' </summary>
  Private Function GetInheritedDefinition(classification As ClassificationBase, identity As IdentityBase) As RowGroupPropertyDefinition
    Dim c As RowGroupPropertyDefinition
    Dim category As RowGroupCategory = Nothing
    
    ' A classification without a registered category is skipped, and the search continues at its
    ' parent.
    If Me._parent.Model.GroupCategories.TryGetCategory(classification, category) AndAlso category.Properties.Contains(identity.Key) Then
      
      c = category.Properties(identity.Key)
    ElseIf classification.HasParent Then
      
      c = GetInheritedDefinition(classification.Parent, identity)
    Else
      
      c = Nothing
    End If
    Return c
  End Function

  Private Sub CollectInheritedProperties(ByVal classification As ClassificationBase, ByVal map As Dictionary(Of IdentityKey, RowGroupProperty))
    
    Dim c As RowGroupCategory
    
    c = Nothing
    
    ' Recursing before adding means the root's definitions enter the map first. Descendants then
    ' overwrite them: if both the root and its child define key A, the child's definition remains.
    If classification.HasParent Then
      
      Me.CollectInheritedProperties(classification.Parent, map)
    End If
    Dim d As RowGroupPropertyDefinition
    Dim e As RowGroupProperty
    
    
    If Me._parent.Model.GroupCategories.TryGetCategory(classification, c) Then
      For Each d In c.Properties
        ' Each inherited definition becomes a new property without a value; stored values replace
        ' these later in GetProperties.
        e = New RowGroupProperty(d)
        If map.ContainsKey(d.Identity.Key) Then
          
          map(d.Identity.Key) = e
        Else
          
          map.Add(d.Identity.Key, e)
        End If
      Next
    End If
  End Sub
  
  ''' <summary>
  ''' Merges the sources in order of increasing priority: inherited definitions, then local
  ''' definitions, then stored values. With root A, B, child B, local C and a stored value for A,
  ''' the result is A with its value, B from the child and C from the local definitions.
  ''' </summary>
  Private Function GetProperties() As Dictionary(Of IdentityKey, RowGroupProperty)
    
    Dim map As Dictionary(Of IdentityKey, RowGroupProperty)
    
    map = New Dictionary(Of IdentityKey, RowGroupProperty)
    
    If Me._parent.HasClassification Then
      
      Me.CollectInheritedProperties(Me._parent.Classification, map)
    End If
    Dim definition As RowGroupPropertyDefinition
    Dim [property] As RowGroupProperty
    
    
    For Each entry As KeyValuePair(Of IdentityKey, RowGroupPropertyDefinition) In Me._propertyDefinitions
      
      definition = entry.Value
      
      [property] = New RowGroupProperty(definition)
      If map.ContainsKey(definition.Identity.Key) Then
        
        map(definition.Identity.Key) = [property]
      Else
        
        map.Add(definition.Identity.Key, [property])
      End If
    Next
    
    
    For Each entry As KeyValuePair(Of IdentityKey, RowGroupProperty) In Me._propertyValues
      
      ' Stored values replace the value-less entries and also add keys that have no definition at
      ' all.
      map(entry.Key) = entry.Value
    Next
    Return map
  End Function
  
  Public Function GetEnumerator() As IEnumerator(Of RowGroupProperty) Implements IEnumerable(Of RowGroupProperty).GetEnumerator
    
    ' Enumerates a freshly built map, so changing the collection during enumeration does not
    ' invalidate the enumerator.
    Return Me.GetProperties().Values.GetEnumerator()
  End Function

  Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Me.GetEnumerator()
  End Function

  #Region "Disposed-Pattern"

  Friend Sub Dispose()
    
    ' Repeated calls do nothing; local definitions are kept, and only the values and the parent
    ' reference are released.
    If Not Me.IsDisposed Then
      Me._propertyValues = Nothing
      Me._parent = Nothing
      Me._isDisposed = True
    End If
  End Sub
  
  Public ReadOnly Property IsDisposed As Boolean
    Get
      Return Me._isDisposed
    End Get
  End Property
  
  Private Sub CheckDisposed()
    ' Uses the runtime type's full name as the object name in the exception.
    If Me.IsDisposed Then
      Throw New ObjectDisposedException(Me.GetType().FullName)
    End If
  End Sub

  #End Region
End Class
End Namespace
