Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Identification

	''' <summary>
	''' Represents an item identity collection.
	''' </summary>
	Public Class ItemIdentityCollection
		Implements IEnumerable(Of IdentityBase)

#Region "Fields"

		''' <summary>
		''' The identity cube.
		''' </summary>
		Private _identityCube As IIdentifiable

		''' <summary>
		''' The inner dictionary.
		''' </summary>
		Private _innerDictionary As Dictionary(Of Integer, IdentityBase)

		''' <summary>
		''' The source identity.
		''' </summary>
		Private _sourceIdentity As IdentityBase

		''' <summary>
		''' A value indicating whether this instance is disposed.
		''' </summary>
		Private _isDisposed As Boolean

#End Region

#Region "Constructors"

		''' <summary>
		''' Initializes a new instance of the <see cref="ItemIdentityCollection" /> class.
		''' </summary>
		''' <param name="parentCube">The parent.</param>
		Friend Sub New(parentCube As IIdentifiable)

			'---- check arguments
			Debug.Assert(Not (parentCube Is Nothing))

			'---- set members
			_identityCube = parentCube
			' Keyed by identity KeyValue, so each key can appear only once. Add returns False on a
			' duplicate without consulting the cube.
			_innerDictionary = New Dictionary(Of Integer, IdentityBase)()

		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Gets the parent.
		''' </summary>
		Friend ReadOnly Property Parent As Cube
			Get
				' Resolved through the current atomic cube on each call, so after SetParent it
				' reflects the new parent.
				Return _identityCube.IdentityCube
			End Get
		End Property

		''' <summary>
		''' Gets the model.
		''' </summary>
		Friend ReadOnly Property Model As Model
			Get
				' Also resolved through the current atomic cube on each call.
				Return _identityCube.IdentityModel
			End Get
		End Property

		''' <summary>
		''' Sets the parent identity cube.
		''' </summary>
		''' <param name="parentCube">The parent.</param>
		Friend Sub SetParent(parentCube As IIdentifiable)

			'---- set members
			_identityCube = parentCube

		End Sub

		''' <summary>
		''' Gets the count of elements.
		''' </summary>
		Public Overloads ReadOnly Property Count As Integer
			Get

				'---- return count of elements
				Return _innerDictionary.Count

			End Get
		End Property

		''' <summary>
		''' Gets the identity item with the specified key.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(key As String) As IdentityBase
			Get

				' The -1 is always overwritten by TryGetValue. If the cube knows the key but this
				' item does not hold it, the integer indexer throws KeyNotFoundException rather
				' than returning Nothing.
				Dim identityKeyValue As Integer = -1

				'---- check members
				CheckDisposed()

				'---- search in the parent identity collection with
				'---- the same key string
				If (_identityCube.IdentityCube.Identities.TryGetKeyValue(key,
																									identityKeyValue)) Then

					'---- return the corresponding identity item
					Return Me(identityKeyValue)

				Else

					'---- return nothing
					Return Nothing

				End If

			End Get
		End Property

		''' <summary>
		''' Gets the identity item with the specified key.
		''' </summary>
		Default Public Overloads ReadOnly Property Item(key As IdentityKey) As IdentityBase
			Get

				'---- return identity item with the identityKey = key.Value
				Return Me(key.Value)

			End Get
		End Property

		''' <summary>
		''' Gets the identity item with the specified identity key value.
		''' </summary>
		Default Friend Overloads ReadOnly Property Item(identityKeyValue As Integer) As IdentityBase
			Get

				'---- return member
				Return _innerDictionary(identityKeyValue)

			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Adds an identity element in the collection.
		''' </summary>
		''' <param name="key">The key string.</param>
		''' <returns>The value indicating whether the identity is added.</returns>
		Public Function Add(key As String) As Boolean

			' The key string is resolved against the cube-wide identity collection. A key the cube
			' does not know returns False without touching this collection.
			Dim identityItem As IdentityBase = Nothing

			'---- search in the parent identity collection with
			'---- the same key string
			If (_identityCube.IdentityCube.Identities.TryGetValue(key, identityItem)) Then

				'---- add the corresponding identity item
				Return Add(identityItem)

			Else

				'---- return false
				Return False

			End If

		End Function

		''' <summary>
		''' Adds an identity element in the collection.
		''' </summary>
		''' <param name="key">The identity key.</param>
		''' <returns>The value indicating whether the identity is added.</returns>
		Public Function Add(key As IdentityKey) As Boolean

			'---- return identity item with the identityKey = key.Value
			Return Add(key.Value)

		End Function

		''' <summary>
		''' Adds an identity element in the collection.
		''' </summary>
		''' <param name="identityKeyValue">The identity key value.</param>
		''' <returns>The value indicating whether the identity is added.</returns>
		Friend Function Add(identityKeyValue As Integer) As Boolean

			' As with the string overload, a key value the cube does not know returns False and
			' nothing is added.
			Dim identityItem As IdentityBase = Nothing

			'---- search in the parent identity collection with
			'---- the same key value
			If (_identityCube.IdentityCube.Identities.TryGetValue(identityKeyValue, identityItem)) Then

				'---- add the corresponding identity item
				Return Add(identityItem)

			Else

				'---- return false
				Return False

			End If

		End Function

		''' <summary>
		''' Adds an identity element in the collection.
		''' </summary>
		''' <param name="item">The identity element to add.</param>
		''' <returns>The value indicating whether the identity is added.</returns>
		Public Function Add(item As IdentityBase) As Boolean

			'---- check members
			CheckDisposed()

			'---- check if identity dictionary doesn't contains the item key
			If (Not Contains(item.KeyValue)) _
			Then

				'---- check parent identity cubes
				If (_identityCube.CheckAddIdentity(item)) Then

					'---- add the item to the inner dictionary
					_innerDictionary.Add(item.KeyValue, item)

					' Count is read after the insert, so only the very first identity becomes the
					' source. Later adds never replace it.
					If (_innerDictionary.Count = 1) _
					Then

						'---- the first identity becomes the source identity
						_sourceIdentity = item

					End If

					'---- register identity in the parent identity cube
					_identityCube.RegisterIdentity(item)

					'---- return true
					Return True

				End If

				'---- return false
				Return False

			End If

			'---- return false
			Return False

		End Function

		''' <summary>
		''' Gets a value indicating whether the identity existing with the specified key string.
		''' </summary>
		''' <param name="key">The key string.</param>
		''' <returns>The value indicating whether the identity exists.</returns>
		Public Overloads ReadOnly Property Contains(key As String) As Boolean
			Get

				' Returns False both when the cube does not know the key and when this item does
				' not hold the resolved identity.
				Dim identityKeyValue As Integer = -1

				'---- check members
				CheckDisposed()

				'---- get the identity key corresponding to key in
				'---- the model
				If (_identityCube.IdentityCube.Identities.TryGetKeyValue(key, identityKeyValue) AndAlso
					Contains(identityKeyValue)) _
				Then

					Return True

				Else

					Return False

				End If

			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the specified identity exists.
		''' </summary>
		''' <param name="item">The identity item.</param>
		''' <returns>The value indicating whether the identity exists.</returns>
		Public Overloads ReadOnly Property Contains(item As IdentityBase) As Boolean
			Get

				'---- check members
				CheckDisposed()

				'---- gets a value indicating whether the item key value
				'---- is contained by the inner dictionary
				Return _innerDictionary.ContainsKey(item.KeyValue)

			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the identity existing with the specified identity key.
		''' </summary>
		''' <param name="key">The identity key.</param>
		''' <returns>The value indicating whether the identity exists.</returns>
		Public Overloads ReadOnly Property Contains(key As IdentityKey) As Boolean
			Get

				'---- check members
				CheckDisposed()

				'---- gets a value indicating whether the item key value
				'---- is contained by the inner dictionary
				Return _innerDictionary.ContainsKey(key.Value)

			End Get
		End Property

		''' <summary>
		''' Gets a value indicating whether the identity existing with the specified identity key value.
		''' </summary>
		''' <param name="identityKeyValue">The identity key value.</param>
		''' <returns>The value indicating whether the identity exists.</returns>
		Friend Overloads ReadOnly Property Contains(identityKeyValue As Integer) As Boolean
			Get

				'---- gets a value indicating whether the item key value
				'---- is contained by the inner dictionary
				Return _innerDictionary.ContainsKey(identityKeyValue)

			End Get
		End Property

		''' <summary>
		''' Removes the identity with the specified key string.
		''' </summary>
		''' <param name="key">The key string.</param>
		''' <returns>The value indicating whether the identity is removed.</returns>
		Public Overloads Function Remove(key As String) As Boolean

			' The -1 is replaced by TryGetValue before use.
			Dim identityKeyvalue As Integer = -1

			'---- check members
			CheckDisposed()

			' Unlike Add and the string indexer, removal rejects a null or empty key with an
			' exception instead of returning False.
			If (String.IsNullOrEmpty(key)) _
			Then

				'---- throw argument exception
				Throw New ArgumentException(My.Resources.KEY_SHOULD_NOT_BE_NULL, NameOf(key))

			End If

			'---- get the identity key corresponding to key in
			'---- the model
			If (_identityCube.IdentityCube.Identities.TryGetKeyValue(key, identityKeyvalue)) Then

				'---- remove the identity with the corresponding key
				Return Remove(identityKeyvalue)

			Else

				'---- return false
				Return False

			End If

		End Function

		''' <summary>
		''' Removes the specified identity.
		''' </summary>
		''' <param name="item">The identity item.</param>
		''' <returns>The value indicating whether the identity is removed.</returns>
		Public Overloads Function Remove(item As IdentityBase) As Boolean

			'---- removes the element linked to
			'---- the identity base item
			Return Remove(item.KeyValue)

		End Function

		''' <summary>
		''' Removes the identity with the specified identity key.
		''' </summary>
		''' <param name="key">The identity key.</param>
		''' <returns>The value indicating whether the identity is removed.</returns>
		Public Overloads Function Remove(key As IdentityKey) As Boolean

			'---- removes the element linked to
			'---- the identity base item
			Return Remove(key.Value)

		End Function

		''' <summary>
		''' Removes the identity with the specified identity key value.
		''' </summary>
		''' <param name="identityKeyValue">The identity key value.</param>
		''' <returns>The value indicating whether the identity is removed.</returns>
		Friend Overloads Function Remove(identityKeyValue As Integer) As Boolean

			'---- check members
			CheckDisposed()

			' The check runs before the key lookup, so a collection with one identity always
			' returns False, even for a key it does not hold. Once anything has been added, Remove
			' can never empty the collection, so a source identity always exists.
			If (Me.Count = 1) _
			Then

				'---- the last identity is kept
				Return False

			End If

			If (Not Contains(identityKeyValue)) Then

				' A key this item does not hold leaves both the cube and the dictionary untouched.
				Return False

			Else

				'---- unregister the identity key
				_identityCube.UnregisterIdentity(identityKeyValue)

				'---- unregister identity in the inner dictionary
				_innerDictionary.Remove(identityKeyValue)

				' Safe to dereference: the Count check above means at least two entries existed,
				' so the source identity is set and one entry is still left for First.
				If (_sourceIdentity.KeyValue = identityKeyValue) _
				Then

					'---- set the source identity to the first remaining identity
					_sourceIdentity = _innerDictionary.First.Value

				End If

				'---- return true
				Return True

			End If

		End Function


		''' <summary>
		''' Gets the source identity of the collection.
		''' </summary>
		Public ReadOnly Property SourceIdentity As IdentityBase
			Get

				'---- check members
				CheckDisposed()
				' Nothing until the first identity is added.
				Return _sourceIdentity

			End Get
		End Property

		''' <summary>
		''' Gets an enumerator of all identities.
		''' </summary>
		Public Overloads Function GetEnumerator() As IEnumerator(Of IdentityBase) Implements IEnumerable(Of IdentityBase).GetEnumerator

			'---- return enumerator
			Return _innerDictionary.Values.GetEnumerator()

		End Function

		''' <summary>
		''' Gets an enumerator of all identities.
		''' </summary>
		''' <returns>The enumerator.</returns>
		Public Function GetEnumerator1() As IEnumerator _
		Implements IEnumerable.GetEnumerator

			'---- call value type of GetEnumerator
			Return GetEnumerator()

		End Function

#End Region

#Region "IDisposable implementation"

		''' <summary>
		''' Gets a value indicating whether this instance is disposed.
		''' </summary>
		Public ReadOnly Property IsDisposed As Boolean
			Get

				'---- return members
				Return _isDisposed
			End Get
		End Property

		''' <summary>
		''' dispose managed resources.
		''' </summary>
		Friend Sub DisposeManaged()

			'---- check members
			If Not IsDisposed Then

				'---- for all identities
				For Each tempInnerItem As KeyValuePair(Of Integer, IdentityBase) In _innerDictionary

					' Each unregister is wrapped on its own so that one failure does not stop the
					' rest, and FinalDispose still runs.
					Try

						'---- unregister identities
						_identityCube.UnregisterIdentity(tempInnerItem.Key)

					Catch ex As Exception
						'---- do nothing
					End Try

				Next

				'---- reset fields
				FinalDispose()

			End If

		End Sub

		''' <summary>
		''' Releases the references held by the <see cref="ItemIdentityCollection" />
		''' and switches it to the disposed state.
		''' </summary>
		Friend Sub FinalDispose()

			'---- clear inner dictionary
			_innerDictionary.Clear()

			' After this point, members that touch the dictionary or cube fail. Members that call
			' CheckDisposed throw ObjectDisposedException first. Calling FinalDispose directly
			' skips unregistering the identities from the cube.
			_innerDictionary = Nothing
			_identityCube = Nothing

			'---- reset fields
			_sourceIdentity = Nothing

			'---- switch to disposed state of this instance
			_isDisposed = True

		End Sub

		''' <summary>
		''' Checks if the instance is disposed.
		''' </summary>
		Protected Sub CheckDisposed()

			' The exception reports the runtime type's full name, so derived types name
			' themselves.
			If (IsDisposed) Then
				Throw New ObjectDisposedException(Me.GetType().FullName)
			End If

		End Sub

#End Region

	End Class

End Namespace
