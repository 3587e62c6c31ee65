Imports Belritro.Simplebim.Developer.Core.DataCube
Imports System.Collections.ObjectModel
Imports Belritro.Lorrevan.Developer.Core.DataCube.Serialization
Imports Belritro.Lorrevan.Developer.Core
Imports Belritro.Lorrevan.Developer.Core.DataCube.Identification


Namespace Global.Belritro.Lorrevan.Developer.Core.DataCube.Identification


  ''' <summary>
  ''' Collects metadata of an entity.
  ''' </summary>
  Public Class MetadataCollection
    Implements IEnumerable(Of MetadataItem)
    ''' <summary>
    ''' Holds one item per key, stored under that item's own Key. Keys are compared case-sensitively
    ''' by the default string comparer.
    ''' </summary>
    Private _dictionary As Dictionary(Of String, MetadataItem)

    Public Sub New()
      _dictionary = New Dictionary(Of String, MetadataItem)()
    End Sub

#Region "SERIALIZATION"

    ''' <summary>
    ''' Loading Metadata from *.sb file.
    ''' </summary>
    ''' <param name="reader">Reader.</param>
    ''' <param name="useLookups">Whether keys and values were written as lookups.</param>
    Friend Sub Read(reader As StreamSectionReader, useLookups As Boolean)
      ' Skip version number.
      reader.ReadVersionNumber()

      ' Read section's length.
      Dim noOfEntries As Integer = reader.ReadNextSectionLength

      ' Read data.
      For i As Integer = 0 To noOfEntries - 1
        ' Each entry is a key and then a value, in the encoding Write chose.
        If useLookups Then
          Me.SetItem(CStr(reader.ReadNextLookup()), CStr(reader.ReadNextLookup()))
        Else
          Me.SetItem(reader.ReadNextString(), reader.ReadNextString())
        End If
      Next
    End Sub

    ''' <summary>
    ''' Dumping Metadata into *.sb file.
    ''' </summary>
    ''' <param name="writer">Writer.</param>
    ''' <param name="useLookups">Whether keys and values are written as lookups.</param>
    Friend Sub Write(writer As StreamSectionWriter, useLookups As Boolean)

      ' Writing section's length.
      writer.WriteNextSectionLength(Me._dictionary.Count)

      ' Writing data.
      For Each lu As MetadataItem In Me._dictionary.Values
        ' The count is written first, then a key and a value for each entry. The reader must
        ' expect the same encoding, lookups or plain strings, that was chosen here.
        If useLookups Then
          writer.WriteNextLookup(lu.Key)
          writer.WriteNextLookup(lu.Value)
        Else
          writer.WriteNextString(lu.Key)
          writer.WriteNextString(lu.Value)
        End If
      Next
    End Sub

    ''' <summary>
    ''' Dumping Metadata into *.sb file.
    ''' </summary>
    ''' <param name="writer">Writer.</param>
    ''' <param name="useLookups">Whether keys and values are written as lookups.</param>
    Friend Sub WriteItems(writer As StreamSectionWriter, useLookups As Boolean)

      ' Writing section's length.
      writer.WriteNextSectionLength(Me._dictionary.Count)

      ' Writing data.
      For Each lu As MetadataItem In Me._dictionary.Values
        If useLookups Then
          writer.WriteNextLookup(lu.Key)
          writer.WriteNextLookup(lu.Value)
        Else
          writer.WriteNextString(lu.Key)
          writer.WriteNextString(lu.Value)
        End If
      Next
    End Sub

#End Region

#Region "PROPERTIES"

    Public ReadOnly Property Items As ReadOnlyCollection(Of MetadataItem)
      Get
        ' Returns a snapshot copy, so later changes to the collection do not show in a list
        ' already returned.
        Return New List(Of MetadataItem)(Me._dictionary.Values).AsReadOnly()
      End Get
    End Property

#End Region

#Region "ITEM GETTERS"

    ''' <summary>
    ''' Gets item from DataCubeMetadata.
    ''' </summary>
    ''' <param name="key"></param>
    Default Public ReadOnly Property Item(ByVal key As String) As MetadataItem
      Get
        Dim result As MetadataItem = Nothing
        ' Returns Nothing, not an exception, for a null or unknown key.
        If key Is Nothing Then
          Return Nothing
        End If

        Dim lookups As MetadataItem = Nothing
        If Me._dictionary.TryGetValue(key, lookups) = False Then
          Return Nothing
        End If

        ' OK, we found it.
        result = DirectCast(lookups, MetadataItem)

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Returns existence of key.
    ''' </summary>
    ''' <param name="key"></param>
    Public ReadOnly Property Contains(ByVal key As String) As Boolean
      Get
        If (key Is Nothing) Then
          Return False
        End If
        Return Me._dictionary.ContainsKey(key)
      End Get
    End Property

    ''' <summary>
    ''' Returns whether the value exists.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Function ContainsValue(ByVal key As String, ByVal value As String) As Boolean
      Dim readValue As String = String.Empty
      If String.IsNullOrWhiteSpace(value) Then
        Return False
      End If
      ' Both sides are trimmed and compared ignoring case, so a stored " Steel " matches "steel".
      ' A null or blank value never matches.
      Return Me.TryGetValue(key, readValue) AndAlso String.Equals(readValue.Trim(), value.Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns value based on key.
    ''' </summary>
    ''' <param name="key">Key of metadata item.</param>
    ''' <param name="value">Value of metadata item.</param>
    ''' <returns>Returns value based on key.</returns>
    Public Function TryGetValue(ByVal key As String, ByRef value As String) As Boolean

      Dim result As Boolean

      Dim lu As MetadataItem = Nothing
      If key Is Nothing Then
        Return False
      End If

      ' On a miss, value is left as the caller passed it.
      If Me._dictionary.TryGetValue(key, lu) = False Then
        Return False
      End If

      ' If lookup found, then its value has to been found.
      value = lu.Value
      result = True

      Return result
    End Function

    ''' <summary>
    ''' Returns value based on key.
    ''' </summary>
    ''' <param name="key">Key of metadata item.</param>
    ''' <param name="value">Value of metadata item.</param>
    ''' <returns>Returns value based on key.</returns>
    Public Function TryGetValue(ByVal key As String, ByRef value As Double) As Boolean
      Dim tempString As String = Nothing
      Dim tempSuccess As Boolean = Me.TryGetValue(key, tempString)
      If Not tempSuccess Then
        Return False
      End If

      ' Returns False both when the key is missing and when the stored text is not a number.
      Return Application.TryGetDoubleFromString(tempString, value)
    End Function
#End Region

#Region "SETTERS"

    ''' <summary>
    ''' Adds empty metadata entry.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <remarks>This sets a metadata with an empty value if the metadata doesn't exist.</remarks>
    Public Sub SetItem(ByVal key As String)
      ' AddOrReplaceItem overwrites, so an existing key also has its value reset to empty.
      Me.SetItem(key, String.Empty)
    End Sub

    ''' <summary>
    ''' Sets metadata from double.
    ''' </summary>
    ''' <param name="key">Key.</param>
    ''' <param name="value">Value.</param>
    ''' <remarks>Rather than using tuples for passing key-value combo we prefer
    ''' using 2 parameters for backward compatibility. </remarks>
    Public Sub SetItem(ByVal key As String, ByVal value As Double)
      ' The value is stored in invariant culture, so reading it back with the Double TryGetValue
      ' does not depend on the current culture.
      Me.SetItem(key, Application.EncodeDoubleAsStringInvariantCulture(value))
    End Sub

    ''' <summary>
    ''' Sets metadata from string.
    ''' </summary>
    ''' <param name="key">Key.</param>
    ''' <param name="value">Value.</param>
    ''' <remarks>Rather than using tuples for passing key-value combo we prefer
    ''' using 2 parameters for backward compatibility. </remarks>
    Public Sub SetItem(ByVal key As String, ByVal value As String)
      Dim m As MetadataItem = Nothing
      ' A null key is ignored without raising an error, because a Dictionary cannot hold a null
      ' key.
      If key IsNot Nothing Then
        m = New MetadataItem(key, value)
        Me.AddOrReplaceItem(m)
      End If
    End Sub

    ''' <summary>
    ''' For bypassing Double.Encode()
    ''' </summary>
    ''' <param name="item">DataCubeMetadataItem.</param>
    Public Sub SetItem(ByVal item As MetadataItem)
      ' A null item throws NullReferenceException here.
      Me.AddOrReplaceItem(DirectCast(item.Clone(), MetadataItem))
    End Sub

    Private Sub AddOrReplaceItem(ByVal item As MetadataItem)

      ' The last write for a key wins, and the entry count stays the same on replace.
      If Me._dictionary.ContainsKey(item.Key) Then
        Me._dictionary(item.Key) = item
      Else
        Me._dictionary.Add(item.Key, item)
      End If

    End Sub

    ''' <summary>
    ''' Remove metadata item based on key from metadata collection.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns>Returns true if successfully removed, otherwise false.</returns>
    Public Function RemoveItem(ByVal key As String) As Boolean
      '' input validation.
      If key Is Nothing Then
        Return False
      End If

      ' Returns False when the key is not present.
      Return Me._dictionary.Remove(key)
    End Function

    ''' <summary>
    ''' Delete all item from metadata collection.
    ''' </summary>
    Public Sub ClearItems()
      ' Remove all records from entity's metadata dictionary.
      Me._dictionary.Clear()
    End Sub

#End Region

    Public ReadOnly Property Count As Integer
      Get
        Return Me._dictionary.Count
      End Get
    End Property

    Public Sub CopyFrom(ByVal other As MetadataCollection)
      ' Replaces the dictionary instead of clearing it, so any enumerator already open on this
      ' collection keeps walking the old entries.
      Me._dictionary = New Dictionary(Of String, MetadataItem)(other._dictionary.Count)
      Using enumerator As IEnumerator(Of MetadataItem) = other.GetEnumerator
        While enumerator.MoveNext
          Dim current As MetadataItem = enumerator.Current
          ' Goes through SetItem so each entry becomes a new MetadataItem built from key and
          ' value, rather than sharing the other collection's instances.
          Me.SetItem(current.Key, current.Value)
        End While
      End Using
    End Sub

    Public Function AsReadOnly() As MetadataReadonlyCollection
      Return New MetadataReadonlyCollection(Me)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of MetadataItem) Implements IEnumerable(Of MetadataItem).GetEnumerator
      ' This is a live view of the stored items: adding, replacing or removing an item while
      ' enumerating throws InvalidOperationException.
      Return Me._dictionary.Values.GetEnumerator
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return Me.GetEnumerator
    End Function

  End Class
End Namespace
