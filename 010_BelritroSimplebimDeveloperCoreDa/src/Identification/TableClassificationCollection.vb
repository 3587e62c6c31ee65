' Keeps the set of classifications attached directly to one table, keyed by integer classification
' key, and answers lookups that also reach classifications inherited as parents of those direct
' ones. The string and ClassificationKey overloads resolve their argument to an integer key or a
' classification object and delegate, with string keys looked up through the owning table's cube.
' Add and Remove update the model's classification index and then notify the model, so the model
' stays in step with the dictionary. Dispose unregisters each direct classification from the
' model, then TheDispose drops the dictionary and owner and sets the disposed flag, after which
' guarded members throw ObjectDisposedException.
#Region "Imports"

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CubeCharacteristics

#End Region

Namespace Identification

	Public NotInheritable Class TableClassificationCollection
		Implements IEnumerable(Of ClassificationBase)

#Region "Fields"

		Private ownerTable As Table
		''' <summary>
		''' Holds only the classifications attached to the table itself. Enumeration, Count and
		''' removal see only these entries, while Item and Contains also search their parents.
		''' </summary>
		Private directClassifications As Dictionary(Of Int32, ClassificationBase)
		''' <summary>
		''' Set only by TheDispose. Once it is true, ensureUnconsumed throws on every guarded call.
		''' </summary>
		Private disposed As Boolean

#End Region

#Region "Constructors"

		Friend Sub New(parent As Table)
			Me.ownerTable = parent
			Me.directClassifications = New Dictionary(Of Int32, ClassificationBase)
		End Sub

		''' <summary>
		''' Repoints the collection at another table without re-registering anything, so later Add
		''' and Remove calls report to the new table's model.
		''' </summary>
		Friend Sub SetTable(value As Table)
			Me.ownerTable = value
		End Sub

#End Region

#Region "Properties"

		Public ReadOnly Property Count As Integer
			Get
				Return Me.directClassifications.Count
			End Get
		End Property

		Default Public ReadOnly Property Item(key As String) As ClassificationBase
			Get
				ensureUnconsumed()
				Dim classificationKeyValue As Int32
				' An unknown string key gives Nothing rather than an exception.
				If Me.ownerTable.Cube.Classifications.TryGetKeyValue(key, classificationKeyValue) Then
					Return Me.Item(classificationKeyValue)
				End If
				Return Nothing
			End Get
		End Property

		Default Public ReadOnly Property Item(key As ClassificationKey) As ClassificationBase
			Get
				Return Me.Item(key.Value)
			End Get
		End Property

		Default Friend ReadOnly Property Item(classificationKeyValue As Int32) As ClassificationBase
			Get
				ensureUnconsumed()
				Dim classification As ClassificationBase = Nothing
				If Me.directClassifications.TryGetValue(classificationKeyValue, classification) Then
					Return classification
				End If
				' Otherwise each direct classification, in dictionary order, is asked to find the
				' key among its parents, and the first match is returned. For example, if the
				' table is classified by B and A is B's parent, asking for A returns the A found
				' through B.
				For Each child In Me
					If child.FindParentByKey(classificationKeyValue, classification) Then
						Return classification
					End If
				Next
				Return Nothing
			End Get
		End Property

#End Region

#Region "Methods"

		Public Function Add(key As String) As Boolean
			Dim classification As ClassificationBase = Nothing
			ensureUnconsumed()
			If Me.ownerTable.Cube.Classifications.TryGetValue(key, classification) Then
				Return Me.Add(classification)
			End If
			Return False
		End Function

		Public Function Add(key As ClassificationKey) As Boolean
			Return Me.addInternal(key.Value)
		End Function

		Friend Function addInternal(classificationKeyValue As Int32) As Boolean
			Dim classification As ClassificationBase = Nothing
			ensureUnconsumed()
			If Me.ownerTable.Cube.Classifications.TryGetValue(classificationKeyValue, classification) Then
				Return Me.Add(classification)
			End If
			Return False
		End Function

		Public Function Add(item As ClassificationBase) As Boolean
			ensureUnconsumed()
			' This check also includes parents. A duplicate, or a classification already reachable
			' as the parent of a direct one, returns False with nothing registered or raised.
			If Me.Contains(item.GetKey) Then Return False
			Me.directClassifications.Add(item.GetKey, item)
			' The model's index is updated before the added event is raised.
			Me.ownerTable.Model.Classifications.TableIsClassifiedBy(item, Me.ownerTable)
			Me.ownerTable.Model.RaiseTableClassificationAdded(Me.ownerTable, item)
			Return True
		End Function

		Public Function Contains(key As String) As Boolean
			ensureUnconsumed()
			Dim classificationKeyValue As Int32
			If Me.ownerTable.Cube.Classifications.TryGetKeyValue(key, classificationKeyValue) Then
				Return Me.Contains(classificationKeyValue)
			End If
			Return False
		End Function

		Public Function Contains(item As ClassificationBase) As Boolean
			Return Me.Contains(item.GetKey)
		End Function

		Public Function Contains(key As ClassificationKey) As Boolean
			Return Me.Contains(key.Value)
		End Function

		Friend Function Contains(classificationKeyValue As Int32) As Boolean
			Dim classification As ClassificationBase = Nothing
			ensureUnconsumed()
			If Me.directClassifications.ContainsKey(classificationKeyValue) Then Return True
			For Each child In Me
				If child.FindParentByKey(classificationKeyValue, classification) Then Return True
			Next
			Return False
		End Function

		Public Function ContainsDirectly(key As String) As Boolean
			ensureUnconsumed()
			Dim classificationKeyValue As Int32
			If Me.ownerTable.Cube.Classifications.TryGetKeyValue(key, classificationKeyValue) Then
				Return Me.containsDirectly(classificationKeyValue)
			End If
			Return False
		End Function

		Public Function ContainsDirectly(item As ClassificationBase) As Boolean
			Return Me.containsDirectly(item.GetKey)
		End Function

		Public Function ContainsDirectly(key As ClassificationKey) As Boolean
			Return Me.containsDirectly(key.Value)
		End Function

		Friend Function containsDirectly(classificationKeyValue As Int32) As Boolean
			ensureUnconsumed()

			Return Me.directClassifications.ContainsKey(classificationKeyValue)
		End Function

		Public Function Remove(key As String) As Boolean
			Dim classification As ClassificationBase = Nothing
			ensureUnconsumed()
			If Me.ownerTable.Cube.Classifications.TryGetValue(key, classification) Then
				Return Me.removeInternal(classification.GetKey)
			End If
			Return False
		End Function

		Public Function Remove(item As ClassificationBase) As Boolean
			Return Me.removeInternal(item.GetKey)
		End Function

		Public Function Remove(key As ClassificationKey) As Boolean
			Return Me.removeInternal(key.Value)
		End Function

		''' <summary>
		''' Only direct entries can be removed. A classification reachable only through a parent
		''' returns False and leaves the model untouched.
		''' </summary>
		Friend Function removeInternal(key As Int32) As Boolean
			ensureUnconsumed()
			If Me.directClassifications.Remove(key) Then
				' The index is updated before the removal notification, the same order as Add.
				Me.ownerTable.Model.Classifications.TableIsNotClassifiedBy(key, Me.ownerTable.KeyValue)
				Me.ownerTable.Model.OnTableClassificationRemoved(Me.ownerTable, key)
				Return True
			End If
			Return False
		End Function

		Public Function GetEnumerator() As IEnumerator(Of ClassificationBase) Implements IEnumerable(Of ClassificationBase).GetEnumerator
			' Yields direct classifications only, so the parent searches in Item and Contains loop
			' over these alone.
			Return Me.directClassifications.Values.GetEnumerator()
		End Function

		Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return Me.GetEnumerator()
		End Function

		Public ReadOnly Property IsDisposed() As Boolean
			Get
				Return Me.disposed
			End Get
		End Property

		Friend Sub Dispose()
			' A second call returns at once because TheDispose has set the flag.
			If Me.IsDisposed Then Return
			For Each child In Me
				' Errors while unregistering are swallowed. One failing entry then neither stops
				' the loop nor keeps TheDispose from clearing the state.
				Try
					Me.ownerTable.Model.Classifications.TableIsNotClassifiedBy(child.GetKey, Me.ownerTable.KeyValue)
				Catch ex As Exception
				End Try
			Next
			Me.TheDispose()
		End Sub

		''' <summary>
		''' In a class where the disposal may happen twice has to
		''' split Dispose method into two parts.
		''' </summary>
		''' <remarks>In TheDispose the unique disposal code is placed</remarks>
		Friend Sub TheDispose()
			Me.directClassifications.Clear()
			Me.directClassifications = Nothing
			Me.ownerTable = Nothing
			Me.disposed = True
		End Sub

		Private Sub ensureUnconsumed()
			If IsDisposed Then
				Throw New ObjectDisposedException(Me.GetType().FullName)
			End If
		End Sub
#End Region
	End Class
End Namespace
