Imports System.Collections.ObjectModel
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization

Namespace Identification
	''' <summary>
	''' A collection of metadata items: key-value pairs.
	''' </summary>
	Public Class MetadataCollection
		Implements IEnumerable(Of MetadataItem)

		''' <summary>
		''' Holds one item per key, using the default comparer, so keys are case-sensitive.
		''' </summary>
		Private _metadata As Dictionary(Of String, MetadataItem)

		''' <summary>
		''' Name of the item (set with SetItem(name), tested with Contains(name)) that marks an identity as carrying
		''' the common-language element items (013 Identities); named after the member.
		''' </summary>
		Public Const ElementLanguageCommon As String = "ElementLanguageCommon"

#Region "Constructors"

		' Create empty metadata collection.
		Public Sub New()
			_metadata = New Dictionary(Of String, MetadataItem)()
		End Sub

		''' <summary>
		''' Reads what Serialize wrote, with the same All flag.
		''' </summary>
		Friend Sub New(ByVal sectionReader As StreamSectionReader, ByVal All As Boolean)
			Me.New()
			Dim count As Integer = sectionReader.ReadInt32()
			For i As Integer = 0 To count - 1
				If All Then
					Me.SetItem(sectionReader.ReadCachedString(), sectionReader.ReadCachedString())
				Else
					Me.SetItem(sectionReader.ReadString(), sectionReader.ReadString())
				End If
			Next
		End Sub

#End Region


#Region "Properties"

		''' <summary>
		''' Gets an officially read-only version of this collection as a list of metadata items.
		''' </summary>
		''' <value>The readonly collection.</value>
		Public ReadOnly Property Items() As ReadOnlyCollection(Of MetadataItem)
			Get
				' Values are copied into a new list, so the view is a snapshot that does not
				' follow later adds or removals.
				Dim l = New List(Of MetadataItem)(_metadata.Values)
				Return l.AsReadOnly()

			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="MetadataItem"/> with the specified key.
		''' </summary>
		''' <value></value>
		Default Public ReadOnly Property Item(ByVal key As String) As MetadataItem
			Get
				' Null keys return Nothing instead of reaching the dictionary, which would throw
				' on a null key.
				If key Is Nothing Then
					Return Nothing
				End If

				Dim value As MetadataItem = Nothing

				If (Me._metadata.TryGetValue(key, value)) Then
					Return value

				Else
					Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Determines whether the collection contains an item with the specified key.
		''' </summary>
		''' <value><c>true</c> if the collection contains an item with the specified key; otherwise, <c>false</c>.</value>
		Public ReadOnly Property Contains(ByVal key As String) As Boolean
			Get
				If key Is Nothing Then
					Return False
				End If

				Return _metadata.ContainsKey(key)
			End Get
		End Property

		''' <summary>
		''' Determines whether the collection contains an item with the specified key and value.
		''' </summary>
		''' <value><c>true</c> if the collection contains an item with the specified key and value; otherwise, <c>false</c>.</value>
		Public Function ContainsValue(ByVal key As String, ByVal value As String) As Boolean
			Dim currVal As String = String.Empty

			' A null or blank search value never matches, even when the stored value is blank.
			If String.IsNullOrWhiteSpace(value) Then
				Return False
			End If

			If Not TryGetValue(key, currVal) Then
				Return False
			End If

			' Both sides are trimmed and compared ignoring case, so " Yes " matches a stored
			' "yes".
			Return value.Trim().Equals(currVal.Trim(), StringComparison.OrdinalIgnoreCase)
		End Function

		''' <summary>
		''' Determines whether the collection contains an item with the specified key, and if so, puts the value to value parameter.
		''' </summary>
		''' <returns><c>true</c> if the collection contains an item with the specified key; otherwise, <c>false</c>.</returns>
		Public Function TryGetValue(ByVal key As String, ByRef value As String) As Boolean
			Dim valueObj As MetadataItem = Nothing

			If key Is Nothing Then
				Return False
			End If

			If (Me._metadata.TryGetValue(key, valueObj)) Then
				value = valueObj.Value
				Return True

			End If

			' value is left untouched when the key is missing.
			Return False
		End Function

		''' <summary>
		''' Adds an item to the collection (if item with specified key already exists, replaces it).
		''' </summary>
		''' <param name="key">Key.</param>
		'''<remarks>Value is set to empty string.</remarks>
		Public Sub SetItem(ByVal key As String)
			SetItem(key, String.Empty)
		End Sub

		''' <summary>
		''' Adds an item to the collection (if item with specified key already exists, replaces it).
		''' </summary>
		''' <param name="key">Key.</param>
		''' <param name="value">Value.</param>
		Public Sub SetItem(ByVal key As String, ByVal value As String)
			If key Is Nothing Then
				Return
			End If

			' A new item object replaces any stored one, so items fetched earlier keep the old
			' value.
			Dim item = New MetadataItem(key, value)

			If (_metadata.ContainsKey(key)) Then
				_metadata(key) = item
			Else
				_metadata.Add(key, item)
			End If
		End Sub

		''' <summary>
		''' Removes the item with the specified key from the collection. 
		''' </summary>
		''' <returns>true if the item is successfully found and removed; otherwise, false. 
		''' This method returns false if key is not found in the collection.</returns>
		Public Function RemoveItem(ByVal key As String) As Boolean
			If key Is Nothing Then
				Return False
			End If

			Return _metadata.Remove(key)
		End Function

		''' <summary>
		''' Clears the items.
		''' </summary>
		Public Sub ClearItems()
			_metadata.Clear()
		End Sub

		''' <summary>
		''' Gets the number of stored metadata items.
		''' </summary>
		''' <value>The count.</value>
		Public ReadOnly Property Count() As Integer
			Get
				Return _metadata.Count
			End Get
		End Property

		''' <summary>
		''' Copies the other MetadataCollection to this collection (overrides all items).
		''' </summary>
		''' <param name="other">The other <c>MetadataCollection</c>.</param>
		Public Sub CopyFrom(ByVal other As MetadataCollection)
			' A new dictionary replaces the old one, so keys missing from other are dropped. Items
			' are rebuilt through SetItem, so no item object is shared with other.
			_metadata = New Dictionary(Of String, MetadataItem)(other._metadata.Count)

			For Each item As MetadataItem In other
				SetItem(item.Key, item.Value)
			Next
		End Sub

		''' <summary>
		''' Creates read-only copy of this collection.
		''' </summary>
		Public Function AsReadOnly() As MetadataReadonlyCollection
			Return New MetadataReadonlyCollection(Me)
		End Function

#End Region

#Region "Internal methods"

		''' <summary>
		''' The count goes first so a reader knows how many pairs follow. Each pair is written as
		''' key then value, in dictionary enumeration order. All only selects which writer call is
		''' used for both strings: the cube's string numbers, or the text itself.
		''' </summary>
		Friend Sub Serialize(ByVal sectionWriter As StreamSectionWriter, ByVal All As Boolean)
			sectionWriter.WriteInt32(_metadata.Count)

			For Each item As MetadataItem In _metadata.Values
				If All Then
					sectionWriter.WriteCoupledString(item.Key)
					sectionWriter.WriteCoupledString(item.Value)
				Else
					sectionWriter.WriteString(item.Key)
					sectionWriter.WriteString(item.Value)
				End If
			Next
		End Sub

#End Region

#Region "IEnumerable(Of MetadataItem)"

		Public Function GetEnumerator() As IEnumerator(Of MetadataItem) Implements IEnumerable(Of MetadataItem).GetEnumerator
			' This enumerates the live dictionary. Changing the collection during enumeration
			' makes the enumerator throw InvalidOperationException.
			Return _metadata.Values.GetEnumerator()

		End Function

		Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Me.GetEnumerator()

		End Function

#End Region

	End Class
End Namespace
