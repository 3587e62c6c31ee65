' Tracks the classifications assigned directly to one table, keyed by the integer value of their
' classification key. Lookups by name or ClassificationKey first turn the key into that integer
' through the cube's classification registry. They then check the table's own dictionary and,
' failing that, ask each direct classification whether it inherits a more specific classification
' with that key. Add and Remove change the dictionary, then mirror the change into the model's
' classification collection, then notify the model, in that order. Once disposed or released,
' every member that calls CheckDisposed throws ObjectDisposedException.
Imports Belritro.simplebim.Developer.Core.DataCube.DataModel

Namespace Identification

	''' <summary>
	''' Collection of Classifications of table
	''' </summary>
	''' <remarks></remarks>
	''' 
	Public NotInheritable Class TableClassificationCollection
		Implements IEnumerable(Of ClassificationBase)

#Region "Constructor"

		''' <summary>
		''' Standard-Constructor 
		''' </summary>
		''' <param name="parent">Table which holds the dimensions</param>
		Friend Sub New(parent As Table)

			' Every name lookup, Add and Remove dereferences _table.Cube or _table.Model, so the
			' table must be assigned here or through setTable before those calls.
			_table = parent

			_dic = New Dictionary(Of Integer, ClassificationBase)

		End Sub

		Friend Sub setTable(table As Table)
			Me._table = table
		End Sub

#End Region

#Region "Members"

		Private _table As Table
		''' <summary>
		''' Holds only direct assignments, keyed by ClassificationKey.Value; inherited
		''' classifications are never stored here and are found by asking these entries.
		''' </summary>
		Private _dic As Dictionary(Of Integer, ClassificationBase)

#End Region

#Region "Properties"

		Public ReadOnly Property Count() As Integer
			Get
				Return _dic.Count
			End Get
		End Property

		''' <summary>
		''' Returns the dimension with the given name. Returns Nothing if no Classification with the name exists.
		''' </summary>
		''' <param name="key"></param>
		''' <value></value>
		''' <returns></returns>
		Default Public ReadOnly Property Item(key As String) As ClassificationBase
			Get

				CheckDisposed()

				Dim dd As Integer

				If DirectCast(_table.Cube, Cube).Classifications.getClassificationKeyByName(key, dd) Then

					' The name is resolved to the integer key and passed to the integer indexer,
					' so a name also finds inherited classifications.
					Return Item(dd)
				Else
					Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Returns the dimension with the given key. Returns Nothing if no Classification with the name exists.
		''' </summary>
		''' <param name="key" />
		''' <value></value>
		''' <returns></returns>
		Default Public ReadOnly Property Item(key As ClassificationKey) As ClassificationBase
			Get
				Return Item(key.Value)
			End Get
		End Property

		''' <summary>
		''' A direct entry wins. Otherwise the first direct classification, in dictionary order,
		''' whose inherited specific classifications contain the key supplies the result. For
		''' example, if key 7 is not assigned but direct classification 3 reports 7 as inherited,
		''' the classification returned by 3 comes back.
		''' </summary>
		Default Friend ReadOnly Property Item(classificationKeyValue As Integer) As ClassificationBase
			Get
				CheckDisposed()

				Dim inheritedClassification As ClassificationBase = Nothing

				'search classification in table -> return
				If _dic.TryGetValue(classificationKeyValue, inheritedClassification) Then
					Return inheritedClassification
				End If

				'if not given, search in ancestor classifications
				Dim value As ClassificationBase = Nothing
				For Each classif In Me

					If classif.InheritedSpecificClassificationContainsKey(classificationKeyValue, value) Then
						Return value
					End If
				Next
				Return Nothing
			End Get
		End Property

#End Region

#Region "Add"

		Public Function Add(key As String) As Boolean
			CheckDisposed()

			Dim c As ClassificationBase = Nothing

			' An unknown name returns False without touching the dictionary or the model.
			If DirectCast(_table.Cube, Cube).Classifications.TryGetValue(key, c) Then
				Return Add(c)
			Else
				Return False
			End If
		End Function

		Public Function Add(key As ClassificationKey) As Boolean
			Return Add(key.Value)
		End Function

		Friend Function Add(classificationKeyValue As Integer) As Boolean
			CheckDisposed()

			Dim c As ClassificationBase = Nothing

			If DirectCast(_table.Cube, Cube).Classifications.TryGetValue(classificationKeyValue, c) Then
				Return Add(c)
			Else
				Return False
			End If
		End Function

		Public Function Add(item As ClassificationBase) As Boolean
			CheckDisposed()

			'if classification already exists do nothing
			If Contains(item.ClassificationKey) Then
				' Contains also counts inherited matches, so a classification already implied by a
				' direct one is rejected here, as is a duplicate.
				Return False

			Else

				' The dictionary is updated before the model collection and the notification, so
				' handlers of TableClassificationAdded already see the item through this
				' collection.
				_dic.Add(item.ClassificationKey, item)
				DirectCast(_table.Model.Classifications, ModelClassificationCollection).Add(item, _table)
				_table.Model.TableClassificationAdded(_table, item)
				Return True
			End If
		End Function
#End Region

#Region "Contains"

		Public Function Contains(key As String) As Boolean
			CheckDisposed()

			Dim d As Integer

			If DirectCast(_table.Cube, Cube).Classifications.getClassificationKeyByName(key, d) Then
				Return Contains(d)
			End If

			Return False
		End Function

		Public Function Contains(item As ClassificationBase) As Boolean
			Return Contains(item.ClassificationKey)
		End Function

		Public Function Contains(key As ClassificationKey) As Boolean
			Return Contains(key.Value)
		End Function

		Friend Function Contains(classificationKeyValue As Integer) As Boolean
			CheckDisposed()

			Dim returnValue As Boolean
			Dim outValue As ClassificationBase = Nothing

			'search classification in table -> return
			If _dic.ContainsKey(classificationKeyValue) Then
				Return True
			Else
				'if not given, search in ancestor classifications
				For Each classif In Me
					If classif.InheritedSpecificClassificationContainsKey(classificationKeyValue, outValue) Then
						returnValue = True
						Exit For
					End If
				Next
			End If
			Return returnValue

		End Function

#End Region

#Region "ContainsDirectly"

		Public Function ContainsDirectly(key As String) As Boolean
			CheckDisposed()

			Dim t As Integer
			If DirectCast(_table.Cube, Cube).Classifications.getClassificationKeyByName(key, t) Then
				Return ContainsDirectly(t)
			Else
				Return False
			End If

		End Function

		Public Function ContainsDirectly(item As ClassificationBase) As Boolean
			Return ContainsDirectly(item.ClassificationKey)
		End Function

		Public Function ContainsDirectly(key As ClassificationKey) As Boolean
			Return ContainsDirectly(key.Value)
		End Function

		Friend Function ContainsDirectly(classificationKeyValue As Integer) As Boolean
			CheckDisposed()

			' Unlike Contains, ignores classifications reachable only through inheritance.
			Return _dic.ContainsKey(classificationKeyValue)
		End Function
#End Region

#Region "Remove"

		Public Function Remove(key As String) As Boolean
			CheckDisposed()

			Dim c As ClassificationBase = Nothing

			If DirectCast(_table.Cube, Cube).Classifications.TryGetValue(key, c) Then
				Return Remove(c.ClassificationKey)
			Else
				Return False
			End If
		End Function

		Public Function Remove(item As ClassificationBase) As Boolean
			Return Remove(item.ClassificationKey)
		End Function

		Public Function Remove(key As ClassificationKey) As Boolean
			Return Remove(key.Value)
		End Function

		Friend Function Remove(classificationKeyValue As Integer) As Boolean
			CheckDisposed()

			' Only direct entries can be removed. A key present only through inheritance returns
			' False and leaves the model untouched.
			If _dic.Remove(classificationKeyValue) Then
				' Removal from the model is keyed by the table's index, whereas Add passes the
				' table itself.
				DirectCast(_table.Model.Classifications, ModelClassificationCollection).Remove(classificationKeyValue, _table.Index)

				_table.Model.TableClassificationRemoved(Me._table, classificationKeyValue)

				Return True
			Else
				Return False
			End If

		End Function

#End Region

#Region "IEnumerable"

		Public Function GetEnumerator() As IEnumerator(Of ClassificationBase) Implements IEnumerable(Of ClassificationBase).GetEnumerator
			' Yields only the direct classifications; changing the collection while enumerating
			' makes the dictionary enumerator throw.
			Return _dic.Values.GetEnumerator
		End Function

		Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return GetEnumerator()
		End Function

#End Region

#Region "IDisposable"

		Private _isDisposed As Boolean = False

		Public ReadOnly Property IsDisposed() As Boolean
			Get
				Return _isDisposed
			End Get
		End Property

		''' <summary>
		''' Unregisters each direct classification from the model, swallowing any exception, then
		''' clears local state through release. No TableClassificationRemoved notification is raised
		''' here.
		''' </summary>
		Friend Sub dispose()
			If IsDisposed = False Then

				'remove all classifications from model:
				For Each c In Me
					Try
						DirectCast(_table.Model.Classifications, ModelClassificationCollection).Remove(c.ClassificationKey, _table.Index)
					Catch ex As Exception
						'ignore
						'if model was already deleted
					End Try
				Next

				release()
			End If
		End Sub

		''' <summary>
		''' Drops local state without telling the model. Afterwards _dic and _table are Nothing and
		''' the disposed flag is set.
		''' </summary>
		Friend Sub release()
			_dic.Clear()
			_dic = Nothing

			_table = Nothing
			_isDisposed = True
		End Sub

		Private Sub CheckDisposed()
			' Guards the public and friend members so that use after dispose fails with a clear
			' exception instead of a null dereference.
			If IsDisposed = True Then Throw New ObjectDisposedException(Me.GetType.FullName)
		End Sub

#End Region

	End Class

End Namespace
