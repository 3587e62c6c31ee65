Imports Belritro.simplebim.Developer.Core.DataCube.Identification
Imports Belritro.simplebim.Developer.Core.DataCube.Query
Imports Belritro.simplebim.Developer.Core.DataCube.Serialization
Namespace DataModel
	''' --------------------------------------------------------------------------------
	''' <summary>
	''' An entity representing a <see cref="RowGroupCategory"/> defined in the <see cref="Model"/>
	''' </summary>
	''' --------------------------------------------------------------------------------
	Public Class RowGroupCategory
		Implements IDisposable
#Region "Fields"
		Private _parent As ModelRowGroupCategoryCollection

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' A reference to the Classification
		''' </summary>
		''' -------------------------------------------------------------------------------
		Private _classification As ClassificationBase

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Determines, if for this category only one row is allowed to be assigned for each
		''' <see cref="RowGroup"/>.
		''' </summary>
		''' -------------------------------------------------------------------------------
		Private _containsUniqueRows As Boolean

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Restricts the options to populate a group with rows by specifying, that only rows
		''' in the given <see cref="Table"/> are allowed to be assigned to the same
		''' <see cref="RowGroup"/>. Only one specificaiton per table is allowed
		''' </summary>
		''' -------------------------------------------------------------------------------
		Private _tableFilter As HashSet(Of Integer)

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Holds a strongly typed collection of the properties to be populated for each
		''' group.
		''' </summary>
		''' -------------------------------------------------------------------------------
		Private _properties As RowGroupCategoryPropertyCollection

		''' <summary>
		''' Holds a value indicating, whether the collection in this instance is disposed or not.
		''' </summary>
		Private _disposed As Boolean

#End Region

#Region "Events"
		''' <summary>
		''' Occurs when the instance is disposed
		''' </summary>
		Public Event Disposed(ByVal sender As Model, ByVal e As EventArgs)
#End Region

#Region "Constructor"
		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Internal constructor to create a new instance of <see cref="RowGroupCategory"/>
		''' </summary>
		''' -------------------------------------------------------------------------------
		Friend Sub New(ByVal classification As ClassificationBase, ByVal parent As ModelRowGroupCategoryCollection)
			_parent = parent
			_classification = classification
			_properties = New RowGroupCategoryPropertyCollection(Me)
			_tableFilter = New HashSet(Of Integer)
			' The default is False, so a new category never runs CheckRows when it is created.
			_containsUniqueRows = False
		End Sub
#End Region

#Region "Public"
		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Gets the Name of the <see cref="RowGroupCategory"/>
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public ReadOnly Property Name As String
			Get
				Return _classification.Name
			End Get
		End Property

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Gets the Classification that is used as base for the <see cref="RowGroupCategory"/>
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public ReadOnly Property Classification As ClassificationBase
			Get
				Return _classification
			End Get
		End Property

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Assignes a given classification to the category
		''' </summary>
		''' <param name="item">The classification to set</param>
		''' <returns>True, if the assignment was successful</returns>
		''' -------------------------------------------------------------------------------
		Public Function SetClassification(ByVal item As ClassificationBase) As Boolean
			If item Is Nothing Then
				' Invalid classification
				Return False
			ElseIf item Is Classification Then
				' Classification is already assigned
				Return False
			ElseIf _parent.Contains(item) Then
				' As the entity is keyed by the classificaion object,
				' it cannot be replaced by another entity
				Return False
			End If

			' Remove the current classification
			_parent.Remove(Classification)
			_classification = item

			_parent.AddInternal(Me)

			Return True
		End Function

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Gets a collection of all groups in the <see cref="Model"/> assigned to this
		''' category (respects also classification hierarchy, depending on the property
		''' <paramref name="includeChildClassifications"/>)
		''' </summary>
		''' <param name="includeChildClassifications">Indicates, whether or not the result should
		''' also contain classification, that are derived from the <see cref="Classification"/>
		''' as root of their hierarchy</param>
		''' -------------------------------------------------------------------------------
		Public Function GetGroups(ByVal includeChildClassifications As Boolean) As RowGroupReadOnlyCollection
			' Groups are looked up through the parent model, so this needs the parent that Dispose
			' sets to Nothing.
			Return _parent.Model.Groups.GetGroupsByClassification(Classification, includeChildClassifications)
		End Function

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Gets a strongly typed collection of <see cref="RowGroupProperty"/> instances,
		''' that are populated in <see cref="RowGroup"/> instances, that are classified with
		''' this category
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public ReadOnly Property Properties() As RowGroupCategoryPropertyCollection
			Get
				Return _properties
			End Get
		End Property

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Specifies, whether the category can contain only rows unigue to all other
		''' categories in the same <see cref="RowGroup"/>
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public Property ContainsUniqueRows() As Boolean
			Get
				Return _containsUniqueRows
			End Get
			Set(ByVal value As Boolean)
				' Setting the same value does nothing. Turning the flag on first strips duplicates
				' through CheckRows. Turning it off does not restore rows that were removed.
				If _containsUniqueRows <> value Then
					If value Then
						' Make sure, that the rows are valid,
						' that means no duplicate rows in the groups of this category
						CheckRows()
					End If

					_containsUniqueRows = value
				End If
			End Set
		End Property

		''' <summary>
		''' Iterates through the manual groups of this category and removes every row,
		''' that is already assigned
		''' </summary>
		Private Sub CheckRows()
			' Child classifications are included, so uniqueness holds across the whole hierarchy,
			' not just groups classified directly.
			Dim groups As RowGroupReadOnlyCollection = GetGroups(True)
			' Keys are shared across all groups. The first manual group that holds a row keeps it,
			' and later groups lose it. Repeats inside one group are also dropped, keeping the
			' first occurrence.
			Dim handledKeys As HashSet(Of Integer) = New HashSet(Of Integer)
			Dim rowRemoveList As List(Of Row) = Nothing
			For Each groupItem As RowGroupBase In groups

				' Rows in other group types are neither removed nor recorded in handledKeys, so
				' they never cause removals in manual groups.
				If TypeOf groupItem Is ManualRowGroup Then
					' Only check manual row groups
					If rowRemoveList Is Nothing OrElse rowRemoveList.Count > 0 Then
						rowRemoveList = New List(Of Row)
					End If

					For Each item As Row In groupItem.LocalRows
						If handledKeys.Contains(item.KeyValue) Then
							' Avoid duplicates
							rowRemoveList.Add(item)
						Else
							handledKeys.Add(item.KeyValue)
						End If
					Next

					' Remove duplicate keys
					If rowRemoveList.Count > 0 Then
						CType(groupItem, ManualRowGroup).RemoveRows(rowRemoveList)
					End If
				End If
			Next
		End Sub

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Gets the information, whether the category is restricted to rows from a certain table
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public ReadOnly Property HasTableFilter() As Boolean
			Get
				' An empty filter means no restriction, not that no table is allowed.
				Return _tableFilter.Count > 0
			End Get
		End Property

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Adds a <see cref="Table"/> to the restrictions of the current <see cref="RowGroupCategory"/>
		''' </summary>
		''' <param name="table">The object of type <see cref="Table"/> to be added</param>
		''' -------------------------------------------------------------------------------
		Public Function AddTableFilter(ByVal table As Table) As Boolean
			' The filter stores table keys, so a table that is already in the filter returns False
			' and the set is left unchanged.
			If _tableFilter.Contains(table.GetKeyValue()) Then
				' Already added
				Return False
			End If

			_tableFilter.Add(table.GetKeyValue())
			Return True
		End Function

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Removes the given <see cref="Table"/> from the table restrition of this category
		''' </summary>
		''' <param name="table">The <see cref="Table"/> to be removed</param>
		''' -------------------------------------------------------------------------------
		Public Function RemoveTableFilter(ByVal table As Table) As Boolean
			Return _tableFilter.Remove(table.GetKeyValue())
		End Function

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Specifies, wether the assignement of a given <paramref name="item"/> to a
		''' <see cref="RowGroup"/> as a category row of this <see cref="RowGroupCategory"/>
		''' is allowed
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public Function IsRowAllowed(ByVal item As Row) As Boolean
			' No filter entries means rows from any table are accepted.
			If _tableFilter.Count = 0 Then
				Return True
			End If

			Return _tableFilter.Contains(item.GetTableKeyValue())
		End Function

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Gets a strongly typed collection of <see cref="Table"/> instances to be assigned to rows
		''' groups classified with this <see cref="RowGroupCategory"/>. If there is no
		''' restriction, the collection is empty.
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public Function GetTableFilter() As TableReadOnlyCollection
			Dim table As Table = Nothing
			Dim result As TableCollection = New TableCollection()

			For Each item As Integer In _tableFilter
				' Keys with no matching table in the model are skipped, so the result can hold
				' fewer tables than the filter has keys.
				If _parent.Model.Tables.TryGetTable(item, table) Then
					result.Add(table)
				End If
			Next

			Return result.AsReadOnly()
		End Function


#End Region

#Region "Friend"
		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Internal constructor to create a <see cref="RowGroupCategory"/> instance from a stream
		''' </summary>
		''' -------------------------------------------------------------------------------
		Friend Sub New(ByVal parent As ModelRowGroupCategoryCollection, ByVal reader As StreamSectionReader, ByVal merge As Boolean)
			Dim cubeClassificationKeyValue As Integer
			Dim modelCube As Cube
			Dim propertyDefinition As RowGroupPropertyDefinition
			Dim propDefCount As Integer
			Dim tableDefCount As Integer
			Dim keyValue As Integer

			_parent = parent
			_properties = New RowGroupCategoryPropertyCollection(Me)
			_tableFilter = New HashSet(Of Integer)
			modelCube = parent.Model.Cube

			' Read the classification
			cubeClassificationKeyValue = reader.ReadInteger()
			If merge Then
				' When merging, keys in the stream belong to the incoming cube, so they are mapped
				' to this cube's keys before lookup.
				cubeClassificationKeyValue = modelCube.GetMergedClassificationKeyValue(cubeClassificationKeyValue)
			End If
			_classification = modelCube.Classifications.GetByKeyValue(cubeClassificationKeyValue)

			_containsUniqueRows = reader.ReadBoolean()

			' Read table filter
			If reader.ReadBoolean() Then
				tableDefCount = reader.ReadInteger()

				' A count of zero or less runs no iterations.
				For index As Integer = 1 To tableDefCount
					keyValue = reader.ReadInteger()
					If merge Then
						' Table keys are remapped for the same reason as the classification key,
						' so the filter refers to tables of this cube.
						keyValue = modelCube.GetMergedTableKeyValue(keyValue)
					End If
					_tableFilter.Add(keyValue)
				Next
			End If

			' Read property defiitions
			If reader.ReadBoolean() Then
				propDefCount = reader.ReadInteger()

				For index As Integer = 1 To propDefCount
					propertyDefinition = New RowGroupPropertyDefinition(reader, merge, modelCube)
					Properties.AddInternal(propertyDefinition)
				Next
			End If

		End Sub

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Internal method to write the <see cref="RowGroupCategory"/> to a stream
		''' </summary>
		''' -------------------------------------------------------------------------------
		Friend Sub Write(ByVal writer As StreamSectionWriter)
			' Field order here must match the stream constructor exactly: classification key,
			' unique flag, table filter block, property block. Reordering or inserting a field
			' breaks reading of existing streams.
			writer.WriteInteger(_classification.GetKeyValue())

			writer.WriteBoolean(_containsUniqueRows)

			' An empty filter is written as a single False flag with no count, which is the form
			' the stream constructor expects.
			If _tableFilter.Count = 0 Then
				writer.WriteBoolean(False)
			Else
				writer.WriteBoolean(True)
				writer.WriteInteger(_tableFilter.Count)
				' HashSet order is not fixed, so keys may be written in any order; the reader
				' collects them into a set, so order does not matter.
				For Each tableFilterItem As Integer In _tableFilter
					writer.WriteInteger(tableFilterItem)
				Next
			End If

			' Same flag-then-count layout as the table filter; each definition writes its own
			' fields.
			If _properties.Count = 0 Then
				writer.WriteBoolean(False)
			Else
				writer.WriteBoolean(True)
				writer.WriteInteger(_properties.Count)
				For Each item As RowGroupPropertyDefinition In _properties
					item.Write(writer)
				Next
			End If
		End Sub

#End Region

#Region "Idisposable"

		''' <summary>
		''' Gets a value directly from the backing fields indicating, whether the collection in this 
		''' instance is disposed or not.
		''' </summary>
		Public ReadOnly Property IsDisposed() As Boolean
			Get
				Return _disposed
			End Get
		End Property

		''' <summary>
		''' Internal access to dispose the instance
		''' </summary>
		Friend Sub InternalDispose()
			' Repeated calls do nothing.
			If IsDisposed Then
				Return
			End If

			Dim owner As Model = _parent.Model
			ReleaseManagedResources()
			_disposed = True
			RaiseEvent Disposed(owner, EventArgs.Empty)
		End Sub

		''' -------------------------------------------------------------------------------
		''' <summary>
		''' Implements the IDisposable interface to free the resources
		''' </summary>
		''' -------------------------------------------------------------------------------
		Public Sub Dispose() Implements IDisposable.Dispose
			' Avoid double dispose
			If IsDisposed Then
				Return
			End If

			' Must run before ReleaseManagedResources, which sets _classification and _parent to
			' Nothing. InternalDispose skips this step and leaves the parent collection unchanged.
			_parent.Remove(_classification)
			Dim owner As Model = _parent.Model
			ReleaseManagedResources()
			_disposed = True
			RaiseEvent Disposed(owner, EventArgs.Empty)
		End Sub

		''' <summary>
		''' Releases several managed resources
		''' </summary>
		Private Sub ReleaseManagedResources()
			_classification = Nothing
			_properties.ReleaseResources()
			_parent = Nothing
		End Sub

		''' <summary>
		''' Throws an <see cref="ObjectDisposedException"/>, if the collection is disposed
		''' </summary>
		Private Sub ThrowIfDisposed()
			If IsDisposed Then
				Throw New ObjectDisposedException(Me.[GetType]().FullName)
			End If
		End Sub

#End Region

	End Class

End Namespace
