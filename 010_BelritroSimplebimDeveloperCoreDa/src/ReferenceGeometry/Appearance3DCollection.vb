Imports System.Drawing
Imports Belritro.Simplebim.Developer.Core.DataCube.Serialization

Namespace ReferenceGeometry

	''' <summary>
	''' Represents a collection of <see cref="Appearance3D"/> objects.
	''' </summary>
	Public NotInheritable Class Appearance3DCollection
		Implements IEnumerable(Of Appearance3D)

#Region "Constructors and deserialization"

		''' <summary>
		''' Creates a new instance of the <see cref="Appearance3DCollection"/> class.
		''' </summary>
		''' <param name="parent">The parent <see cref="Cube"/> object.</param>
		Friend Sub New(ByVal parent As Cube)
			MyBase.New()
			' The parent cube is handed to every Appearance3D created by Add, and Serialize reads
			' the override and null appearance keys from it.
			Me.parentCube = parent
			dic = New Dictionary(Of String, Appearance3D)()
		End Sub

		''' <summary>Reads the appearances of a cube stream of the current layout (section 61, Cube's stream constructor).</summary>
		Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal streamVersion As String)
			Me.New(parent, reader, CubeStreamObjectType.Apperance3DCollection)
		End Sub

		''' <summary>Reads the appearances of a cube stream section of the given type; a State section holds the older format.</summary>
		Friend Sub New(ByVal parent As Cube, ByVal reader As StreamSectionReader, ByVal section As CubeStreamObjectType)
			Me.New(parent)
			If section = CubeStreamObjectType.State Then
				DeserializeLegacy(reader)
			Else
				Deserialize(reader, CType(section, Cube.SectionType), False)
			End If
		End Sub

		''' <summary>
		''' Deserialization of the <see cref="Appearance3D"/> objects.
		''' </summary>
		''' <param name="reader">The input.</param>
		''' <param name="context">The context.</param>
		Friend Sub Deserialize(ByVal reader As StreamSectionReader, ByVal context As Cube.SectionType, Optional ByVal skipKeys As Boolean = True)
			Dim instanceCount As Integer = reader.ReadInt32()

			For i As Integer = 1 To instanceCount

				Dim nextKey As String = reader.ReadString()

				' An Appearance3D instance
				Dim instance As New Appearance3DInfo(reader, context)

				' The instance was read before this check, so a repeated key still uses up its
				' bytes and the next record starts in the right place. For a non-blank key that is
				' already present, the earlier item is kept and the new one is dropped.
				If Not Me.ContainsKey(nextKey) Then
					Me.Add(nextKey, instance)
				End If
			Next

			' Keys of the override and null appearances
			' These two strings are read only to move past them, in the same order Serialize
			' writes them. Leaving them unread would leave the reader short of the end of this
			' section, unless the caller reads them (the cube's stream constructor applies them).
			If skipKeys Then
				reader.ReadString()
				reader.ReadString()
			End If
		End Sub

		''' <summary>
		''' Deserialization of the <see cref="Appearance3D"/> objects stored in the older format.
		''' </summary>
		''' <param name="reader">The input.</param>
		Friend Sub DeserializeLegacy(ByVal reader As StreamSectionReader)
			Dim instanceCount As Integer = reader.ReadInt32()

			For i As Integer = 1 To instanceCount

				Dim nextKey As String = reader.ReadString()

				' Each older record is laid out as: key, colour flag, three colour bytes only when
				' the flag is set, transparency flag, then a Double only when that flag is set.
				' The reads must keep this order.
				Dim hasColor As Boolean = reader.ReadBoolean()
				Dim red, green, blue As Byte
				If hasColor Then
					red = reader.ReadByte()
					green = reader.ReadByte()
					blue = reader.ReadByte()
				End If

				Dim hasTransparency As Boolean = reader.ReadBoolean()
				Dim transparencyValue As Double
				If hasTransparency Then
					transparencyValue = reader.ReadDouble()
				End If

				' The values are read before the key check, so a repeated key still uses up its
				' record. For a non-blank key already present, the earlier item is kept.
				If Not Me.ContainsKey(nextKey) Then
					' Both operands are plain Booleans, so the non-short-circuit And gives the
					' same result as AndAlso.
					If hasColor And hasTransparency Then
						Me.Add(nextKey, red, green, blue, New Transparency(transparencyValue))
					ElseIf hasColor Then
						Me.Add(nextKey, red, green, blue)
					ElseIf hasTransparency Then
						Me.Add(nextKey, New Transparency(transparencyValue))
					Else
						Me.Add(nextKey)
					End If
				End If
			Next

			' Keys of the override and null appearances
			reader.ReadString()
			' These strings are read only to move past the override and null keys that end the
			' section, as in the current format.
			reader.ReadString()
		End Sub
#End Region

#Region "Serialization"

		''' <summary>
		''' Serialization of the <see cref="Appearance3D"/> objects.
		''' </summary>
		''' <param name="writer">The output.</param>
		''' <param name="models">The collection of <see cref="Belritro.Simplebim.Developer.Core.DataCube.DataModel.Model"/> objects to serialize.</param>
		Friend Sub Serialize(ByVal writer As StreamSectionWriter, ByVal models As Belritro.Simplebim.Developer.Core.DataCube.DataModel.ModelCollection)

			Dim items As List(Of Appearance3D) = New List(Of Appearance3D)()
			' With no models given, every appearance is written. With an empty model collection,
			' no appearance is written, but the count and the two trailing keys still are.
			If models Is Nothing Then
				For Each item As Appearance3D In Me
					items.Add(item)
				Next
			Else
				' Serialize only appearances that are used by given models.
				For Each item As Appearance3D In Me
					' The cube's override and null appearances are written as keys below: they are kept.
					If item Is parentCube.Appearance3DOverride OrElse item Is parentCube.NullAppearance3D Then
						items.Add(item)
						Continue For
					End If
					For Each model In models
						If model.Uses(item) Then
							items.Add(item)
							' Leaving after the first model that uses the item writes each
							' appearance at most once, however many models share it.
							Exit For
						End If
					Next
				Next
			End If

			' Write count
			writer.WriteInt32(items.Count)

			For Each item As Appearance3D In items
				item.Write(writer)
			Next

			' Write keys of the override and null appearances
			writer.WriteString(parentCube.Appearance3DOverride.Key)
			writer.WriteString(parentCube.NullAppearance3D.Key)
		End Sub
#End Region

#Region "Properties"

		''' <summary>
		''' Gets the parent <see cref="Cube"/> object of the <see cref="Appearance3DCollection"/> object.
		''' </summary>
		Private parentCube As Cube

		''' <summary>
		''' Gets the hash for values in the current collection.
		''' </summary>
		Private dic As Dictionary(Of String, Appearance3D)

		''' <summary>
		''' Indicates whether the collection has been disposed.
		''' </summary>
		Private disposed As Boolean
#End Region

#Region "Methods"

		''' <summary>
		''' Adds <paramref name="value"/> to the collection when its key has not been added yet,
		''' otherwise reinitializes the existing item from <paramref name="value"/>.
		''' </summary>
		''' <param name="value">The <see cref="Appearance3D"/> to add.</param>
		''' <returns>Returns <paramref name="value"/>.</returns>
		Private Function EnsureKey(ByVal value As Appearance3D) As Appearance3D
			CheckDisposed()
			Dim key As String = value.Key
			' A new key stores value. For an existing key, the stored instance stays in place and
			' takes its remaining properties from value, so references held elsewhere to the
			' stored item stay valid.
			If Not dic.ContainsKey(key) Then
				dic.Add(key, value)
			Else
				dic(key).AssignDataFrom(value)
			End If
			Return value
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="info">The <see cref="Appearance3DInfo"/> object.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String, ByVal info As Appearance3DInfo) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, info))
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key))
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection using an opaque color.
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="color">The color of the appearance.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String, ByVal color As Color) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, color))
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection using an opaque color.
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="red">The red component of the color of the appearance.</param>
		''' <param name="green">The green component of the color of the appearance.</param>
		''' <param name="blue">The blue component of the color of the appearance.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, red, green, blue))
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection using a transparency.
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="transparency">The transparency of the appearance.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String, ByVal transparency As Transparency) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, transparency))
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="color">The color of the appearance.</param>
		''' <param name="transparency">The transparency of the appearance.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String, ByVal color As Color, ByVal transparency As Transparency) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, color, transparency))
		End Function

		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection.
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="color">The color of the appearance.</param>
		''' <param name="transparencyType">The transparency type, defined by a light transmission factor (LTF) value.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		''' <remarks>See <paramref name="transparencyType"/> to find out what the LTF values mean.</remarks>
		Public Function Add(ByVal key As String, ByVal color As Color, ByVal transparencyType As TransparencyType) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, color, transparencyType))
		End Function


		''' <summary>
		''' Adds an <see cref="Appearance3D"/> instance to the collection using an opaque color.
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D"/> instance key.</param>
		''' <param name="red">The red component of the color of the appearance.</param>
		''' <param name="green">The green component of the color of the appearance.</param>
		''' <param name="blue">The blue component of the color of the appearance.</param>
		''' <param name="transparency">The transparency of the appearance.</param>
		''' <returns>Returns the reference to the new created <see cref="Appearance3D"/> object. 
		''' An existing item with the same key is reinitialized from it instead of being replaced.</returns>
		Public Function Add(ByVal key As String, ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer, ByVal transparency As Transparency) As Appearance3D
			Return EnsureKey(New Appearance3D(parentCube, key, red, green, blue, transparency))
		End Function

		''' <summary>
		''' Tries to find an <see cref="Appearance3D"/> with given key in the collection. <br/>
		''' <br/>
		''' Use <see cref="Count"/> property to get total number of objects and 
		''' <see cref="Item(String)"/> to get object with specific <see cref="Appearance3D.Key"/>.
		''' </summary>
		''' <param name="key">The <see cref="Appearance3D.Key"/> property.</param>
		''' <param name="item">Returns the search result.</param>
		''' <returns>Returns true if an object was to be found. Returns false and item is set to nothing otherwise.</returns>
		Public Function TryGetItem(ByVal key As String, ByRef item As Appearance3D) As Boolean
			' Dictionary.TryGetValue sets item to Nothing on a miss and throws
			' ArgumentNullException for a Nothing key.
			Return dic.TryGetValue(key, item)
		End Function

		''' <summary>
		''' Tries to find an <see cref="Appearance3D"/> with given color and transparency in the collection. <br/>
		''' <br/>
		''' Use <see cref="Count"/> property to get total number of objects and 
		''' <see cref="Item(String)"/> to get object with specific <see cref="Appearance3D.Key"/>.
		''' </summary>
		''' <param name="color">The color.</param>
		''' <param name="transparency">The tranparency.</param>
		''' <param name="value">Returns the search result.</param>
		''' <returns>Returns true if an object was to be found. Returns false otherwise.</returns>
		Public Function TryGetItem(ByVal color As Color, ByVal transparency As Transparency, ByRef value As Appearance3D) As Boolean
			' The probe sets every field except colour and transparency to Nothing. Whether an
			' item matches therefore depends on how Appearance3DInfo.Equals treats those fields.
			Dim info As New Appearance3DInfo(color, transparency, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Return Me.TryGetItem(info, value)
		End Function

		''' <summary>
		''' Tries to find an <see cref="Appearance3D"/> with given color in the collection. <br/>
		''' <br/>
		''' Use <see cref="Count"/> property to get total number of objects and 
		''' <see cref="Item(String)"/> to get object with specific <see cref="Appearance3D.Key"/>.
		''' </summary>
		''' <param name="color">The color.</param>
		''' <param name="value">Returns the search result.</param>
		''' <returns>Returns true if an object was to be found. Returns false otherwise.</returns>
		Public Function TryGetItem(ByVal color As Color, ByRef value As Appearance3D) As Boolean
			' Only the colour is set. The result depends on how Appearance3DInfo.Equals compares
			' the transparency and the other fields left as Nothing.
			Dim info As New Appearance3DInfo(color, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Return Me.TryGetItem(info, value)
		End Function

		''' <summary>
		''' Tries to find an <see cref="Appearance3D"/> with given transparncy in the collection. <br/>
		''' <br/>
		''' Use <see cref="Count"/> property to get total number of objects and 
		''' <see cref="Item(String)"/> to get object with specific <see cref="Appearance3D.Key"/>.
		''' </summary>
		''' <param name="transparency">The transparency.</param>
		''' <param name="value">Returns the search result.</param>
		''' <returns>Returns true if an object was to be found. Returns false otherwise.</returns>
		Public Function TryGetItem(ByVal transparency As Transparency, ByRef value As Appearance3D) As Boolean
			' Only the transparency is set. The result depends on how Appearance3DInfo.Equals
			' compares the colour and the other fields left as Nothing.
			Dim info As New Appearance3DInfo(Nothing, transparency, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Return Me.TryGetItem(info, value)
		End Function

		''' <summary>
		''' Tries to find an <see cref="Appearance3D"/> with given appearance info in the collection. <br/>
		''' <br/>
		''' Use <see cref="Count"/> property to get total number of objects and 
		''' <see cref="Item(String)"/> to get object with specific <see cref="Appearance3D.Key"/>.
		''' </summary>
		''' <param name="info">The <see cref="Appearance3DInfo"/> object defining the appearance.</param>
		''' <param name="value">Returns the search result.</param>
		''' <returns>Returns true if an object was to be found. Returns false otherwise.</returns>
		Public Function TryGetItem(ByVal info As Appearance3DInfo, ByRef value As Appearance3D) As Boolean
			' This is a linear scan that returns the first match in enumeration order. When more
			' than one item has equal info, which one is returned is not fixed.
			For Each currentItem As Appearance3D In Me
				If currentItem.InternalAppearance.Equals(info) Then
					value = currentItem
					Return True
				End If
			Next
			' On a miss, value keeps whatever the caller passed in. It is not reset here.
			Return False
		End Function
#End Region

#Region "IEnumerable(Of Appearance3D) Implementation"

		''' <summary>
		''' Gets the number of items in the <see cref="Appearance3DCollection"/>.
		''' </summary>
		Public ReadOnly Property Count As Integer
			Get
				' This is the number of distinct keys. Adding an existing key updates that item
				' and leaves the count unchanged.
				Return dic.Count
			End Get
		End Property

		''' <summary>
		''' Gets the <see cref="Appearance3D"/> to with given <paramref name="key"/>.
		''' </summary>
		''' <param name="key">The key to identify the <see cref="Appearance3D"/>.</param>
		''' <returns>The <see cref="Appearance3D"/> identified by the <paramref name="key"/>.</returns>
		Default Public ReadOnly Property Item(ByVal key As String) As Appearance3D
			Get
				' A key that is not present throws KeyNotFoundException. Use TryGetItem or
				' ContainsKey when the key may be absent.
				Return dic(key)
			End Get
		End Property

		''' <summary>
		''' Determines whether the collection contains an <see cref="Appearance3D"/> identified by <paramref name="key"/>.
		''' </summary>
		''' <param name="key">The key to search.</param>
		''' <returns>Returns true if the collection contains an <see cref="Appearance3D"/> identified by <paramref name="key"/>.</returns>
		Public Function ContainsKey(ByVal key As String) As Boolean
			' A Nothing, empty or whitespace key always reports False, even when such a key was
			' stored through Add. This also keeps Nothing away from Dictionary.ContainsKey, which
			' would throw.
			If String.IsNullOrWhiteSpace(key) Then
				Return False
			End If
			Return dic.ContainsKey(key)
		End Function

		''' <summary>
		''' Returns the enumerator used to enumerate the underlying collection.
		''' </summary>
		''' <returns>The enumerator.</returns>
		Public Function GetEnumerator() As IEnumerator(Of Appearance3D) Implements IEnumerable(Of Appearance3D).GetEnumerator
			' This enumerates the dictionary values directly. Adding an item while a caller is
			' enumerating throws InvalidOperationException, and the order is not guaranteed.
			Return dic.Values.GetEnumerator()
		End Function

		''' <summary>
		''' Returns the enumerator used to enumerate the underlying collection.
		''' </summary>
		''' <returns>The enumerator.</returns>
		Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Me.GetEnumerator()
		End Function
#End Region

#Region "Disposing"

		''' <summary>
		''' Releases the <see cref="Appearance3D"/> objects and clears the collection.
		''' </summary>
		Friend Sub Dispose()
			' Items are disposed before the dictionary is cleared, because clearing first would
			' leave nothing to enumerate.
			For Each item As Appearance3D In Me
				item.Dispose()
			Next
			dic.Clear()
			' After this, parentCube is Nothing, so Serialize can no longer read the override and
			' null appearance keys from it.
			parentCube = Nothing
			disposed = True
		End Sub

		''' <summary>
		''' Gets a value indicating whether the collection has been disposed.
		''' </summary>
		Public ReadOnly Property IsDisposed As Boolean
			Get
				Return disposed
			End Get
		End Property

		''' <summary>
		''' Throws an <see cref="ObjectDisposedException"/> when the collection has been disposed.
		''' </summary>
		Private Sub CheckDisposed()
			If IsDisposed Then
				Throw New ObjectDisposedException(Me.GetType().FullName)
			End If
		End Sub
#End Region

	End Class
End Namespace
